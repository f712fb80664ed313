''' <summary>
''' The program's start with its login, and the File menu's jobs.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub LoginWithPasswordOpensMainWindowWithRole()
        Dim main As TestMain = StartProgram()
        Try
            Assert.True(main.Visible)
            Assert.Equal(PACTwareEnumUserRole.pcrAdministrator, main.Kernel.UserRole)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub WrongPasswordKeepsDialogAndCancelEndsProgram()
        ' Built with New rather than StartProgram, so the login dialog can be answered by hand.
        Dim main As New TestMain
        Dim blnStillOpen As Boolean
        ' The handler tries a wrong password, records whether the dialog stayed visible, then
        ' cancels.
        WhenShown(Of PWUA.ctrlUserLogin)(Sub(c)
                                             Login(c, "Administrator", "wrong")
                                             blnStillOpen = c.Visible
                                             Click(c, "btCancel")
                                         End Sub)
        main.Show()
        Assert.True(blnStillOpen)
        Assert.Contains("Das Passwort ist falsch!", main.Messages)
        ' After Cancel no kernel exists and the main window is not shown.
        Assert.Null(main.Kernel)
        Assert.False(main.Visible)
    End Sub

    <Fact>
    Public Sub SaveAsWritesFileThatOpenReadsBack()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "anlage.PW3")
        Dim main As TestMain = StartProgram()
        Try
            Assert.True(main.Action.SaveProject(strFile))
            ' The saved text must contain ProjectNodes, the mark that the node list was written.
            Assert.Contains("ProjectNodes", IO.File.ReadAllText(strFile))
            Assert.True(main.Action.NewProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            ' A new project starts with an empty name.
            Assert.Equal("", main.Kernel.Project.Name)
            Assert.True(main.Action.OpenProject(strFile, PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Assert.Equal(strFile, main.Kernel.Project.Name)
            ' The title must be the file name once a " *" mark, if present, is removed.
            Assert.Equal(strFile & "", main.Text.Replace(" *", ""))
        Finally
            main.Close()
        End Try
    End Sub
End Class
