Imports System.Drawing

Partial Public Class clsMenuItem
	Private m_Caption As String
	Private m_Checked As Boolean
	Private m_Enabled As Boolean
	Private m_Icon As Icon
	Private m_Parent As IQuaneVelMenuItem
	''' <summary>
	''' The user-interface type, paired with its info string in m_UiTypInfo.
	''' </summary>
	Private m_UiTyp As QuaneVelEnumUserinterfaceType
	Private m_UiTypInfo As String
End Class
