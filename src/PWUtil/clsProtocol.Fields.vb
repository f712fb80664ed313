Partial Public Class clsProtocol
	''' <summary>
	''' Identifier, kept separate from the display name in m_Name.
	''' </summary>
	Private m_Id As String
	Private m_Name As String
End Class
