' Protocol descriptor whose id and name are fixed by the constructor; id overrides the base member
' while Name shadows it.
Imports PWID

Partial Public Class clsProtocol
	Inherits clsPWBase
	Implements IQuaneVelProtocol

	Public Overrides ReadOnly Property id() As String Implements IQuaneVelProtocol.Id
		Get
			Return m_Id
		End Get
	End Property

	Public Shadows ReadOnly Property Name() As String Implements IQuaneVelProtocol.Name
		Get
			Return m_Name
		End Get
	End Property

	Public Sub New(ByVal id As String, ByVal name As String)
		m_Id = id
		m_Name = name
	End Sub

End Class
