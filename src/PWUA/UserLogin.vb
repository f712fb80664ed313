' Implements a user-authentication component for a host kernel, plus a combo-box item type and a
' module of shared references. Initialise must run first: it stores the kernel's interfaces and
' the language object in the module globals, and reads from the registry which of five user slots
' are available. Login asks the UI kernel to show the "USERLOGIN" modal dialog, which
' GetUserInterfaceProgId maps to a control name. It then returns whatever role m_UserRole holds
' once the dialog closes. UserName turns that role into a localized label, and Terminate clears
' the globals again.
Imports PWUtil
Imports PWID.PACTwareEnumMessageTypes

Public Class clsPWUA
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareUserAuthentication, PWID.IPACTwareControlInformation

    Private Const LANGDESFILE As String = "PWUALNG"
    ''' <summary>
    ''' Slots 0–3 come from the registry flag string and slot 4 from the stored password check; the
    ''' indexer below only reaches indices 0–4.
    ''' </summary>
    Private m_UserAvailable(5) As Boolean

    Private m_UserRole As PWID.PACTwareEnumUserRole
    Private m_ExtendedSettings As String

    ''' <summary>
    ''' For an index outside 0–4, Get falls through and returns False (the Boolean default), and Set
    ''' does nothing.
    ''' </summary>
    Default Friend Property UserAvailable(ByVal index As Integer) As Boolean
        Get
            If index >= 0 And index <= 4 Then Return m_UserAvailable(index)
        End Get
        Set(ByVal value As Boolean)
            If index >= 0 And index <= 4 Then m_UserAvailable(index) = value
        End Set
    End Property
    Friend WriteOnly Property ExtendedSettings() As String
        Set(ByVal Value As String)
            m_ExtendedSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' The only shown writer of m_UserRole besides the constructor; Login and UserName read the
    ''' stored value.
    ''' </summary>
    WriteOnly Property UserRole() As PWID.PACTwareEnumUserRole
        Set(ByVal Value As PWID.PACTwareEnumUserRole)
            m_UserRole = Value
        End Set
    End Property


#Region "PACTware IDescriptor"


    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return "{F23058D1-6C6B-4442-A7D9-850A0CCB4523}"
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            Return PWID.PACTwareEnumObjectTyp.pwoUserAuthentication
        End Get
    End Property

#End Region

#Region "PACTware IControlInformation"

    ''' <summary>
    ''' Only puiDialog with "USERLOGIN" yields "ctrlUserLogin", and any puiForm yields
    ''' "ctrlOptions"; other combinations, or an exception, return "".
    ''' </summary>
    Function GetUserInterfaceProgId(ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareControlInformation.GetUserInterfaceProgId
        Dim RetVal As String = ""
        Try
            TraceIn()
            Select Case typ
                Case PWID.PACTwareEnumUserinterfaceType.puiDialog
                    Select Case typinfo
                        Case "USERLOGIN"
                            RetVal = "ctrlUserLogin"
                    End Select
                Case PWID.PACTwareEnumUserinterfaceType.puiForm
                    RetVal = "ctrlOptions"
            End Select
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return RetVal
    End Function

#End Region

#Region "PACTware IKomponent"
    ''' <summary>
    ''' Returns True only when at least one user slot is available; any exception is reported and
    ''' gives False.
    ''' </summary>
    Function Initialise(ByVal kernel As PWID.IPACTwareKernel) As Boolean Implements PWID.IPACTwareUserAuthentication.Initialise
        Dim i As Integer
        Dim nr As Integer
        Dim temp As String
        Dim RetVal As Boolean
        Try
            TraceIn()
            RetVal = False

            PACTware = New clsPACTware
            MainLanguage = New clsLanguage(PACTware, LANGDESFILE, "PWUAGER.HLP", "GER", "Deutsch", 1031)
            ' The language object has to exist here because UserName and Language read it later.
            MainLanguage.SetLanguageLcid(kernel.Language, False)

            ' The same kernel object is stored under three interface types; if one conversion
            ' fails, the Catch reports it and Initialise returns False.
            PWBO = kernel
            PWBOError = kernel
            PWBOLog = kernel

            PWPOUiKernel = PWBO.UserInterface
            PWPOWindowCol = CType(PWPOUiKernel, PWID.IPACTwareWindowCollection)

            ' Appending "0000" keeps the loop's Mid calls from reading past a missing or short
            ' value; for example, "10" becomes "100000", so slot 0 is True, slots 1–3 are False
            ' and nr is 1.
            temp = CType(PWUtil.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "UserAvail", "") + "0000", String)
            nr = 0
            For i = 0 To 3
                ' Mid is 1-based, so character i+1 holds slot i.
                m_UserAvailable(i) = (Mid(temp, i + 1, 1) = "1")
                If m_UserAvailable(i) Then nr = nr + 1
            Next

            ' After the loop i equals 4, so this check sets slot 4 and counts it when the
            ' decrypted Password4 entry is non-empty.
            If Decrypt(CType(PWUtil.clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "Password4", ""), String)) <> "" Then
                nr = nr + 1
                m_UserAvailable(i) = True
            Else
                m_UserAvailable(i) = False
            End If

            ' With no slot available, MSG_NO_USER is logged as an error and the result stays
            ' False.
            If nr <> 0 Then
                RetVal = True
            Else
                ShowMessage(MSG_NO_USER, PWID.PACTwareEnumMessageTypes.mtLogError, 0, "")
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Clears the references Initialise set; after this, Login, Language and UserName would hit
    ''' Nothing.
    ''' </summary>
    Sub Terminate() Implements PWID.IPACTwareUserAuthentication.Terminate
        Try
            TraceIn()
            PWBO = Nothing
            PWBOError = Nothing
            PWBOLog = Nothing
            PWPOUiKernel = Nothing
            PWPOWindowCol = Nothing

            MainLanguage = Nothing
            PACTware = Nothing

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Property Language() As Integer Implements PWID.IPACTwareUserAuthentication.Language
        Get
            Return MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            MainLanguage.SetLanguageLcid(Value, False)
        End Set
    End Property

