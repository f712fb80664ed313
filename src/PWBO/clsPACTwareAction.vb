' Carries out project-level actions (new, open and save) and the device catalogue scan, and
' reports each outcome to the registered action event sinks. New and Open first offer to save a
' changed project through a modal save dialog, whose answer comes back through AskChangedState
' into m_AskChangeState. The catalogue scan visits the global device objects one at a time. Each
' device is asked for its catalogue nodes and hands them back through OnGetCatalogueNodes into
' m_ScannedNodes. ReadNextDeviceCatalogue gathers these nodes into m_CatalogueScan and, after the
' last device, makes that collection the active catalogue. The other device event handlers only
' trace.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil

Public Class clsPACTwareAction
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareAction
    Implements PWID.IPACTwareDeviceEvents


    ''' <summary>
    ''' Action event sinks keyed by their descriptor id, so at most one sink per id can be
    ''' registered; every notification loop walks them in insertion order.
    ''' </summary>
    Private m_CallbackCol As New Collection
    Private m_DOIntCol As clsDOCollection
    Private m_DOCol As IPACTwareDeviceCollection

    ''' <summary>
    ''' 1-based position in PWBOInt.DeviceObjects of the device being scanned; ScanDeviceCatalogue
    ''' resets it to 0 and each ReadNextDeviceCatalogue call moves it on by one.
    ''' </summary>
    Private m_DoColPos As Int64

    ''' <summary>
    ''' Device whose catalogue is being read; this object is its event sink only while it is
    ''' current, so OnGetCatalogueNodes can only come from this device.
    ''' </summary>
    Private m_AktDO As IPACTwareDevice
    ''' <summary>
    ''' Catalogue built up by the running scan; it becomes the active catalogue only when the scan
    ''' ends.
    ''' </summary>
    Private m_CatalogueScan As clsCatalogueNodeCollection

    ''' <summary>
    ''' Handoff slot: OnGetCatalogueNodes fills it while the current device runs GetCatalogueNodes,
    ''' and ReadNextDeviceCatalogue takes it and clears it right after that call returns.
    ''' </summary>
    Private m_ScannedNodes As IPACTwareCatalogueNodeCollection

    ''' <summary>
    ''' Does one step of the scan and then calls itself for the next one. Each step first stores the
    ''' nodes from the previous device and then either finishes or queries the next device, so the
    ''' recursion depth grows with the device count. Example with 2 devices: call 1 (position 1)
    ''' queries device 1; call 2 (position 2) stores its nodes and queries device 2; call 3
    ''' (position 3) stores device 2's nodes and finishes.
    ''' </summary>
    Private Sub ReadNextDeviceCatalogue(ByVal nodes As IPACTwareCatalogueNodeCollection, ByVal cancel As Boolean)
        Dim i As Int64
        Dim node As IPACTwareCatalogueNode
        Dim scancol As IPACTwareCatalogueNodeCollection
        Dim actioneventsink As PWID.IPACTwareActionEvents
        Dim oldvis As clsCollection

        m_DoColPos = m_DoColPos + 1

        ' Detaches from the previous device before moving on, so it no longer sends events to this
        ' object.
        If Not m_AktDO Is Nothing Then
            m_AktDO.RemoveEventSink(Me)
        End If
        m_AktDO = Nothing
        If Not nodes Is Nothing Then
            For i = 1 To nodes.Count
                node = nodes.Item(i)
                ' Each gathered node registers this object as an event sink before it joins the
                ' new catalogue.
                node.AddEventSink(Me)
                m_CatalogueScan.Add(node)
            Next i
        End If
        ' Finishes once every device has been visited, or as soon as a device has reported
        ' failure; a cancel does not throw away the nodes gathered so far, because they are still
        ' saved below.
        If ((m_DoColPos > PWBOInt.DeviceObjects.Count) Or cancel) Then
            'Save Catalogue
            scancol = PWBOPriv.Catalogue
            ' Records each old node's Visible flag under its name plus its device type id, so a
            ' rescanned node with the same pair gets back the visibility it had before.
            oldvis = New clsCollection
            For i = 1 To scancol.Count
                node = scancol.Item(i)
                oldvis.Add(node.Visible, node.Name & node.DeviceTypeid)
            Next i
            scancol = m_CatalogueScan
            For i = 1 To scancol.Count
                node = scancol.Item(i)
                node.Visible = oldvis.Item(node.Name & node.DeviceTypeid, True)
            Next i
            ' The new catalogue is swapped in first, the sinks are then told the scan succeeded,
            ' and only after that is the catalogue saved and its changed flag cleared.
            PWBOPriv.CatalogueCollection = m_CatalogueScan
            For i = 1 To m_CallbackCol.Count
                actioneventsink = m_CallbackCol.Item(i)
                actioneventsink.OnScanDeviceCatalgue(True)
            Next
            m_CatalogueScan.SaveCatalogue()
            PWBOPriv.CatalogueChanged = False
            Exit Sub
        End If
        m_AktDO = PWBOInt.DeviceObjects.Item(m_DoColPos)
        m_AktDO.AddEventSink(Me)
        ' Nodes that the device reports through OnGetCatalogueNodes during this call land in
        ' m_ScannedNodes and are picked up right below; if it reports none, Nothing is passed on
        ' and nothing is added for it. A False return sets cancel, so the next step ends the scan.
        cancel = Not m_AktDO.GetCatalogueNodes
        nodes = m_ScannedNodes
        m_ScannedNodes = Nothing
        Call ReadNextDeviceCatalogue(nodes, cancel)
    End Sub
    ''' <summary>
    ''' Only write path into m_AskChangeState, which NewProject and OpenProject reset to 0 before
    ''' showing their modal save dialog and read back once it closes.
    ''' </summary>
    Friend WriteOnly Property AskChangedState() As Integer
        Set(ByVal Value As Integer)
            m_AskChangeState = Value
        End Set
    End Property
    Friend ReadOnly Property ActionCallbackCol() As Collection
        Get
            ActionCallbackCol = m_CallbackCol
        End Get
    End Property


    ''' <summary>
    ''' Registers a sink under its descriptor id. It returns False and logs an error when a sink
    ''' with that id is already present; a sink that does not expose IPACTwareDescriptor fails at
    ''' the assignment and is reported by the outer handler.
    ''' </summary>
    Public Function AddEventSink(ByVal sink As PWID.IPACTwareActionEvents) As Boolean Implements PWID.IPACTwareAction.AddEventSink
        Dim desc As IPACTwareDescriptor
        Dim AddErr As Exception

        AddEventSink = False

        Try
            Call modDebug.TraceIn()

            desc = sink
            Try
                m_CallbackCol.Add(sink, desc.id)
                AddEventSink = True
            Catch AddErr
                AddEventSink = False
            End Try
            If (AddEventSink = False) Then
                Call modDebug.ShowData(modDebug.PROT_ERROR, "Eventsink already defined! (" & desc.id & ")")
            End If

            Call modDebug.TraceOut()

        Catch AddEventSinkErr As Exception
            Call modDebug.ShowExeption(AddEventSinkErr)
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when a sink with the same descriptor id was registered and has been
    ''' removed; an unknown id is silently ignored and the result is False.
    ''' </summary>
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareActionEvents) As Boolean Implements PWID.IPACTwareAction.RemoveEventSink
        Dim desc As IPACTwareDescriptor
        Dim RemoveErr As Exception

        RemoveEventSink = False

        Try
            Call modDebug.TraceIn()

            desc = sink
            Try
                m_CallbackCol.Remove(desc.id)
                RemoveEventSink = True
            Catch RemoveErr
            End Try

            Call modDebug.TraceOut()

        Catch RemoveEventSinkErr As Exception
            Call modDebug.ShowExeption(RemoveEventSinkErr)
        End Try

    End Function

    ''' <summary>
    ''' Empties the current project, after offering to save it first, and then gives the empty
    ''' project the new name and notifies the sinks. Only users at MASTER or above are asked, and
    ''' only in interactive mode; in every other case the project is emptied without saving.
    ''' </summary>
    Public Function NewProject(ByVal name As String, ByVal mode As PWID.PACTwareEnumSaveMode) As Boolean Implements PWID.IPACTwareAction.NewProject
        Dim i As Int64
        Dim project As clsProject
        Dim succeed As Boolean
        Dim node As IPACTwareProjectNode
        Dim msg As String
        Dim defname As String
        Dim actioneventsink As PWID.IPACTwareActionEvents
        Dim class_err As Exception

        NewProject = False

        Try
            Call modDebug.TraceIn()

            succeed = True

            If PWUA.UserRole >= PACTwareEnumUserRole.MASTER Then
                'Austragen einer Modifikation der Selection
                CType(PWBO.Project, clsProject).TriggerChange()
                If PWBO.Project.Changed = True Then
                    If mode = PWID.PACTwareEnumSaveMode.PWSM_INTERACTIVE Then
                        m_AskChangeState = 0
                        ' The modal call returns after the dialog closes. Since the state was
                        ' reset to 0 beforehand, closing without an answer counts as abort.
                        PWPOUiKernel.ShowModalWindow(Me, PACTwareEnumUserinterfaceType.PWU_WINDOWS, "######SAVEDIALOG#######")
                        Select Case m_AskChangeState
                            Case 0
                                succeed = False
                            Case 1
                                succeed = True
                            Case 2
                                If PWUA.UserRole = PACTwareEnumUserRole.GUEST Then
                                    defname = ""
                                Else
                                    defname = PWBO.Project.Name
                                End If
                                ' The save result is kept in succeed; NewProject itself is set to
                                ' True again below once emptying starts.
                                NewProject = Me.SaveProject(defname)
                                If Not NewProject Then
                                    succeed = False
                                End If
                        End Select
                    End If
                End If
            End If

            If succeed Then
                NewProject = True
                project = PWBO.Project
                i = PWBO.Project.Collection.Count
                ' Walks the nodes from last to first, so removing one does not shift the positions
                ' still to be visited; with 3 nodes the order is 3, 2, 1.
                Do While (i >= 1)
                    node = PWBO.Project.Collection.Item(i)
                    ' A failed disconnect stops the loop and leaves the project partly emptied,
                    ' without renaming it or notifying the sinks.
                    If Not PWBO.Project.DisconnectNode(CType(node, IPACTwareDescriptor).id) Then
                        NewProject = False
                        Exit Do
                    End If
                    If Not project.RemoveNode(CType(node, IPACTwareDescriptor).id, clsGuid.GetGuid, False) Then
                        msg = node.Caption
                        ' A reply of No stops the loop. Any other reply marks the node as destroyed
                        ' and the loop goes on.
                        If ShowMessage(200, PACTwareEnumMessageTypes.PWNT_ERROR, 0, msg) = PACTwareEnumMessageReturn.PWMsg_Answer_No Then
                            NewProject = False
                            Exit Do
                        Else
                            Try
                                CType(PWBO.Project, clsProject).NodeDestroyed(node)
                            Catch destroyErr As Exception
                            End Try
                        End If
                    End If
                    i = i - 1
                Loop
                ' Only a complete emptying renames the project, marks it unchanged and notifies
                ' the sinks; if emptying stopped early, the sinks hear nothing.
                If NewProject Then
                    With CType(PWBO.Project, clsProject)
                        .ProjectName = name
                        .SetChangeFlag(False)
                    End With
                    For i = 1 To m_CallbackCol.Count
                        actioneventsink = m_CallbackCol.Item(i)
                        actioneventsink.OnNewProject(NewProject)
                    Next
                End If
            End If

            Call modDebug.TraceOut()

        Catch class_err
            Call modDebug.ShowExeption(class_err)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same save prompt as NewProject and then loads the named project through
    ''' PWDBInt.LoadData. The sinks are told the result in every case that reaches the end,
    ''' including a refusal at the prompt and a failed load.
    ''' </summary>
    Public Function OpenProject(ByVal name As String, ByVal mode As PWID.PACTwareEnumSaveMode) As Boolean Implements PWID.IPACTwareAction.OpenProject
        Dim i As Int64
        Dim actioneventsink As PWID.IPACTwareActionEvents
        Dim defname As String
        Dim class_err As Exception

        OpenProject = False

        Try
            Call modDebug.TraceIn()

            ' Blocks handling of the selected project node while the project is swapped; the flag
            ' is cleared again both at the normal end and in the exception handler.
            PWBOPriv.BlockSelectedProjectNode = True

            If PWUA.UserRole >= PACTwareEnumUserRole.MASTER Then
                CType(PWBO.Project, clsProject).TriggerChange()
                If PWBO.Project.Changed = True Then
                    If mode = PWID.PACTwareEnumSaveMode.PWSM_INTERACTIVE Then
                        m_AskChangeState = 0
                        PWPOUiKernel.ShowModalWindow(Me, PACTwareEnumUserinterfaceType.PWU_WINDOWS, "######SAVEDIALOG#######")
                        Select Case m_AskChangeState
                            Case 0
                                OpenProject = False
                            Case 1
                                OpenProject = True
                            Case 2
                                If PWUA.UserRole = PACTwareEnumUserRole.GUEST Then
                                    defname = ""
                                Else
                                    defname = PWBO.Project.Name
                                End If
                                OpenProject = Me.SaveProject(defname)
                        End Select
                    End If
                Else
                    OpenProject = True
                End If
            Else
                OpenProject = True
            End If
            If OpenProject Then
                OpenProject = modGlobalVariables.PWDBInt.LoadData(name)
                ' After a failed load the project name is cleared, so the project no longer
                ' carries the previous name.
                If Not OpenProject Then
                    With CType(PWBO.Project, clsProject)
                        .ProjectName = ""
                    End With
                End If
            End If
            For i = 1 To m_CallbackCol.Count
                actioneventsink = m_CallbackCol.Item(i)
                actioneventsink.OnOpenProject(OpenProject)
            Next

            PWBOPriv.BlockSelectedProjectNode = False

            Call modDebug.TraceOut()

        Catch class_err
            Call modDebug.ShowExeption(class_err)
            PWBOPriv.BlockSelectedProjectNode = False
        End Try

    End Function

    ''' <summary>
    ''' Saves under the given name through PWDBInt.SaveData, and the sinks are notified only when
    ''' the save succeeds; NewProject and OpenProject call it when the answer is to save first.
    ''' </summary>
    Public Function SaveProject(ByVal name As String) As Boolean Implements PWID.IPACTwareAction.SaveProject
        Dim i As Int64
        Dim actioneventsink As PWID.IPACTwareActionEvents
        Dim class_err As Exception

        SaveProject = False

        Try
            Call modDebug.TraceIn()

            SaveProject = modGlobalVariables.PWDBInt.SaveData(name)
            If SaveProject Then
                For i = 1 To m_CallbackCol.Count
                    actioneventsink = m_CallbackCol.Item(i)
                    actioneventsink.OnSaveProject()
                Next
            End If

            Call modDebug.TraceOut()

        Catch class_err
            Call modDebug.ShowExeption(class_err)
        End Try

    End Function

    ''' <summary>
    ''' Runs checks in order before starting the scan: the catalogue file must open for appending,
    ''' the project must be empty, and every sink must agree. After a failed check the later checks
    ''' are skipped. The scan then runs to completion inside this call, and True means it was
    ''' started, whether or not a device cancelled it.
    ''' </summary>
    Public Function ScanDeviceCatalogue() As Boolean Implements PWID.IPACTwareAction.ScanDeviceCatalogue
        Dim i As Integer
        Dim actioneventsink As PWID.IPACTwareActionEvents
        Dim filenr As Integer
        Dim class_err As Exception

        ScanDeviceCatalogue = False

        Try
            Call modDebug.TraceIn()

            ScanDeviceCatalogue = True
            filenr = FreeFile()
            Try
                ' Append mode creates the file if it is missing and leaves existing content alone;
                ' the file is closed at once, so this only tests whether it can be written.
                FileOpen(filenr, PACTware.Path & "PACTWARE.CAT", OpenMode.Append, OpenAccess.ReadWrite)
                Call FileClose(filenr)
            Catch openErr As Exception
                ScanDeviceCatalogue = False
            End Try
            If Not ScanDeviceCatalogue Then
                Call modMessage.ShowMessage(216, PACTwareEnumMessageTypes.PWNT_WARNING, 0, "")
            End If
            If ScanDeviceCatalogue Then
                If Not PWBO.Project Is Nothing Then
                    ' A scan is refused while the project holds any node.
                    If PWBO.Project.Collection.Count > 0 Then
                        Call modMessage.ShowMessage(212, PACTwareEnumMessageTypes.PWNT_WARNING, 0, "")
                        ScanDeviceCatalogue = False
                    End If
                End If
            End If
            If ScanDeviceCatalogue Then
                For i = 1 To m_CallbackCol.Count
                    actioneventsink = m_CallbackCol.Item(i)
                    ' Every sink is asked, even after one has refused; a single refusal is enough
                    ' to stop the scan.
                    If Not actioneventsink.ScanDeviceCatalogueValid() Then
                        ScanDeviceCatalogue = False
                    End If
                Next
            End If
            If ScanDeviceCatalogue Then
                ' A fresh collection and position 0 make the first ReadNextDeviceCatalogue call
                ' store no nodes and query device 1.
                m_CatalogueScan = New clsCatalogueNodeCollection
                m_DoColPos = 0
                Call ReadNextDeviceCatalogue(Nothing, False)
            End If

            Call modDebug.TraceOut()

        Catch class_err
            Call modDebug.ShowExeption(class_err)
        End Try

    End Function

    ''' <summary>
    ''' Like OnDeleteNode and OnMoveNode, this handler only traces; the only device event acted on
    ''' here is OnGetCatalogueNodes.
    ''' </summary>
    Public Sub OnCreateNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnCreateNode
        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch OnCreateNodeErr As Exception
            Call modDebug.ShowExeption(OnCreateNodeErr)
        End Try
    End Sub

    Public Sub OnDeleteNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnDeleteNode
        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch OnDeleteNodeErr As Exception
            Call modDebug.ShowExeption(OnDeleteNodeErr)
        End Try
    End Sub

    ''' <summary>
    ''' Called by the current device during GetCatalogueNodes; it only stores the collection, for
    ''' ReadNextDeviceCatalogue to pick up once that call returns.
    ''' </summary>
    Public Sub OnGetCatalogueNodes(ByVal nodes As PWID.IPACTwareCatalogueNodeCollection) Implements PWID.IPACTwareDeviceEvents.OnGetCatalogueNodes
        m_ScannedNodes = nodes
    End Sub

    Public Sub OnMoveNode(ByVal node As PWID.IPACTwareProjectNode, ByVal newparentnode As PWID.IPACTwareProjectNode, ByVal oldparentnode As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnMoveNode
        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch OnMoveNodeErr As Exception
            Call modDebug.ShowExeption(OnMoveNodeErr)
        End Try
    End Sub

    Friend Sub Initialise()
    End Sub
    Friend Sub Terminate()
    End Sub

    ''' <summary>
    ''' Answer to the save prompt as read by NewProject and OpenProject: 0 abort, 1 go on without
    ''' saving, 2 save first.
    ''' </summary>
    Private m_AskChangeState As Integer
End Class
