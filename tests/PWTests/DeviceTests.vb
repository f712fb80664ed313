''' <summary>
''' The device jobs, started from the program: the catalogue scan, adding a device from the
''' catalogue, deleting it with its children, copy and paste through the clipboard, and the project
''' saved and opened again; through the kernel, the device object PWDO_PWIDL with its project nodes and
''' the stand-in drivers.
''' </summary>
Public Class DeviceTests

    Private Const CSCANNED As String = "pw-channel|pw-comm|pw-sensor|pw-valve"

    ''' <summary>
    ''' Starts and closes the program; the captions of the catalogue it had, sorted.
    ''' </summary>
    Private Function CatalogueAtStart() As String
        Dim main As TestMain = StartProgram()
        Dim col As New List(Of String)
        Try
            For i As Integer = 1 To main.Kernel.Catalogue.Count
                col.Add(main.Kernel.Catalogue.Item(i).Name)
            Next
        Finally
            main.Close()
        End Try
        col.Sort()
        Return String.Join("|", col)
    End Function

    ''' <summary>
    ''' Runs the steps, then puts back the catalogue file of the test folder (or its absence) and
    ''' the REGISTRYCHANGED value; steps get the registry key that holds it.
    ''' </summary>
    Private Sub KeepingCatalogue(ByVal steps As Action(Of RegistryKey))
        Dim strCat As String = IO.Path.Combine(ProgramPath, "PACTWARE.CAT")
        Dim strKept As String = If(IO.File.Exists(strCat), IO.File.ReadAllText(strCat), Nothing)
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\PACTware Edition 2")
        Dim objFlag As Object = key.GetValue("REGISTRYCHANGED", 0)
        Try
            steps(key)
        Finally
            If strKept Is Nothing Then IO.File.Delete(strCat) Else IO.File.WriteAllText(strCat, strKept)
            key.SetValue("REGISTRYCHANGED", objFlag)
            key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CatalogueIsScannedWithoutFileOrWhenRegistryChangedAndElseLoadedFromFile()
        KeepingCatalogue(Sub(key)
                             Dim strCat As String = IO.Path.Combine(ProgramPath, "PACTWARE.CAT")
                             Dim xml As New Xml.XmlDocument
                             ' The first start, without a catalogue file, scans the drivers and saves the file.
                             IO.File.Delete(strCat)
                             Assert.Equal(CSCANNED, CatalogueAtStart())
                             xml.Load(strCat)
                             Assert.Equal(4, xml.SelectNodes("PACTwareCatalogue/Nodes/*").Count)

                             ' The next start reads the file and does not scan: an entry taken out of it stays out.
                             Dim valve As Xml.XmlNode = xml.SelectSingleNode("PACTwareCatalogue/Nodes/*[contains(NodeData/@Data, 'PWDrivers.ValveDTM')]")
                             valve.ParentNode.RemoveChild(valve)
                             xml.Save(strCat)
                             Assert.Equal("pw-channel|pw-comm|pw-sensor", CatalogueAtStart())

                             ' The installer's REGISTRYCHANGED forces a scan once. (/INITDB, the other
                             ' forced scan, is read from the process's own command line, which a test
                             ' in this process cannot set.)
                             key.SetValue("REGISTRYCHANGED", 1)
                             Assert.Equal(CSCANNED, CatalogueAtStart())
                             Assert.Equal(0, CInt(key.GetValue("REGISTRYCHANGED")))
                         End Sub)
    End Sub

    ''' <summary>
    ''' The progress window of the catalogue's load stays open while the file is read; closed by
    ''' hand, it stops the load (here before the first entry) and closes once the load has ended.
    ''' </summary>
    <Fact>
    Public Sub CatalogueLoadStopsWhenItsWindowIsClosedByHand()
        KeepingCatalogue(Sub(key)
                             CatalogueAtStart()
                             Dim main As New ClosingLoadMain
                             WhenShown(Of PWUA.ctrlUserLogin)(Sub(c) Login(c, "Administrator", PWSetup.modSetup.CADMINPASSWORD))
                             main.Show()
                             Try
                                 Assert.True(main.StayedOpen)
                                 Assert.Equal(0, main.Kernel.Catalogue.Count)
                                 Assert.True(CType(main.Kernel.Catalogue, IPACTwareWindowEvents).UnloadValid(Nothing))
                             Finally
                                 main.Close()
                             End Try
                         End Sub)
    End Sub

    ''' <summary>
    ''' A main window that closes the progress window of the catalogue's load by hand as soon as the
    ''' load has begun; StayedOpen tells whether the window was still open right after.
    ''' </summary>
    Private Class ClosingLoadMain
        Inherits TestMain
        Implements IPACTwareWindowEvents
        Public StayedOpen As Boolean
        Private m_Load As IPACTwareWindowEvents

        Public Overrides Function ShowProgressWindow(ByVal sink As IPACTwareWindowEvents, ByVal title As String) As String
            If title <> "Lade Gerätekatalog" Then Return MyBase.ShowProgressWindow(sink, title)
            m_Load = sink
            Return MyBase.ShowProgressWindow(Me, title)
        End Function

        Private Sub Loading(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnLoad
            Dim frm As Form = Application.OpenForms.Cast(Of Form).Last(Function(f) f.Controls.OfType(Of ProgressBar).Any)
            frm.BeginInvoke(New MethodInvoker(Sub()
                                                  frm.Close()
                                                  StayedOpen = frm.Visible
                                              End Sub))
            m_Load.OnLoad(wnd)
        End Sub

        Private Sub Unloading(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnUnload
            m_Load.OnUnload(wnd)
        End Sub

        Private Function UnloadValid(ByVal wnd As IPACTwareWindow) As Boolean Implements IPACTwareWindowEvents.UnloadValid
            Return m_Load.UnloadValid(wnd)
        End Function
    End Class

    <Fact>
    Public Sub ScanListsDriversThatAreMissingOrHaveNoClassUnderTheirOwnNames()
        KeepingCatalogue(Sub(key)
                             Try
                                 key.CreateSubKey("Components\pw-empty").SetValue("Vendor", "PW Stand-in")
                                 key.CreateSubKey("Components\pw-missing").SetValue("", "PWDrivers.MissingDTM")
                                 key.SetValue("REGISTRYCHANGED", 1)
                                 Assert.Equal("pw-channel|pw-comm|pw-empty|pw-missing|pw-sensor|pw-valve", CatalogueAtStart())
                             Finally
                                 key.DeleteSubKeyTree("Components\pw-empty", False)
                                 key.DeleteSubKeyTree("Components\pw-missing", False)
                             End Try
                         End Sub)
    End Sub

    <Fact>
    Public Sub DeviceFromCatalogueGoesUnderValidParentAndInvalidParentIsRefused()
        Dim main As TestMain = StartProgram()
        Try
            Dim lsv As ListView = CatalogueList(main)
            Dim tree As TreeView = ProjectTree(main)

            ' Add entry with the host PC selected: the driver and the two channels it creates.
            AddEntry(lsv, tree, Nothing, "pw-comm")
            Dim channels As List(Of IPACTwareProjectNode) = NodesOf(main, "pw-channel")
            Assert.Equal(2, channels.Count)

            ' Double click with a channel selected, drag onto the other channel.
            SelectNode(tree, channels(0))
            SelectEntry(lsv, "pw-sensor")
            Raise(lsv, "OnDoubleClick", EventArgs.Empty)
            Drop(tree, channels(1), SelectEntry(lsv, "pw-valve").id)
            Assert.Same(channels(0), NodesOf(main, "pw-sensor")(0).Parents.Item(1))
            Assert.Same(channels(1), NodesOf(main, "pw-valve")(0).Parents.Item(1))
            Assert.Equal("HOST PC|  pw-comm|    [ * ] pw-channel|      pw-sensor|    [ * ] pw-channel|      pw-valve", TreeText(tree))

            ' Under a field device the entry goes to the nearest parent that takes it; the view's
            ' reference comes back with the new node.
            Dim log As New clsEventLog
            main.Kernel.Project.AddEventSink(log)
            AddEntry(lsv, tree, NodesOf(main, "pw-sensor")(0), "pw-valve")
            Assert.Same(channels(0), NodesOf(main, "pw-valve")(1).Parents.Item(1))
            Assert.Matches("^Add \{[0-9A-F-]{36}\} " & Text.RegularExpressions.Regex.Escape(Id(NodesOf(main, "pw-valve")(1))) & "$", log.Events.Single)

            ' No parent up to the root takes a field device under the communication driver.
            AddEntry(lsv, tree, NodesOf(main, "pw-comm")(0), "pw-sensor")
            Assert.Equal(1, NodesOf(main, "pw-sensor").Count)
            Assert.Contains("Der Gerätetreiber <pw-sensor> konnte nicht in das Projekt eingefügt werden!", main.Messages)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The project saved to a new file; the number of nodes it holds.
    ''' </summary>
    Private Function SavedNodes(ByVal main As TestMain) As Integer
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "anlage.PW3")
        Assert.True(main.Action.SaveProject(strFile))
        Dim xml As New Xml.XmlDocument
        xml.Load(strFile)
        Return xml.SelectNodes("PACTwareProject/ProjectNodes/ProjectNode").Count
    End Function

    <Fact>
    Public Sub DeleteKeyRemovesDeviceWithItsChildrenFromProjectAndDatabase()
        Dim main As TestMain = StartProgram()
        Try
            Dim lsv As ListView = CatalogueList(main)
            Dim tree As TreeView = ProjectTree(main)
            AddEntry(lsv, tree, Nothing, "pw-comm")
            AddEntry(lsv, tree, NodesOf(main, "pw-channel")(0), "pw-sensor")
            Assert.Equal(4, SavedNodes(main))

            SelectNode(tree, NodesOf(main, "pw-comm")(0))
            Raise(tree, "OnKeyDown", New KeyEventArgs(Keys.Delete))
            Assert.Equal(0, main.Kernel.Project.Collection.Count)
            Assert.Equal("HOST PC", TreeText(tree))
            Assert.Equal(0, SavedNodes(main))
            Assert.Equal({"Soll das Gerät <pw-comm> aus dem Projekt gelöscht werden?"}, main.Messages)
        Finally
            main.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NodeDraggedToClipboardIsPastedByButtonDoubleClickAndDragBack()
        Dim main As TestMain = StartProgram()
        Try
            Dim lsv As ListView = CatalogueList(main)
            Dim tree As TreeView = ProjectTree(main)
            Dim clip As TreeView = ClipboardTree(main)
            AddEntry(lsv, tree, Nothing, "pw-comm")
            AddEntry(lsv, tree, NodesOf(main, "pw-channel")(0), "pw-sensor")

            ' Copy: the driver with its channels and the device under a channel.
            Drop(clip, Nothing, NodesOf(main, "pw-comm")(0).id)
            Assert.Equal(4, main.Kernel.Clipboard.Collection.Count)
            Dim strCopy As String = TreeText(clip)

            ' Paste under the host PC by the button, by double click, by dragging back.
            SelectNode(tree, Nothing)
            Click(clip.Parent, "btPaste")
            SelectNode(tree, Nothing)
            Raise(clip, "OnDoubleClick", EventArgs.Empty)
            Drop(tree, Nothing, main.Kernel.SelectedClipboardNode.id)
            Pump()
            Assert.Equal(4, NodesOf(main, "pw-comm").Count)
            Assert.Equal(8, NodesOf(main, "pw-channel").Count)
            For Each sensor As IPACTwareProjectNode In NodesOf(main, "pw-sensor")
                Assert.Equal("pw-comm", sensor.Parents.Item(1).Parents.Item(1).Caption)
            Next
            Assert.Equal(strCopy, TreeText(clip))
            ' The copies keep the parameters: a new channel would have Channel=1.
            Assert.Equal(4, ProjectText(main, tree).Split("|"c).Count(Function(strLine) strLine.EndsWith("pw-channel Channel=2")))

            ' A copied field device is pasted only under a parent that takes it, with no climb.
            Drop(clip, Nothing, NodesOf(main, "pw-sensor")(0).id)
            Assert.Equal(1, main.Kernel.Clipboard.Collection.Count)
            SelectNode(tree, NodesOf(main, "pw-comm")(0))
            Click(clip.Parent, "btPaste")
            Assert.Equal(4, NodesOf(main, "pw-sensor").Count)
            Assert.Contains("Der Gerätetreiber <pw-sensor> konnte nicht in das Projekt eingefügt werden!", main.Messages)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fenster → Nebeneinander shows the project and the clipboard side by side, so that a project
    ''' node can be dragged from the one onto the other, which copies it.
    ''' </summary>
    <Fact>
    Public Sub TiledViewsShowSideBySideAndNodeDroppedOnClipboardIsCopied()
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            Dim clip As TreeView = ClipboardTree(main)
            Dim sensor As IPACTwareProjectNode = AddSensor(main)
            ClickMenu(main, "Fenster", "Nebeneinander")
            Assert.True(tree.Visible And clip.Visible)
            Assert.False(tree.RectangleToScreen(tree.ClientRectangle).IntersectsWith(clip.RectangleToScreen(clip.ClientRectangle)))
            Drop(clip, Nothing, Id(sensor))
            Assert.Equal("pw-sensor", main.Kernel.Clipboard.Collection.Item(1).Caption)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The project tree, a line a node with the path of captions to it and the driver's
    ''' parameters, sorted ("HOST PC > pw-comm Port=COM1 Baudrate=9600", ...): nodes of one caption
    ''' under one parent may show in either order.
    ''' </summary>
    Private Function ProjectText(ByVal main As TestMain, ByVal tree As TreeView) As String
        Dim col As New Dictionary(Of TreeNode, String)
        For Each nod As TreeNode In TreeNodes(tree)
            col(nod) = If(nod.Parent Is Nothing, "", col(nod.Parent) & " > ") & nod.Text
            If CStr(nod.Tag) <> "" Then
                For Each par As Object In CObj(main.Kernel.Project.GetProjectNode(CStr(nod.Tag)).ObjectPointer).Parameter
                    col(nod) &= " " & par.name & "=" & CStr(par.value)
                Next
            End If
        Next
        Return String.Join("|", col.Values.OrderBy(Function(strLine) strLine))
    End Function

    <Fact>
    Public Sub SavedProjectOpensWithSameTreeCaptionsAndChangedParameters()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "anlage.PW3")
        Dim main As TestMain = StartProgram()
        Try
            Dim lsv As ListView = CatalogueList(main)
            Dim tree As TreeView = ProjectTree(main)
            AddEntry(lsv, tree, Nothing, "pw-comm")
            AddEntry(lsv, tree, NodesOf(main, "pw-channel")(0), "pw-sensor")
            AddEntry(lsv, tree, NodesOf(main, "pw-channel")(1), "pw-valve")

            ' The sensor's tag changed in its parameter view (a double click on the node).
            SelectNode(tree, NodesOf(main, "pw-sensor")(0))
            Raise(tree, "OnDoubleClick", EventArgs.Empty)
            ' The view opens as the active child window, which holds the view, the view its grid.
            Dim grid As DataGridView = CType(main.ActiveMdiChild.Controls(0).Controls(0), DataGridView)
            grid.CurrentCell = grid.Rows(1).Cells(1)
            grid.BeginEdit(True)
            grid.EditingControl.Text = "PT 200"
            grid.EndEdit()
            Pump()

            Assert.True(main.Action.SaveProject(strFile))
            Pump()
            Dim strSaved As String = ProjectText(main, tree)
            Assert.Contains("> pw-sensor Address=1 Tag=PT 200 ", strSaved)
            Assert.True(main.Action.NewProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Pump()
            Assert.Equal("HOST PC", TreeText(tree))
            Assert.True(main.Action.OpenProject(strFile, PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Pump()
            Assert.Equal(strSaved, ProjectText(main, tree))
            Assert.False(main.Kernel.Project.Changed)

            ' A save that fails while the document is built leaves the file saved before.
            Dim strKept As String = IO.File.ReadAllText(strFile)
            main.Kernel.Database.AddPersistentObject(New Orphan)
            Assert.False(main.Action.SaveProject(strFile))
            Assert.Equal(strKept, IO.File.ReadAllText(strFile))
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A driver whose catalogue entry is gone, stored after its channel and the channel's device:
    ''' it is reported once, and the open fails, so that Save does not write over the file.
    ''' </summary>
    <Fact>
    Public Sub DriverThatFailsAfterItsChildrenIsReportedOnceAndFailsTheOpen()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "anlage.PW3")
        Dim main As TestMain = StartProgram()
        Try
            AddSensor(main)
            Assert.True(main.Action.SaveProject(strFile))
            Dim xml As New Xml.XmlDocument
            xml.Load(strFile)
            Dim lst As Xml.XmlNode = xml.SelectSingleNode("PACTwareProject/ProjectNodes")
            Dim comm As Xml.XmlElement = CType(lst.SelectSingleNode("*[@NodeCaption='pw-comm']"), Xml.XmlElement)
            CType(comm.FirstChild, Xml.XmlElement).SetAttribute("Data", comm.FirstChild.Attributes("Data").Value.Replace(">pw-comm<", ">pw-gone<"))
            lst.RemoveChild(lst.SelectSingleNode("*[@NodeCaption='pw-channel' and not(@NodeId=../*/@ParentNode)]"))
            lst.AppendChild(comm)
            xml.Save(strFile)
            main.Messages.Clear()
            Assert.False(main.Action.OpenProject(strFile, PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Assert.Equal({"Der Gerätetreiber <pw-comm> konnte nicht geladen werden!"}, main.Messages)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Persistent data without a parent node, which a save cannot place in the file.
    ''' </summary>
    Private Class Orphan
        Implements IPACTwareDescriptor, IPACTwarePersistentData
        Public ReadOnly Property id As String = "orphan" Implements IPACTwareDescriptor.id
        Public ReadOnly Property typ As PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
        Public ReadOnly Property ParentNode As IPACTwareDescriptor Implements IPACTwarePersistentData.ParentNode
        Public ReadOnly Property Changed As Boolean Implements IPACTwarePersistentData.Changed
        Public Function GetData() As String Implements IPACTwarePersistentData.GetData
            Return "data"
        End Function
        Public Sub SetData(ByVal data As String) Implements IPACTwarePersistentData.SetData
        End Sub
        Public Function GetPersistentData(ByVal d As IPACTwareDescriptor) As String Implements IPACTwarePersistentData.GetPersistentData
            Return ""
        End Function
        Public Function SetPersistentData(ByVal d As IPACTwareDescriptor, ByVal data As String) As Boolean Implements IPACTwarePersistentData.SetPersistentData
            Return False
        End Function
        Public Function LockData() As Boolean Implements IPACTwarePersistentData.LockData
            Return False
        End Function
        Public Function UnlockData() As Boolean Implements IPACTwarePersistentData.UnlockData
            Return False
        End Function
    End Class

End Class