#End Region

#Region "PACTware IUserAuthentication"
    ''' <summary>
    ''' The result comes only from m_UserRole after ShowModalWindow returns; an exception leaves it
    ''' at pcrNone.
    ''' </summary>
    Function Login(ByRef name As String, ByVal password As String, ByVal connect As String) As PWID.PACTwareEnumUserRole Implements PWID.IPACTwareUserAuthentication.Login
        Dim userRole As PWID.PACTwareEnumUserRole = PWID.PACTwareEnumUserRole.pcrNone
        Try
            TraceIn()

            PWPOUiKernel.ShowModalWindow(Me, PWID.PACTwareEnumUserinterfaceType.puiDialog, "USERLOGIN")

            userRole = m_UserRole

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return userRole
    End Function
    ''' <summary>
    ''' Looks up the role's key in the section named after this type (TypeName gives "clsPWUA"),
    ''' with a German fallback text; pcrNone and unlisted roles give "".
    ''' </summary>
    Public ReadOnly Property UserName() As String Implements PWID.IPACTwareUserAuthentication.UserName
        Get
            Dim RetVal As String = ""
            Dim temp As String = TypeName(Me)
            Select Case (m_UserRole)
                Case PWID.PACTwareEnumUserRole.pcrAdministrator : RetVal = MainLanguage.GetString(temp, "Administrator", "Administrator")
                Case PWID.PACTwareEnumUserRole.pcrMaintenance : RetVal = MainLanguage.GetString(temp, "Maintenance", "Wartungs-Personal")
                Case PWID.PACTwareEnumUserRole.pcrObserver : RetVal = MainLanguage.GetString(temp, "Observer", "Beobachter")
                Case PWID.PACTwareEnumUserRole.pcrOperator : RetVal = MainLanguage.GetString(temp, "Operator", "Bediener")
                Case PWID.PACTwareEnumUserRole.pcrPlanning : RetVal = MainLanguage.GetString(temp, "Planning", "Planungs Ingenieur")
            End Select
            Return RetVal
        End Get
    End Property

    ''' <summary>
    ''' Returns "" no matter what was written through the Friend ExtendedSettings setter.
    ''' </summary>
    Private ReadOnly Property IPACTwareUserAuthentication_ExtendedSettings() As String Implements PWID.IPACTwareUserAuthentication.ExtendedSettings
        Get
            Return ""
        End Get
    End Property

    Private ReadOnly Property IPACTwareUserAuthentication_UserRole() As PWID.PACTwareEnumUserRole Implements PWID.IPACTwareUserAuthentication.UserRole
        Get
            Return m_UserRole
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Starts with every slot unavailable and no role, so Login before any dialog sets a role
    ''' returns pcrNone.
    ''' </summary>
    Sub New()
        MyBase.New()
        Dim i As Integer
        For i = 0 To 4
            m_UserAvailable(i) = False
        Next
        m_UserRole = PWID.PACTwareEnumUserRole.pcrNone
    End Sub

End Class

''' <summary>
''' Pairs display text with an id; ToString returns the text so list controls show it.
''' </summary>
Public Class clsComboItem
    Private m_Text As String
    Private m_Id As String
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
    ''' <summary>
    ''' The id is stored in the String field m_Id and converted back to Long when Id is read.
    ''' </summary>
    Sub New(ByVal text As String, ByVal id As Long)
        m_Text = text
        m_Id = id
    End Sub
End Class

''' <summary>
''' Shared references filled by clsPWUA.Initialise and set back to Nothing by Terminate.
''' </summary>
Module modGlobalVariables
    Public MainLanguage As PWUtil.clsLanguage
    Public PACTware As PWUtil.clsPACTware

    Public PWPOUiKernel As PWID.IPACTwareUIKernel
    Public PWPOWindowCol As PWID.IPACTwareWindowCollection
    Public PWBO As PWID.IPACTwareKernel
    Public PWBOLog As PWID.IPACTwareLog
    Public PWBOError As PWID.IPACTwareErrorHandler

End Module
