''' <summary>
''' The administrator's user administration, and what the next login makes of it.
''' </summary>
Public Class UserAdministrationTests

    <Fact>
    Public Sub RoleSwitchedOffAndNewPasswordTakeEffectAtNextLogin()
        Dim main As TestMain = StartProgram()
        Dim colRoles As New List(Of String)
        Try
            WhenShown(Of PWUA.ctrlOptions)(Sub(options)
                                                Find(Of CheckBox)(options, "chkUser0").Checked = False
                                                ' This is registered before btPassword1 is clicked,
                                                ' since that click opens the password window modally
                                                ' and blocks until it closes.
                                                WhenShown("frmUserChangePassword", Sub(frm)
                                                                                               Find(Of TextBox)(frm, "txtPassword").Text = "geheim"
                                                                                               Find(Of TextBox)(frm, "txtConfirm").Text = "geheim"
                                                                                               Click(frm, "btOK")
                                                                                           End Sub)
                                                Click(options, "btPassword1")
                                                Click(options, "btOK")
                                            End Sub)
            ClickMenu(main, "Extras", "Benutzerverwaltung...")
            ' The changes are checked through a fresh start and login, not in this session.
            main.Close()

            ' The program is not started through StartProgram, so this test's own login handler is
            ' the only one to answer the login dialog.
            main = New TestMain
            WhenShown(Of PWUA.ctrlUserLogin)(Sub(dlg)
                                                 For Each strRole As String In Find(Of ComboBox)(dlg, "cmbUser").Items.Cast(Of Object).Select(Function(o) o.ToString)
                                                     colRoles.Add(strRole)
                                                 Next
                                                 ' The empty password is refused and the dialog stays
                                                 ' open, so the second attempt in the same action can
                                                 ' still use it.
                                                 Login(dlg, "Bediener", "")
                                                 Login(dlg, "Bediener", "geheim")
                                             End Sub)
            main.Show()
            Assert.Equal({"Bediener", "Wartungs-Personal", "Planungs Ingenieur", "Administrator"}, colRoles)
            ' Only messages beginning with "Das Passwort" are compared, so exactly one refusal
            ' must have been shown, from the empty password.
            Assert.Equal({"Das Passwort ist falsch!"}, main.Messages.Where(Function(m) m.StartsWith("Das Passwort")))
            Assert.Equal(PACTwareEnumUserRole.pcrOperator, main.Kernel.UserRole)
        Finally
            main.Close()
            ' Installing again restores the installer's users and passwords for the tests that run
            ' after this one.
            PWSetup.modSetup.Install(ProgramPath)
        End Try
    End Sub

    <Fact>
    Public Sub PasswordMismatchIsRefused()
        Dim main As TestMain = StartProgram()
        Dim blnStillOpen As Boolean
        Try
            WhenShown(Of PWUA.ctrlOptions)(Sub(options)
                                                WhenShown("frmUserChangePassword", Sub(frm)
                                                                                               Find(Of TextBox)(frm, "txtPassword").Text = "eins"
                                                                                               Find(Of TextBox)(frm, "txtConfirm").Text = "zwei"
                                                                                               Click(frm, "btOK")
                                                                                               ' The window is read right after OK: when the
                                                                                               ' password and the confirmation differ, it must
                                                                                               ' still be open.
                                                                                               blnStillOpen = frm.Visible
                                                                                               Click(frm, "btCancel")
                                                                                           End Sub)
                                                Click(options, "btPassword4")
                                                ' Cancel discards the options, so nothing from this
                                                ' dialog is stored.
                                                Click(options, "btCancel")
                                            End Sub)
            ClickMenu(main, "Extras", "Benutzerverwaltung...")
            Assert.True(blnStillOpen)
            Assert.Contains("Das Passwort und die Bestätigung stimmen nicht überein!", main.Messages)
        Finally
            main.Close()
        End Try
        ' Checked after closing: Password4 in HKLM must still hold the installer's administrator
        ' password.
        Assert.Equal(PWSetup.modSetup.CADMINPASSWORD, Decrypt(CStr(Registry.LocalMachine.OpenSubKey("Software\PACTware\PACTware 3.0\Users").GetValue("Password4"))))
    End Sub
End Class
