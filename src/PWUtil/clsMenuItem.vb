' Partial class for an immutable menu-item description exposed through IQuaneVelMenuItem. The
' constructor takes all seven values: caption, checked and enabled flags, icon, parent item, UI
' type and its info string. Each value is exposed through a read-only property mapped to the
' interface. Parent links items into a hierarchy, which callers follow upward from a child.
Imports PWID
Imports System.Drawing

Partial Public Class clsMenuItem
	Inherits clsPWBase
	Implements IQuaneVelMenuItem

	''' <summary>
	''' Caption
	''' </summary>
	Public ReadOnly Property Caption() As String Implements IQuaneVelMenuItem.Caption
		Get
			Return m_Caption
		End Get
	End Property

	''' <summary>
	''' Checked
	''' </summary>
	Public ReadOnly Property Checked() As Boolean Implements IQuaneVelMenuItem.Checked
		Get
			Return m_Checked
		End Get
	End Property

	''' <summary>
	''' Enabled
	''' </summary>
	Public ReadOnly Property Enabled() As Boolean Implements IQuaneVelMenuItem.Enabled
		Get
			Return m_Enabled
		End Get
	End Property

	''' <summary>
	''' Icon
	''' </summary>
	Public Shadows ReadOnly Property Icon() As Icon Implements IQuaneVelMenuItem.Icon
		Get
			' Shadows hides any Icon of clsPWBase, so a caller holding a clsPWBase reference
			' reaches the base member, not this one.
			Return m_Icon
		End Get
	End Property

	''' <summary>
	''' Koppelung zum übergeordneten Menüpunkt.
	''' Wert ist Nothing, wenn kein übergeordneter Menüpunkt vorhanden ist.
	''' </summary>
	Public ReadOnly Property Parent() As IQuaneVelMenuItem Implements IQuaneVelMenuItem.Parent
		Get
			Return m_Parent
		End Get
	End Property

	''' <summary>
	''' UiTyp
	''' </summary>
	Public ReadOnly Property UiTyp() As QuaneVelEnumUserinterfaceType Implements IQuaneVelMenuItem.UiTyp
		Get
			Return m_UiTyp
		End Get
	End Property

	''' <summary>
	''' UiTypInfo
	''' </summary>
	Public ReadOnly Property UiTypInfo() As String Implements IQuaneVelMenuItem.UiTypInfo
		Get
			Return m_UiTypInfo
		End Get
	End Property

	''' <summary>
	''' These properties are read-only, so an item's values are fixed once this constructor has run.
	''' </summary>
	Public Sub New(ByVal caption As String, ByVal checked As Boolean, ByVal enabled As Boolean, ByVal icon As Icon, ByVal parent As IQuaneVelMenuItem, ByVal uityp As QuaneVelEnumUserinterfaceType, ByVal uitypinfo As String)
		m_Caption = caption
		m_Checked = checked
		m_Enabled = enabled
		m_Icon = icon
		m_Parent = parent
		m_UiTyp = uityp
		m_UiTypInfo = uitypinfo
	End Sub

End Class
