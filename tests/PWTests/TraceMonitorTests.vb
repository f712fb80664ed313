''' <summary>
''' The trace monitor (PWMonitor), opened from the View menu: the kernel's log lines, the three filters of
''' its settings window, Clear, Save, and its open state across a restart. The monitor stores its
''' open state and filters in HKCU; each test puts them back.
''' </summary>
Public Class TraceMonitorTests
    Implements IDisposable

    Private ReadOnly m_Keys() As String = {"frmMonitor", "MonitorCom", "MonitorTrace", "MonitorDebug"}
    Private ReadOnly m_Old() As String = m_Keys.Select(Function(k) Setting(k, If(k = "frmMonitor", "0", "1"))).ToArray

    Public Sub Dispose() Implements IDisposable.Dispose
        For i As Integer = 0 To m_Keys.Length - 1
            SetSetting(m_Keys(i), m_Old(i))
        Next
    End Sub

    Private Shared Function Output(ByVal monitor As Control) As String
        Return Find(Of RichTextBox)(monitor, "rtfComm").Text
    End Function

    ''' <summary>
    ''' Ticks the settings window's boxes: chkData0 communication, chkData1 trace, chkData2 debug.
    ''' </summary>
    Private Shared Sub SetFilters(ByVal monitor As Control, ByVal com As Boolean, ByVal trace As Boolean, ByVal debug As Boolean)
        WhenShown("frmMonitorSettings", Sub(frm)
                                            Find(Of CheckBox)(frm, "chkData0").Checked = com
                                            Find(Of CheckBox)(frm, "chkData1").Checked = trace
                                            Find(Of CheckBox)(frm, "chkData2").Checked = debug
                                            Click(frm, "btOK")
                                        End Sub)
        Click(monitor, "btSettings")
    End Sub

    <Fact>
    Public Sub ShowsKernelTraceLines()
        Dim main As TestMain = StartProgram()
        Try
            Dim monitor As PWMonitor.ctrlMonitor = OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor")
            Dim btSave As Button = Find(Of Button)(monitor, "btSave")
            btSave.Focus()
            ClickMenu(main, "Datei", "Neu")
            Assert.Contains("+clsPACTwareAction->NewProject", Output(monitor))
            ' The lines are written without taking the focus from where the user works.
            Assert.True(btSave.Focused)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Each box hides its own kind of line from then on, and the choice is stored: a monitor opened
    ''' again shows the log filtered the same way.
    ''' </summary>
    <Fact>
    Public Sub FiltersHideTheirKindOfLine()
        Dim main As TestMain = StartProgram()
        Try
            Dim monitor As PWMonitor.ctrlMonitor = OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor")
            Dim log As IPACTwareLog = CType(main.Kernel, IPACTwareLog)
            Dim src As IPACTwareDescriptor = CType(main.Kernel, IPACTwareDescriptor)
            SetFilters(monitor, True, False, True)
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypTrace, "Trace 1")
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypMessage, "Kommunikation 1")
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypDebug, "Debug 1")
            SetFilters(monitor, False, True, False)
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypTrace, "Trace 2")
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypMessage, "Kommunikation 2")
            log.Add(src, PACTwareEnumLogTyp.PACTwareLogTypDebug, "Debug 2")
            Dim strText As String = Output(monitor)
            Assert.Equal({False, True, True, True, False, False}, {"Trace 1", "Kommunikation 1", "Debug 1", "Trace 2", "Kommunikation 2", "Debug 2"}.Select(Function(s) strText.Contains(s)))

            ClickMenu(main, "Ansicht", "Tracemonitor")
            strText = Output(OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor"))
            Assert.Equal({True, False, False, True, False, False}, {"Trace 1", "Kommunikation 1", "Debug 1", "Trace 2", "Kommunikation 2", "Debug 2"}.Select(Function(s) strText.Contains(s)))
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClearEmptiesViewAndLog()
        Dim main As TestMain = StartProgram()
        Try
            Dim monitor As PWMonitor.ctrlMonitor = OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor")
            CType(main.Kernel, IPACTwareLog).Add(CType(main.Kernel, IPACTwareDescriptor), PACTwareEnumLogTyp.PACTwareLogTypMessage, "Vor dem Löschen")
            Click(monitor, "btClear")
            Assert.Equal("", Output(monitor))
            Assert.Equal(0, CType(main.Kernel, IPACTwareLog).LogCount)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The file holds the shown lines, each ended by one CR LF (ctrlMonitor.vb:300 once turned the
    ''' CR LF of the text into CR CR LF).
    ''' </summary>
    <Fact>
    Public Sub SaveWritesShownLinesToLogFile()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "monitor.LOG")
        Dim main As TestMain = StartProgram()
        Try
            Dim monitor As PWMonitor.ctrlMonitor = OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor")
            CType(main.Kernel, IPACTwareLog).Add(CType(main.Kernel, IPACTwareDescriptor), PACTwareEnumLogTyp.PACTwareLogTypMessage, "Erste Zeile" & vbCrLf & "Zweite Zeile")
            WhenFileDialog(strFile)
            Click(monitor, "btSave")
            Dim strText As String = IO.File.ReadAllText(strFile)
            Assert.Contains("Erste Zeile" & vbCrLf & Space(12) & "Zweite Zeile" & vbCrLf, strText)
            Assert.Equal(Output(monitor) & vbCrLf, strText)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Closing the monitor's child window unloads it: the View menu's entry loses its check and
    ''' opens the monitor again.
    ''' </summary>
    <Fact>
    Public Sub ClosingChildWindowUnloadsMonitor()
        Dim main As TestMain = StartProgram()
        Try
            Dim mnuView As ToolStripMenuItem = main.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).First(Function(m) m.Text = "&Ansicht")
            Dim entryChecked As Func(Of Boolean) = Function() mnuView.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(m) m.Text = "&Tracemonitor").Checked
            OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor").FindForm.Close()
            Assert.False(entryChecked())
            Assert.NotNull(OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor"))
            Assert.True(entryChecked())
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OpenStateSurvivesRestart()
        Dim main As TestMain = StartProgram()
        Try
            OpenView(Of PWMonitor.ctrlMonitor)(main, "Tracemonitor")
            main.Close()
            main = StartProgram()
            Application.DoEvents()
            Assert.NotNull(FindOf(Of PWMonitor.ctrlMonitor)(main))
            ClickMenu(main, "Ansicht", "Tracemonitor")
            main.Close()
            main = StartProgram()
            Application.DoEvents()
            Assert.Null(FindOf(Of PWMonitor.ctrlMonitor)(main))
        Finally
            main.Close()
        End Try
    End Sub
End Class
