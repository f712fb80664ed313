Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports PWUtil
''' <summary>
''' A login dialog body that lets the user pick a role, checks the entered password for it and
''' stores the result. Initialise keeps the host's event sink (also used as the window) and the
''' source object, then SetLanguage fills the role names and caption. The Load handler depends on
''' both, since it reads m_Source and m_UserRoleStr. It restores the two checkboxes and the last
''' role from the current-user registry. Only an OK with a matching password writes the role and
''' settings to the source and registry and closes the window.
''' </summary>
Public Class ctrlUserLogin
    Inherits System.Windows.Forms.UserControl
    Implements PWID.IPACTwareControl
    ''' <summary>
    ''' Indices 0 to 4 hold the role names and match the combo item data and the saved UserRole
    ''' value.
    ''' </summary>
    Private m_UserRoleStr(5) As String
    Private m_PWWindow As PWID.IPACTwareWindow
    Private m_PWEvent As PWID.IPACTwareControlEvents
    Private m_Source As clsPWUA
    Private m_Language As PWUtil.clsControlLanguageHelper

    Private Const COEMSERVICE As String = "OemService"
    Private Const CADMINISTRATOR As String = "Administrator"

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Built with Me so that m_Language.Update in SetLanguage can retranslate this control's
        ' own texts.
        m_Language = New PWUtil.clsControlLanguageHelper(MainLanguage, Me, Nothing)
    End Sub

    Private Sub SetLanguage()
        Dim name As String
        name = TypeName(Me) ' supressing Namespace

        m_UserRoleStr(0) = MainLanguage.GetString(name, "Observer", "Beobachter")
        m_UserRoleStr(1) = MainLanguage.GetString(name, "Operator", "Bediener")
        m_UserRoleStr(2) = MainLanguage.GetString(name, "Maintenance", "Wartungs-Personal")
        m_UserRoleStr(3) = MainLanguage.GetString(name, "Planning", "Planungs Ingenieur")
        m_UserRoleStr(4) = MainLanguage.GetString(name, CADMINISTRATOR, CADMINISTRATOR)

        m_Language.Update()
        ' Needs m_PWWindow, so SetLanguage only works after Initialise has run.
        m_PWWindow.Caption = MainLanguage.GetString(name, name, "PACTware Login")

    End Sub

    Public Function Initialise(ByVal eventsink As PWID.IPACTwareControlEvents, ByVal srcobj As PWID.IPACTwareDescriptor, ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean Implements PWID.IPACTwareControl.Initialise
        ' store sink
        m_PWEvent = eventsink
        ' The same sink object is also used as the window; Option Strict Off allows the late-bound
        ' conversion.
        m_PWWindow = eventsink
        ' store source
        m_Source = srcobj
        ' handle language
        SetLanguage()
        Initialise = True
    End Function

    Public Property Language() As Integer Implements PWID.IPACTwareControl.Language
        Get
            Language = MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                TraceIn()
                ' Switches the LCID, then reapplies all texts; errors are shown to the user rather
                ' than passed to the caller.
                MainLanguage.SetLanguageLcid(Value, False)
                SetLanguage()
                TraceOut(Nothing)
            Catch e As Exception
                ShowExeption(e)
            End Try
        End Set
    End Property

    Public Function Unload() As Boolean Implements PWID.IPACTwareControl.Unload
        ' The host is told of the unload before the references it supplied are dropped.
        m_PWEvent.OnUnload()
        m_PWEvent = Nothing
        m_PWWindow = Nothing
        m_Source = Nothing
        Unload = True
    End Function

    Private Sub btOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOk.Click
        Dim UserID As Long
        Dim Password As String
        Dim message As PWID.PACTwareEnumMessageTypes

        UserID = GetComboItemData(cmbUser)
        ' Each role has its own value, for example index 2 reads "Password2". Trim is needed
        ' because Str(2) gives " 2".
        Password = CType(clsRegistry.GetRegValue(Registry.LocalMachine, "Software\PACTware\PACTware 3.0\", "Users", "Password" & Trim(Str(UserID)), ""), String)

        ' An empty stored value means no password was set for that role, and the login is refused
        ' with the same message.
        If Password <> "" Then ' User_name muss mit richtigem Password kommen
            Password = Trim(Decrypt(Password))
            If Password <> txtPassword.Text Then
                message = PWID.PACTwareEnumMessageTypes.pwInformation
                Call ShowMessage(MSG_WRONG_PASSWORD, message, 0, "")
                Exit Sub
            End If
            ' The role enum is the index plus one, so Maintenance at index 2 becomes 3.
            m_Source.UserRole = CType(UserID + 1, PWID.PACTwareEnumUserRole)
        Else
            ' Passwort ist NULL-String --> es ist noch kein Password vergeben worden
            message = PWID.PACTwareEnumMessageTypes.pwInformation
            Call ShowMessage(MSG_WRONG_PASSWORD, message, 0, "")
            Exit Sub
        End If

        ' The saved index preselects this role the next time the dialog loads.
        Call clsRegistry.SetRegValue(Registry.CurrentUser, "Software\PACTware\PACTware 3.0\", "Settings", "UserRole", Trim(Str(UserID)))

        Dim Einstellungen As String
        ' Produces for example "OemService = 1; Administrator = 0", which the Load handler parses
        ' back.
        Einstellungen = COEMSERVICE & " = " & clsCheckbox.GetCheckbox(chkOEMService, "1", "0") & "; " & _
                        CADMINISTRATOR & " = " & clsCheckbox.GetCheckbox(chkAdministrator, "1", "0")

        m_Source.ExtendedSettings = Einstellungen
        Call clsRegistry.SetRegValue(Registry.CurrentUser, "Software\PACTware\PACTware 3.0\", "Settings", "ExtendedSettings", Einstellungen)
        ' The window closes only here on success; every failure exits earlier and leaves the
        ' dialog open.
        m_PWWindow.Unload()

    End Sub


    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        m_PWWindow.Unload()
    End Sub

    Private Sub ctrlUserLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ext As String
        Dim UserRole As Long

        ' Enter triggers OK and Esc triggers Cancel; this assumes the control already sits on a
        ' form.
        Me.ParentForm.AcceptButton = btOk
        Me.ParentForm.CancelButton = btCancel

        ext = CStr(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PACTware\PACTware 3.0\", "Settings", "ExtendedSettings", ""))
        ' The loop ends only once ext is empty, so it depends on NextString removing the part it
        ' takes from ext.
        While ext <> ""
            Dim hlp As String
            Dim name As String
            hlp = clsStringUtil.NextString(ext, ";", "", False)
            If hlp <> "" Then
                ' The name before "=" is taken off and the value is left in hlp, so Val(" 1")
                ' gives 1; unknown names are ignored.
                name = clsStringUtil.NextString(hlp, "=", "", True)
                Select Case name
                    Case COEMSERVICE
                        Call clsCheckbox.SetCheckbox(chkOEMService, CType(Val(hlp), Short))
                    Case CADMINISTRATOR
                        Call clsCheckbox.SetCheckbox(chkAdministrator, CType(Val(hlp), Short))
                End Select
            End If
        End While
        ' With nothing saved, the default "4" preselects Administrator.
        UserRole = CLng(Val(clsRegistry.GetRegValue(Registry.CurrentUser, "Software\PACTware\PACTware 3.0\", "Settings", "UserRole", "4")))
        For i As Short = 0 To 4
            ' The source's default indexed property decides whether role i is offered at all.
            If m_Source(i) Then Call AddComboItem(cmbUser, m_UserRoleStr(i), i)
        Next
        Call SetComboItemData(cmbUser, UserRole, 0, True)
    End Sub

    Private Sub cmbUser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUser.SelectedIndexChanged
        Dim u As Integer

        u = GetComboItemData(cmbUser)
        ' Only indices 2 and up may set the extra flags; lower roles have them cleared so that
        ' loaded settings are not kept for them.
        chkAdministrator.Enabled = (u >= 2)
        chkOEMService.Enabled = (u >= 2)
        If u < 2 Then
            chkAdministrator.Checked = False
            chkOEMService.Checked = False
        End If
    End Sub

End Class
