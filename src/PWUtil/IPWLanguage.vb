' Declares an interface with a parameterless Update method and a read-only string ID.
Imports System.Windows.Forms

Public Interface IPWLanguage

	Sub Update()

	ReadOnly Property ID() As String
End Interface
