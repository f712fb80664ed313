''' <summary>
''' The old project format (.PW): the extension picks its loader, which reads an Access database
''' through OleDb's Jet provider; here the provider is missing and the import fails.
''' </summary>
Public Class ImportPWTests

    ''' <summary>
    ''' A .PW file in either case goes to the old loader, even one the .PW3 loader would read; its
    ''' failure is reported, the project loses its name (so it is not saved over the old file) and
    ''' keeps its nodes.
    ''' </summary>
    <Theory>
    <InlineData("alt.PW")>
    <InlineData("alt.pw")>
    Public Sub OldProjectGoesToOldLoaderWhichFailsWithoutJet(ByVal name As String)
        Dim strFolder As String = NewTempFolder()
        Dim strMsg As String = ""
        Dim main As TestMain = StartProgram()
        Try
            AddSensor(main)
            Assert.True(main.Action.SaveProject(IO.Path.Combine(strFolder, "neu.PW3")))
            IO.File.Copy(IO.Path.Combine(strFolder, "neu.PW3"), IO.Path.Combine(strFolder, name))
            WhenShown("ctrlErrorMsg", Sub(c)
                                          strMsg = Find(Of TextBox)(c, "txtMsg").Text
                                          Click(c, "btOK")
                                      End Sub)
            Assert.False(main.Action.OpenProject(IO.Path.Combine(strFolder, name), PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Assert.Contains("clsLoadProjectPW2", strMsg)
            Assert.Contains("OleDb", strMsg)
            Assert.Equal("", main.Kernel.Project.Name)
            Assert.Equal(4, main.Kernel.Project.Collection.Count)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Saving under an old project's name (any case) asks for a .PW3 name instead of writing the
    ''' old file.
    ''' </summary>
    <Fact>
    Public Sub SavingUnderOldNameAsksForNewName()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "alt.pw")
        Dim blnAsked As Boolean
        Dim main As TestMain = StartProgram()
        Try
            WhenShown("DialogForm", Sub(c)
                                        blnAsked = True
                                        CType(c, Form).Close()
                                    End Sub)
            Assert.False(main.Action.SaveProject(strFile))
            Assert.True(blnAsked)
            Assert.False(IO.File.Exists(strFile))
        Finally
            main.Close()
        End Try
    End Sub
End Class
