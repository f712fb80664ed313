''' <summary>
''' Online work on a device through the kernel, its progress-window helpers, the device's project
''' node and the stand-in driver with its simulated device: connect, upload, the parameter window,
''' download, disconnect, and the questions and failures these rest on.
''' </summary>
Public Class OnlineTests

    <Fact>
    Public Sub DeviceMenuConnectsProjectAndTreeShowsDeviceOnline()
        Dim main As TestMain = StartProgram()
        Try
            ClickMenu(main, "Ansicht", "Projekt")
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            Assert.False(ProjectTreeNode(main, sensor).NodeFont.Bold)
            ClickMenu(main, "Gerät", "Verbindung aufbauen")
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected, sensor.OnlineState)
            Assert.True(ProjectTreeNode(main, sensor).NodeFont.Bold)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub UploadReadsValuesOfSimulatedDevice()
        Dim main As TestMain = StartProgram()
        Try
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            Dim log As New clsEventLog
            main.Kernel.Project.AddEventSink(log)
            Assert.True(main.Kernel.Project.UploadNode(Id(sensor), False))
            Assert.Equal(1.25, sensor.ObjectPointer.Parameter.Item("Value").value)
            Assert.Equal(PACTwareEnumNodeChangeState.PWNodeChange_Changed, sensor.ChangeState)
            ' The project's listeners hear of the upload, also of a single node's.
            Assert.Equal({"Upload " & Id(sensor)}, log.Events)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A double-click on the device in the project tree opens its parameter window; the value
    ''' typed there goes to the driver and, by download, to the device.
    ''' </summary>
    <Fact>
    Public Sub ParameterChangedInWindowIsDownloadedToDevice()
        Dim main As TestMain = StartProgram()
        Try
            ClickMenu(main, "Ansicht", "Projekt")
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            Dim tree As TreeView = ProjectTreeNode(main, sensor).TreeView
            tree.SelectedNode = ProjectTreeNode(main, sensor)
            Raise(tree, "OnDoubleClick", EventArgs.Empty)
            Dim window As Control = main.ActiveMdiChild.Controls(0)
            Assert.Equal("ctrlParameter", window.GetType.Name)
            Dim grid As DataGridView = window.Controls.OfType(Of DataGridView).First
            grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Tag").Cells(1)
            grid.BeginEdit(True)
            grid.EditingControl.Text = "PT 200"
            grid.EndEdit()
            Assert.Equal("PT 200", sensor.ObjectPointer.Parameter.Item("Tag").value)
            Dim log As New clsEventLog
            main.Kernel.Project.AddEventSink(log)
            Assert.True(main.Kernel.Project.DownloadNode(Id(sensor), False))
            Assert.Equal("PT 200", PWDrivers.modSimulation.Devices("pw-sensor:1")("Tag"))
            Assert.Equal({"Download " & Id(sensor)}, log.Events)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectTakesDeviceOfflineAndLeavesItsChannel()
        Dim main As TestMain = StartProgram()
        Try
            ClickMenu(main, "Ansicht", "Projekt")
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            Assert.True(main.Kernel.Project.DisconnectNode(Id(sensor)))
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected, sensor.OnlineState)
            Assert.False(ProjectTreeNode(main, sensor).NodeFont.Bold)
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected, sensor.Parents.Item(1).OnlineState)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Upload of a device that is not connected asks to connect it first (205): No stops, Yes
    ''' connects and uploads.
    ''' </summary>
    <Fact>
    Public Sub UploadOfUnconnectedDeviceAsksToConnectFirst()
        Dim main As TestMain = StartProgram()
        Try
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Answers.Enqueue(PACTwareEnumMessageReturn.PWMsg_Answer_No)
            main.Kernel.Project.UploadNode(Id(sensor), False)
            Assert.StartsWith("Der Gerätetreiber <pw-sensor> ist nicht mit dem Gerät verbunden.", main.Messages.Single)
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected, sensor.OnlineState)
            Assert.Equal(0.0, sensor.ObjectPointer.Parameter.Item("Value").value)
            Assert.True(main.Kernel.Project.UploadNode(Id(sensor), False))
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected, sensor.OnlineState)
            Assert.Equal(1.25, sensor.ObjectPointer.Parameter.Item("Value").value)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Abbrechen on a whole-project job's progress window asks before it stops. Yes stops it after
    ''' the node at hand and the job reports False (node: the last node of the run, with the state
    ''' it is left in); No lets it run on.
    ''' </summary>
    <Theory>
    <InlineData("connect", "pw-comm: verbunden", "Soll der Verbindungsaufbau abgebrochen werden?", PACTwareEnumMessageReturn.YES, "pw-sensor", 1)>
    <InlineData("connect", "pw-comm: verbunden", "Soll der Verbindungsaufbau abgebrochen werden?", PACTwareEnumMessageReturn.PWMsg_Answer_No, "pw-sensor", 2)>
    <InlineData("disconnect", "pw-channel: getrennt", "Soll das Trennen der Verbindung abgebrochen werden?", PACTwareEnumMessageReturn.YES, "pw-comm", 2)>
    <InlineData("upload", "pw-comm: Upload", "Soll der Upload abgebrochen werden?", PACTwareEnumMessageReturn.YES, "pw-sensor", 2)>
    <InlineData("download", "pw-comm: Download", "Soll der Download abgebrochen werden?", PACTwareEnumMessageReturn.YES, "pw-sensor", 2)>
    Public Sub CancelAsksBeforeJobStops(ByVal job As String, ByVal logged As String, ByVal question As String, ByVal answer As PACTwareEnumMessageReturn, ByVal caption As String, ByVal state As Integer)
        Dim main As TestMain = StartProgram()
        Try
            AddSensor(main)
            If job <> "connect" Then main.Kernel.Project.ConnectNode("", True)
            CancelWhenLogged(logged)
            main.Answers.Enqueue(answer)
            Dim blnDone As Boolean
            Select Case job
                Case "connect" : blnDone = main.Kernel.Project.ConnectNode("", True)
                Case "disconnect" : blnDone = main.Kernel.Project.DisconnectNode("")
                Case "upload" : blnDone = main.Kernel.Project.UploadNode("", True)
                Case "download" : blnDone = main.Kernel.Project.DownloadNode("", True)
            End Select
            Assert.Equal({question}, main.Messages)
            Assert.Equal(answer = PACTwareEnumMessageReturn.PWMsg_Answer_No, blnDone)
            Assert.Equal(state, CInt(Node(main, caption).OnlineState))
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A download with the child flag that stops at a later node (its connect declined) ends the
    ''' project download of the node that began one before.
    ''' </summary>
    <Fact>
    Public Sub DownloadStoppedAtLaterNodeEndsProjectDownloadBegun()
        Dim main As TestMain = StartProgram()
        Try
            Dim comm As IPACTwareProjectNode = AddSensor(main).Parents.Item(1).Parents.Item(1)
            main.Kernel.Project.ConnectNode(Id(comm), False)
            Dim log As New clsEventLog
            CType(comm, IPACTwareProjectNodeInt).AddEventSink(log)
            main.Answers.Enqueue(PACTwareEnumMessageReturn.PWMsg_Answer_No)
            main.Kernel.Project.DownloadNode(Id(comm), True)
            Assert.StartsWith("Der Gerätetreiber <pw-channel> ist nicht mit dem Gerät verbunden.", main.Messages.Single)
            Assert.Equal({"Start " & Id(comm), "End " & Id(comm)}, log.Events)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A driver that fails to connect (its parameters gone, so it throws) is reported, and the
    ''' connect helper does not stay subscribed to its node.
    ''' </summary>
    <Fact>
    Public Sub FailedConnectIsReportedAndHelperLeavesNode()
        Dim main As TestMain = StartProgram()
        Try
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor.Parents.Item(1)), False)
            Dim sinks As Object = sensor.GetType.GetField("m_CallbackCol", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(sensor)
            Dim lngSinks As Integer = sinks.Count
            sensor.ObjectPointer.Parameter.Clear()
            Dim strMsg As String = ""
            WhenShown("ctrlErrorMsg", Sub(c)
                                          strMsg = Find(Of TextBox)(c, "txtMsg").Text
                                          Click(c, "btOK")
                                      End Sub)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            Assert.Contains("clsProjectNode->Connect", strMsg)
            Assert.Equal(PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected, sensor.OnlineState)
            Assert.Equal(lngSinks, CInt(sinks.Count))
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Upload and download report failure when the main window could not open their progress
    ''' window: nothing ran.
    ''' </summary>
    <Fact>
    Public Sub UploadAndDownloadFailWithoutProgressWindow()
        Dim main As New NoProgressMain
        WhenShown(Of PWUA.ctrlUserLogin)(Sub(c) Login(c, "Administrator", PWSetup.modSetup.CADMINPASSWORD))
        main.Show()
        Try
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            main.Failing = True
            Assert.False(main.Kernel.Project.UploadNode(Id(sensor), False))
            Assert.False(main.Kernel.Project.DownloadNode(Id(sensor), False))
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>A main window whose progress windows fail to open once Failing is set.</summary>
    Private Class NoProgressMain
        Inherits TestMain
        Public Failing As Boolean

        Public Overrides Function ShowProgressWindow(ByVal sink As IPACTwareWindowEvents, ByVal title As String) As String
            If Failing Then Return ""
            Return MyBase.ShowProgressWindow(sink, title)
        End Function
    End Class
End Class
