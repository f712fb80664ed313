''' <summary>
''' The project tree (PWPROJECT) opened from the View menu: its marks on the nodes, the selection shared
''' with the kernel, the Delete key's questions and the right-click device menu.
''' </summary>
Public Class ProjectViewTests

    ''' <summary>
    ''' Changed nodes show "[ * ]" until the project is saved; the host PC is bold while any node
    ''' is online, also after one of them went offline.
    ''' </summary>
    <Fact>
    Public Sub ChangedMarksUntilSavedAndHostBoldWhileAnyNodeOnline()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            Pump()
            Assert.Equal(2, TreeText(tree).Split("|"c).Count(Function(s) s.EndsWith("    [ * ] pw-channel")))
            main.Action.SaveProject(IO.Path.Combine(NewTempFolder(), "marken.PW3"))
            Pump()
            Assert.DoesNotContain("[ * ]", TreeText(tree))

            main.Kernel.Project.ConnectNode(Id(sensor), False)
            main.Kernel.Project.DisconnectNode(Id(sensor))
            Pump()
            Assert.False(TreeNodeOf(tree, Id(sensor)).NodeFont.Bold)
            Assert.True(tree.Nodes(0).NodeFont.Bold)
            main.Kernel.Project.DisconnectNode(Id(sensor.Parents.Item(1)))
            main.Kernel.Project.DisconnectNode(Id(Node(main, "pw-comm")))
            Pump()
            Assert.False(tree.Nodes(0).NodeFont.Bold)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub SelectionIsSharedWithKernel()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            SelectNode(tree, sensor)
            Assert.Equal(Id(sensor), Id(main.Kernel.SelectedProjectNode))
            SelectNode(tree, Nothing)
            Assert.Null(main.Kernel.SelectedProjectNode)
            main.Kernel.SelectedProjectNode = Node(main, "pw-comm")
            Pump()
            Assert.Equal(Id(Node(main, "pw-comm")), CStr(tree.SelectedNode.Tag))
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Delete asks 501 first: an online node is then refused with 502, and No keeps an offline one.
    ''' </summary>
    <Fact>
    Public Sub DeleteKeyRefusesOnlineNodeAndNoKeepsIt()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            main.Kernel.Project.ConnectNode(Id(sensor), False)
            SelectNode(tree, sensor)
            Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            main.Kernel.Project.DisconnectNode(Id(sensor))
            main.Answers.Enqueue(PACTwareEnumMessageReturn.PWMsg_Answer_No)
            Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            Assert.Same(sensor, Node(main, "pw-sensor"))
            Assert.NotNull(TreeNodeOf(tree, Id(sensor)))
            Dim strAsk As String = "Soll das Gerät <pw-sensor> aus dem Projekt gelöscht werden?"
            Assert.Equal({strAsk, "Das Gerät ist online und kann nicht gelöscht werden." & vbCrLf & "Trennen Sie zuerst die Verbindung.", strAsk}, main.Messages)
        Finally
            main.Close()
            PWDrivers.modSimulation.Devices.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' A right-click selects the node and opens the host's device menu for it: the online entries,
    ''' then the windows of its device object, which open from there.
    ''' </summary>
    <Fact>
    Public Sub RightClickOpensDeviceMenu()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            SelectNode(tree, Nothing)
            Dim rct As Drawing.Rectangle = TreeNodeOf(tree, Id(sensor)).Bounds
            Raise(tree, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, rct.X + 2, rct.Y + 2, 0))
            Assert.Equal(Id(sensor), Id(main.Kernel.SelectedProjectNode))
            Dim mnu As ContextMenuStrip = ShownMenus.Single
            Assert.Equal("&Verbindung aufbauen", mnu.Items(0).Text)
            mnu.Items.Cast(Of ToolStripItem).Last.PerformClick()
            mnu.Close()
            Pump()
            Assert.Equal("ctrlProperties", main.ActiveMdiChild.Controls(0).GetType.Name)
        Finally
            main.Close()
        End Try
    End Sub
End Class
