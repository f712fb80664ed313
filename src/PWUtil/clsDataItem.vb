''' <summary>
''' Pairs display text with a numeric id and an optional tag; ToString returns the text, so list
''' controls display it.
''' </summary>
Public Class clsDataItem
	Private m_Text As String
	''' <summary>
	''' The id is stored as a String, converted from Long in the constructor and back to Long on
	''' read.
	''' </summary>
	Private m_Id As String
	Private m_Tag As Object

	Public Overrides Function ToString() As String
		Return m_Text
	End Function

	Public ReadOnly Property Text() As String
		Get
			Return m_Text
		End Get
	End Property

	Public ReadOnly Property Id() As Long
		Get
			Return m_Id
		End Get
	End Property

	Public ReadOnly Property Tag() As Object
		Get
			Return m_Tag
		End Get
	End Property

	Public Sub New(ByVal text As String, ByVal id As Long, Optional ByVal tag As Object = Nothing)
		m_Text = text
		m_Id = id
		m_Tag = tag
	End Sub
End Class
