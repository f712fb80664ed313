''' <summary>
''' The HART scan (PWHARTScan) opened from the View menu over a project with the stand-in communication
''' driver: its channels asked for the devices on their bus, the devices matched with the catalogue
''' and added under their channel.
''' </summary>
Public Class HartScanTests

    ''' <summary>
    ''' pw-comm (with its two channels) in the project, and the scan view open.
    ''' </summary>
    Private Function OpenScan(ByVal main As TestMain) As PWHARTScan.ctrlMainHartScan
        main.Kernel.Project.AddProjectNode("", "", CatalogueId(main, "pw-comm"), "")
        Return OpenView(Of PWHARTScan.ctrlMainHartScan)(main, "HART-Scan")
    End Function

    ''' <summary>
    ''' Clicks Start (and at once Stop, when stopped) and waits until the scan has ended: Start can
    ''' be clicked again.
    ''' </summary>
    Private Sub Scan(ByVal view As Control, Optional ByVal stopped As Boolean = False)
        Click(view, "_btnStart")
        If stopped Then Click(view, "_btnStop")
        For i As Integer = 1 To 500
            Pump()
            If Find(Of Button)(view, "_btnStart").Enabled Then Exit Sub
            Threading.Thread.Sleep(10)
        Next
    End Sub

    <Fact>
    Public Sub StartFindsAndMatchesFieldDevicesAndApplyAddsThemUnderTheirChannel()
        Dim main As TestMain = StartProgram()
        Try
            Dim view As Control = OpenScan(main)
            Scan(view)
            Assert.Equal("pw-comm|  pw-channel|    PT 100 - pw-sensor|    FV 200 - pw-valve|  pw-channel", TreeText(Find(Of TreeView)(view, "_trTopology")))
            Assert.Equal({"PT 100 1 pw-sensor PW Stand-in 1 1 5 1", "FV 200 2 pw-valve PW Stand-in 1 1 5 1"},
                         Find(Of ListView)(view, "_lstInfo").Items.Cast(Of ListViewItem).Select(Function(i) String.Join(" ", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))

            Click(view, "_btnApply")
            Dim channel As IPACTwareProjectNode = Node(main, "pw-channel")
            Assert.Same(channel, Node(main, "pw-sensor").Parents.Item(1))
            Assert.Same(channel, Node(main, "pw-valve").Parents.Item(1))

            ' Scanned again, the devices are the project's: Apply adds nothing.
            Scan(view)
            Click(view, "_btnApply")
            Assert.Equal(5, main.Kernel.Project.Collection.Count)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DeviceWithoutCatalogueEntryIsMarkedNotFoundAndNotApplied()
        Dim pump As Object() = PWDrivers.modSimulation.Row("P 300", 3, "pw-pump")
        pump(3) = "Andere GmbH"
        PWDrivers.modSimulation.Field(1).Add(pump)
        Dim main As TestMain = StartProgram()
        Try
            Dim view As Control = OpenScan(main)
            Scan(view)
            Dim item As ListViewItem = Find(Of ListView)(view, "_lstInfo").Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "P 300")
            Assert.Equal(5, item.ImageIndex)
            Assert.Contains("    P 300 - kein Treiber gefunden", TreeText(Find(Of TreeView)(view, "_trTopology")).Split("|"c))
            Click(view, "_btnApply")
            Assert.Equal(5, main.Kernel.Project.Collection.Count)
        Finally
            main.Close()
            PWDrivers.modSimulation.Field(1).Remove(pump)
        End Try
    End Sub

    <Fact>
    Public Sub StopCancelsRunningScan()
        Dim main As TestMain = StartProgram()
        Try
            Dim view As Control = OpenScan(main)
            Scan(view, True)
            Assert.Equal(0, Find(Of ListView)(view, "_lstInfo").Items.Count)
            Assert.Contains("Suche abgebrochen", Find(Of RichTextBox)(view, "_rtfLog").Text)
            Click(view, "_btnApply")
            Assert.Equal(3, main.Kernel.Project.Collection.Count)
        Finally
            main.Close()
        End Try
    End Sub
End Class
