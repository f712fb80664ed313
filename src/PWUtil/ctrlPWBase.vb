Imports System.Drawing
Imports PWID

''' <summary>
''' Base of the controls that the host shows in its windows. The host calls IPACTwareControl
''' through the Overridable members below; each instance has its own descriptor id.
''' </summary>
Public Class ctrlPWBase
	Inherits UserControl
	Implements IPACTwareControl
	Implements IPACTwareDescriptor
	Implements IPACTwareInfomation

	''' <summary>
	''' Filled on the first read of the id property, so it stays the same for the instance's
	''' lifetime.
	''' </summary>
	Private m_Id As String
	Private m_Language As Integer

	''' <summary>
	''' The base does nothing and reports success; derived controls such as ctrlAbout override it.
	''' </summary>
	Public Overridable Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean Implements IPACTwareControl.Initialise
		Return True
	End Function

	Public Overridable Function IPACTwareControl_Unload() As Boolean Implements IPACTwareControl.Unload
		Return True
	End Function

	''' <summary>
	''' The value is only stored; the base does nothing else with it.
	''' </summary>
	Public Overridable Property IPACTwareControl_Language() As Integer Implements IPACTwareControl.Language
		Get
			Return m_Language
		End Get
		Set(ByVal Value As Integer)
			m_Language = Value
		End Set
	End Property

	Public Overridable ReadOnly Property IPACTwareDescriptor_id() As String Implements IPACTwareDescriptor.id
		Get
			' The first read creates a GUID-based id, and later reads return that same string.
			If m_Id = "" Then
				m_Id = clsGuid.GetGuid()
			End If
			Return m_Id
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareDescriptor_typ() As PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
		Get
			' Every control built on this base reports itself as a view unless a subclass
			' overrides this.
			Return PACTwareEnumObjectTyp.PW_VIEW
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_Name() As String Implements IPACTwareInfomation.Name
		Get
			' Name and Description both fall back to the control's Name.
			Return Me.Name
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_Icon() As Icon Implements IPACTwareInfomation.Icon
		Get
			Return Nothing
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_version() As String Implements IPACTwareInfomation.version
		Get
			' Uses the assembly of the concrete type, so a derived control in another assembly
			' reports that assembly's version.
			Return Me.GetType.Assembly.GetName.Version.ToString
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_Company() As String Implements IPACTwareInfomation.Company
		Get
			' A fixed company string, which ctrlAbout shows below the version.
			Return "Contoso Group"
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_CompanyIcon() As Icon Implements IPACTwareInfomation.CompanyIcon
		Get
			Return Nothing
		End Get
	End Property

	Public Overridable ReadOnly Property IPACTwareInfomation_Description() As String Implements IPACTwareInfomation.Description
		Get
			Return Me.Name
		End Get
	End Property

End Class
