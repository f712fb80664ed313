''' <summary>
''' File → New and closing the main window with unsaved changes ask through the kernel's
''' save-changes window (ctrlChanged).
''' </summary>
Public Class SaveChangesTests

    ''' <summary>
    ''' The handler is registered before the menu click, so it is ready when New shows ctrlChanged;
    ''' button names the caption to press.
    ''' </summary>
    Private Shared Sub NewAnswering(ByVal main As TestMain, ByVal button As String)
        WhenShown("ctrlChanged", Sub(c) AnswerChanged(c, button))
        ClickMenu(main, "Datei", "Neu")
    End Sub

    ''' <summary>
    ''' Abbrechen (0) keeps the project; Speichern (2) saves it under its name, then starts anew;
    ''' Verwerfen (1) starts anew without saving.
    ''' </summary>
    <Fact>
    Public Sub NewAfterChangeAsksToSave()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "anlage.PW3")
        Dim main As TestMain = StartProgram()
        Try
            ' Saving first gives the project a name, so Speichern later writes to strFile without
            ' asking for one.
            main.Action.SaveProject(strFile)
            Dim strId As String = Id(AddSensor(main))
            ' Adding the sensor marked the project changed; Abbrechen leaves both the node and the
            ' Changed flag.
            NewAnswering(main, "Abbrechen")
            Assert.NotNull(main.Kernel.Project.GetProjectNode(strId))
            Assert.True(main.Kernel.Project.Changed)

            NewAnswering(main, "Speichern")
            Assert.Equal(0, main.Kernel.Project.Collection.Count)
            ' The saved text must hold the sensor's id, and it is kept to compare after Verwerfen.
            Dim strSaved As String = IO.File.ReadAllText(strFile)
            Assert.Contains(strId, strSaved)

            AddSensor(main)
            NewAnswering(main, "Verwerfen")
            Assert.Equal(0, main.Kernel.Project.Collection.Count)
            Assert.False(main.Kernel.Project.Changed)
            ' Verwerfen left the file exactly as Speichern wrote it.
            Assert.Equal(strSaved, IO.File.ReadAllText(strFile))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ExitAfterChangeAsksAndAbbrechenKeepsProgramOpen()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim strId As String = Id(AddSensor(main))
            main.CloseAnswer = "Abbrechen"
            ClickMenu(main, "Datei", "Beenden")
            Assert.True(main.Visible And tree.Visible)
            Assert.NotNull(TreeNodeOf(tree, strId))
            Assert.True(main.Kernel.Project.Changed)
        Finally
            ' Set back to Verwerfen so this Close discards the change and really closes the
            ' window.
            main.CloseAnswer = "Verwerfen"
            main.Close()
        End Try
    End Sub
End Class
