''' <summary>
''' Help → "Info über …": one entry for each add-in, which opens the About window naming it.
''' </summary>
Public Class AboutTests

    <Fact>
    Public Sub HelpEntriesOpenEachAddinsAbout()
        Dim main As TestMain = StartProgram()
        Dim colShown As New List(Of String)
        Try
            Dim mnuHelp As ToolStripMenuItem = main.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).Single(Function(m) m.Text = "&Hilfe")
            For Each item As ToolStripItem In mnuHelp.DropDownItems
                ' The handler is registered before each click, because the About window appears
                ' during item.PerformClick.
                WhenShown("ctrlAbout", Sub(c)
                                           ' Keeps only the label's first line, up to the first
                                           ' carriage return.
                                           colShown.Add(item.Text & " = " & c.Controls.OfType(Of Label).Single.Text.Split(CChar(vbCr))(0))
                                           c.Controls.OfType(Of Button).Single.PerformClick()
                                       End Sub)
                item.PerformClick()
            Next
            Assert.Equal(7, colShown.Count)
            ' Each entry must read "Info über X... = X": the menu text without its prefix and dots
            ' must equal the window's first label line.
            Assert.All(colShown, Sub(s) Assert.Matches("^Info über (.+)\.\.\. = \1$", s))
        Finally
            main.Close()
        End Try
    End Sub
End Class
