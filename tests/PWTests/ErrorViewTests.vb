''' <summary>
''' The error list (PWErrorMonitor) opened from the View menu, and the error message window (PWErrorMsg) that a new
''' error opens. Errors are raised as the parts raise theirs: an exception reported through
''' ShowExeption (source: the reporting part), or the kernel's error handler Add.
''' </summary>
Public Class ErrorViewTests

    Private Shared Sub RaiseError(ByVal text As String)
        PWUtil.modDebug.ShowExeption(New InvalidOperationException(text))
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clicks "Aktualisieren" once a new error has enabled it.
    ''' </summary>
    Private Shared Sub Acknowledge(ByVal errlist As Control)
        Application.DoEvents()
        Click(errlist, "btAcknowledge")
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers every error message window with OK while the test runs.
    ''' </summary>
    Private Shared Function AnswerMessages() As Timer
        Return Answering("ctrlErrorMsg", Sub(c) Click(c, "btOK"))
    End Function

    Private Shared Function ItemTexts(ByVal errlist As Control) As String()
        Return Find(Of ListView)(errlist, "lsvData").Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(3).Text).ToArray
    End Function

    ''' <summary>
    ''' New errors turn the button red and count them; Acknowledge ("Aktualisieren") lists them,
    ''' newest first, and takes the red state back.
    ''' </summary>
    <Fact>
    Public Sub NewErrorTurnsRedAndAcknowledgeListsNewestFirst()
        Dim main As TestMain = StartProgram()
        Dim tmr As Timer = AnswerMessages()
        Try
            Dim errlist As PWErrorMonitor.ctrlErrorMonitor = OpenView(Of PWErrorMonitor.ctrlErrorMonitor)(main, "Fehler-Monitor")
            Dim btAcknowledge As Button = Find(Of Button)(errlist, "btAcknowledge")
            RaiseError("Erster Fehler")
            RaiseError("Zweiter Fehler")
            Assert.True(btAcknowledge.Enabled)
            Assert.Equal(Drawing.Color.Red.ToArgb, btAcknowledge.BackColor.ToArgb)
            Assert.Equal("2 Gerätefehler", Find(Of Label)(errlist, "lblError").Text)

            Acknowledge(errlist)
            Assert.False(btAcknowledge.Enabled)
            Assert.Equal("", Find(Of Label)(errlist, "lblError").Text)
            Dim strItems() As String = ItemTexts(errlist)
            Assert.Equal(2, strItems.Length)
            Assert.StartsWith("0002 !!!!! Unhandled PACTware Exception", strItems(0))
            Assert.Contains("Zweiter Fehler", strItems(0))
            Assert.Contains("Erster Fehler", strItems(1))
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ClearEmptiesList()
        Dim main As TestMain = StartProgram()
        Dim tmr As Timer = AnswerMessages()
        Try
            Dim errlist As PWErrorMonitor.ctrlErrorMonitor = OpenView(Of PWErrorMonitor.ctrlErrorMonitor)(main, "Fehler-Monitor")
            RaiseError("Fehler")
            Acknowledge(errlist)
            Click(errlist, "btClear")
            Application.DoEvents()
            Assert.Empty(ItemTexts(errlist))
            Assert.Equal(0, CType(main.Kernel, IPACTwareErrorHandler).ErrorCount)
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Each listed entry: number, date and source on one line, its text indented below. A file
    ''' that cannot be written is reported as an error.
    ''' </summary>
    <Fact>
    Public Sub SaveWritesListedEntries()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "fehler.LOG")
        Dim main As TestMain = StartProgram()
        Dim tmr As Timer = AnswerMessages()
        Try
            Dim errlist As PWErrorMonitor.ctrlErrorMonitor = OpenView(Of PWErrorMonitor.ctrlErrorMonitor)(main, "Fehler-Monitor")
            CType(main.Kernel, IPACTwareErrorHandler).Add(CType(main.Kernel, IPACTwareDescriptor), "Zeile A" & vbCrLf & "Zeile B")
            Acknowledge(errlist)
            WhenFileDialog(strFile)
            Click(errlist, "btSave")
            Dim item As ListViewItem = Find(Of ListView)(errlist, "lsvData").Items(0)
            Assert.Equal("0001 " & item.SubItems(1).Text & " " & item.SubItems(2).Text & vbCrLf & "    Zeile A" & vbCrLf & "    Zeile B" & vbCrLf, IO.File.ReadAllText(strFile))
            WhenFileDialog(IO.Path.Combine(IO.Path.GetDirectoryName(strFile), "fehlt", "fehler.LOG"))
            Click(errlist, "btSave")
            Assert.Contains("ctrlErrorMonitor->btSave_Click", CType(main.Kernel, IPACTwareErrorHandler).ErrorItem(2).Description)
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub DoubleClickShowsEntryProperties()
        Dim main As TestMain = StartProgram()
        Dim tmr As Timer = AnswerMessages()
        Dim strShown As String = Nothing
        Try
            Dim errlist As PWErrorMonitor.ctrlErrorMonitor = OpenView(Of PWErrorMonitor.ctrlErrorMonitor)(main, "Fehler-Monitor")
            RaiseError("Fehler mit Details")
            Acknowledge(errlist)
            Dim lsv As ListView = Find(Of ListView)(errlist, "lsvData")
            lsv.Items(0).Selected = True
            WhenShown("frmErrorProperties", Sub(frm)
                                                strShown = frm.Controls.OfType(Of TextBox).First.Text
                                                frm.Controls.OfType(Of Button).First.PerformClick()
                                            End Sub)
            Raise(lsv, "OnDoubleClick", EventArgs.Empty)
            Assert.StartsWith("Lfd.Nr.: 0001" & vbCrLf, strShown)
            Assert.Contains("Quelle: PWUtil" & vbCrLf, strShown)
            Assert.Contains("Fehler mit Details", strShown)
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A new error opens the message window with the entry and its source; the View menu entry
    ''' shows the newest entry again.
    ''' </summary>
    <Fact>
    Public Sub NewErrorOpensMessageWithEntryAndSource()
        Dim main As TestMain = StartProgram()
        Dim colShown As New List(Of String)
        Dim tmr As Timer = Answering("ctrlErrorMsg", Sub(c)
                                                         colShown.Add(Find(Of Label)(c, "lblSource").Text & ": " & Find(Of TextBox)(c, "txtMsg").Text)
                                                         Click(c, "btOK")
                                                     End Sub)
        Try
            RaiseError("Fehler im Programm")
            ClickMenu(main, "Ansicht", "Fehlermeldung")
            Assert.Equal(2, colShown.Count)
            Assert.StartsWith("PWUtil: !!!!! Unhandled PACTware Exception", colShown(0))
            Assert.Contains("Fehler im Programm", colShown(0))
            Assert.Equal(colShown(0), colShown(1))
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' "Ignore this source" stops the windows for that source only; its errors still reach the
    ''' list.
    ''' </summary>
    <Fact>
    Public Sub IgnoredSourceOpensNoFurtherMessage()
        Dim main As TestMain = StartProgram()
        Dim colShown As New List(Of String)
        Dim tmr As Timer = Answering("ctrlErrorMsg", Sub(c)
                                                         colShown.Add(Find(Of TextBox)(c, "txtMsg").Text)
                                                         Find(Of CheckBox)(c, "chkError").Checked = (colShown.Count = 1)
                                                         Click(c, "btOK")
                                                     End Sub)
        Try
            RaiseError("Fehler A")
            RaiseError("Fehler B")
            CType(main.Kernel, IPACTwareErrorHandler).Add(CType(main.Kernel, IPACTwareDescriptor), "Fehler C")
            Assert.Equal(2, colShown.Count)
            Assert.Contains("Fehler A", colShown(0))
            Assert.Equal("Fehler C", colShown(1))
            Assert.Equal(3, CType(main.Kernel, IPACTwareErrorHandler).ErrorCount)
        Finally
            main.Close()
            tmr.Dispose()
        End Try
    End Sub
End Class
