' Describes the calling module for the PWID interfaces it implements. Its id is a fixed GUID and
' its type is reported as Modul. The company is a fixed string, the description is empty, and
' version and both icons are Nothing. Only Name varies, because it is taken at construction from
' the assembly that created the object.
Imports PWID
Imports System.Reflection

Public Class clsDebug
	Implements IQuaneVelInfomation
	Implements IQuaneVelDescriptor
	Private m_Name As String
	Public ReadOnly Property id() As String Implements IQuaneVelDescriptor.id
		Get
			Return "{014E0071-2B69-4970-AB2E-34726133179A}"
		End Get
	End Property

	Public Overloads ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements IQuaneVelDescriptor.typ
		Get
			Return QuaneVelEnumObjectTyp.Modul
		End Get
	End Property

	Public ReadOnly Property version() As String Implements IQuaneVelInfomation.version
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property Company() As String Implements IQuaneVelInfomation.Company
		Get
			Return "Sample Association"
		End Get
	End Property

	Public ReadOnly Property CompanyIcon() As System.Drawing.Icon Implements IQuaneVelInfomation.CompanyIcon
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property Description() As String Implements IQuaneVelInfomation.Description
		Get
			Return ""
		End Get
	End Property

	Public ReadOnly Property Icon() As System.Drawing.Icon Implements IQuaneVelInfomation.Icon
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property Name() As String Implements IQuaneVelInfomation.Name
		Get
			Return m_Name
		End Get
	End Property
	Public Sub New()
		' GetCallingAssembly is the assembly whose code ran this constructor. Its FullName lists
		' the simple name first, followed by comma-separated version, culture and key details.
		m_Name = [Assembly].GetCallingAssembly().FullName
		' NextString is applied with "," as the separator to the comma-separated display name.
		m_Name = clsStringUtil.NextString(m_Name, ",", "")
	End Sub
End Class
