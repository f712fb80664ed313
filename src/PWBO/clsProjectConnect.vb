''' <summary>
''' Disconnects (clsProjectDisconnectHelper) and connects (clsProjectConnectHelper) project nodes
''' one at a time, each step waiting for the node's own event before moving on. Disconnect or
''' Connect first checks whether any node still needs the operation and, if so, hands the matching
''' callback and the helper itself to a clsProgressAction. In its non-STOPVALID branch the callback
''' fills m_Col, sizes the progress bar and starts the first node. The node's event handler
''' (OnDisConnect or OnOnlineState) then removes its sink, notifies every project callback object
''' and starts the next node. A sequence ends by clearing m_Active and unloading the progress
''' window, and a confirmed stop sets m_Cancel and detaches from the pending node.
''' </summary>
Friend Class clsProjectDisconnectHelper
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareProjectNodeIntEvents

    ''' <summary>
    ''' Empty string means the whole project; otherwise the key of the node whose subtree is
    ''' disconnected, looked up in the project collection.
    ''' </summary>
    Private m_NodeId As String
    ''' <summary>
    ''' Created only by Disconnect when work is needed; its window is unloaded whenever the sequence
    ''' ends, so every end path goes through PWWindow.Unload.
    ''' </summary>
    Private m_Progress As PWBO.clsProgressAction
    ''' <summary>
    ''' True from the callback's start branch until the sequence ends; the STOPVALID branch asks the
    ''' user only while this is set.
    ''' </summary>
    Private m_Active As Boolean = False

    ' helper class to collect nodes for async disconnection.
    ' start with slaves, stop if collection converges to "deleted"
    '     1. collection filled starting with node(s)
    '     2. first available (not deleted) node from collection is disconnected
    '        and removed from collection - OnDisconnect() is called async then
    '     3. step 2´ for all remaining nodes from collection
    '     Note: OnDisconnect() is also called from modulee_PWID:DisconnectNode()
    '           if the user is disconnecting one selected node by os-command
    '           Avoid double calls.

    Private m_Col As Collection
    ''' <summary>
    ''' Set when the user confirms a stop; Disconnect then returns False whatever Start reported.
    ''' </summary>
    Private m_Cancel As Boolean = False
    ''' <summary>
    ''' The node whose Disconnect is pending and whose event sink points at this helper; Nothing
    ''' while no step is pending, which makes OnDisConnect ignore events.
    ''' </summary>
    Private m_CurrentNode As PWID.IPACTwareProjectNode

    ''' <summary>
    ''' Recursive walk that queues nodes deepest-first: every node is inserted at the front, so
    ''' children end up before their parents. Example: root R with child C gives Add(R) into the
    ''' empty list, then C at index 1, so the list is [C, R] and C is disconnected first. Descent
    ''' continues only through connected or connecting nodes or nodes without the identification use
    ''' case; a disconnected node that supports identification ends that branch.
    ''' </summary>
    Private Sub AddToDisconnectCol(ByVal node As PWID.IPACTwareProjectNode)

        Dim i As Long

        ' Nodes without identification support are passed through so their children are still
        ' visited, but they are never queued themselves.
        If ((node.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) Or _
            (node.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection) Or _
            Not node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification)) Then

            If (node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification)) Then
                ' Insert-before index 1 needs an existing item, so the first node must be added
                ' plainly.
                If (Col.Count = 0) Then
                    Col.Add(node)
                Else
                    Col.Add(node, , 1)
                End If
            End If

            ' Childs is 1-based, matching the Collection indexing used here.
            For i = 1 To node.Childs.Count
                AddToDisconnectCol(node.Childs.Item(i))
            Next

        End If

    End Sub

    ''' <summary>
    ''' Takes the head of m_Col and asks every project callback object through DisconnectNodeValid;
    ''' the first refusal stops the loop and the sequence. If allowed, it registers this helper as
    ''' event sink, advances the progress bar and starts proxy.Disconnect, whose return value
    ''' becomes the result. On an empty list, a refusal or a failed Disconnect it cleans up, clears
    ''' m_Active and unloads the progress window, returning False.
    ''' </summary>
    Friend Function DisconnectNextNode() As Boolean

        Dim result As Boolean = False
        Dim i As Long
        Dim [Event] As PWID.IPACTwareProjectEvents
        Dim ChainCol As PWUtil.clsCollection
        Dim proxy As PWID.IPACTwareProjectNodeInt

        If m_Col.Count > 0 Then
            ' Removed from the list before the attempt so each node is tried at most once, even
            ' when the attempt fails.
            m_CurrentNode = m_Col.Item(1)
            m_Col.Remove(1)
            proxy = CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt)
            ChainCol = CType(PWBO.Project(), clsProject).CallbackCol

            ' With no listener at all nobody refuses.
            result = True
            ' Nothing entries count as approval; a later refusal still overrides an earlier
            ' approval because the loop exits on it.
            For i = 1 To ChainCol.Count
                [Event] = CType(ChainCol.Item(i), PWID.IPACTwareProjectEvents)

                ' call all callback objects from project collection
                If Not ([Event] Is Nothing) Then
                    result = [Event].DisconnectNodeValid(m_CurrentNode.id)
                    If Not result Then
                        Exit For
                    End If
                Else
                    result = True
                End If
            Next

            If result Then
                ' Registered before Disconnect is called so the completion notification
                ' OnDisConnect can reach this helper and continue the chain.
                proxy.AddEventSink(Me)

                With m_Progress
                    ' Each started node moves the bar one step past the position set in the
                    ' callback.
                    .SetState(.CurrentValue + 1, m_CurrentNode.Caption)
                End With

                result = proxy.Disconnect()

            Else
                ' Cleared because no sink was added on the refused path, so the cleanup below must
                ' not try to remove one.
                m_CurrentNode = Nothing
            End If

        Else
            m_CurrentNode = Nothing
        End If

        ' Reached with m_CurrentNode set only when proxy.Disconnect returned False, so proxy is
        ' assigned whenever RemoveEventSink is called here.
        If Not result Then
            If Not m_CurrentNode Is Nothing Then
                proxy.RemoveEventSink(Me)
                m_CurrentNode = Nothing
            End If
            m_Active = False
            m_Progress.PWWindow.Unload()
        End If

        DisconnectNextNode = result

    End Function

    ''' <summary>
    ''' Returns the live list, so the callback's AddToDisconnectCol fills the same collection that
    ''' DisconnectNextNode consumes.
    ''' </summary>
    Friend ReadOnly Property Col() As Collection
        Get
            Col = m_Col
        End Get
    End Property

    Friend ReadOnly Property Progress() As PWBO.clsProgressAction
        Get
            Progress = m_Progress
        End Get
    End Property

    Friend ReadOnly Property NodeId() As String
        Get
            NodeId = m_NodeId
        End Get
    End Property

    ''' <summary>
    ''' Written by the callback at start and read by its STOPVALID branch.
    ''' </summary>
    Friend Property Active() As Boolean
        Get
            Active = m_Active
        End Get
        Set(ByVal Value As Boolean)
            m_Active = Value
        End Set
    End Property

    ''' <summary>
    ''' Receives the helper as dataobject, which is the instance Disconnect passed to the progress
    ''' action. STOPVALID returns whether stopping is allowed: while active only after a Yes answer,
    ''' otherwise always. The other branch builds the work list, sets Max to count + 2 with position
    ''' 1, and returns the result of the first step. Example: 3 queued nodes give Max 5; the bar
    ''' goes 1, 2, 3, 4 as the nodes start.
    ''' </summary>
    Private Function DisconnectCallback(ByVal state As PWBO.clsProgressAction.CALLBACK_TYPE, ByVal dataobject As Object) As Boolean

        Dim result As Boolean = False
        Dim helper As clsProjectDisconnectHelper
        Dim i As Integer
        Dim node1, node2 As PWID.IPACTwareProjectNode
        Dim rootcount As Long
        Dim rootcol As PWID.IPACTwareProjectNodeCollection

        helper = CType(dataobject, clsProjectDisconnectHelper)

        If state = clsProgressAction.CALLBACK_TYPE.STOPVALID Then
            If helper.Active Then
                If modMessage.ShowMessage(PWID.PACTwareEnumMessageIds.PACTwareMsgDisconnectionStopped _
                                                        , PWID.PACTwareEnumMessageTypes.PACTwareMsgTypeQuestion _
                                                                    , 0, "") = PWID.PACTwareEnumMessageReturn.PACTwareMsgReturnYes Then
                    result = True
                End If
                If result Then
                    If Not m_CurrentNode Is Nothing Then
                        ' Detaching from the pending node stops the chain, since only its
                        ' OnDisConnect would call DisconnectNextNode again.
                        CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)
                    End If
                    m_Cancel = True
                End If
            Else
                result = True
            End If

            Return result
        Else
            helper.Active = True

            rootcol = PWBO.Project().Collection()

            ' Whole project: only parentless nodes start the walk, because AddToDisconnectCol
            ' reaches the rest through Childs and would otherwise queue them twice.
            If helper.NodeId = "" Then
                result = True
                For i = 1 To rootcol.Count
                    node2 = rootcol.Item(i)
                    If node2.Parents.Count = 0 Then
                        ' build col with root first order
                        helper.AddToDisconnectCol(node2)
                    End If
                Next
            Else
                ' The selected node is walked together with its descendants; its parents are not
                ' touched.
                node1 = rootcol.Item(helper.NodeId)
                helper.AddToDisconnectCol(node1)
            End If

            helper.Progress.Max = helper.Col.Count + 2

            With helper.Progress
                .SetState(1, "")
            End With

            ' A False here has already ended the sequence inside DisconnectNextNode.
            result = helper.DisconnectNextNode()

            Return result

        End If

    End Function

    ''' <summary>
    ''' Only traces; connect events play no part in the disconnect sequence.
    ''' </summary>
    Public Sub OnConnect(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnConnect

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Ignores events while idle or for any node other than m_CurrentNode. For the pending node it
    ''' removes the sink, then ends the sequence if the list is empty or the node still reports
    ''' connected or connecting. Otherwise it calls OnDisconnectNode on every project callback
    ''' object and starts the next node.
    ''' </summary>
    Public Sub OnDisConnect(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnDisConnect


        ' When a current node gets diconnected asyncronously, AsyncDisconnectNextNode
        ' is asked to disconnect the next node from col.
        ' However, it also checks whether there are other members in col, which
        ' are already in a disconnected state. This is the case by e.g. disconnection
        ' via OS command, causing the server to disconnect the node automatically.
        Dim [Event] As PWID.IPACTwareProjectEvents
        Dim result As Boolean
        Dim i As Integer
        Dim ChainCol As PWUtil.clsCollection

        Try
            Call modDebug.TraceIn()

            result = True

            If Not m_CurrentNode Is Nothing Then
                ' Compared by id, because the event carries only the node id.
                If nodeid = m_CurrentNode.id Then

                    ' Removed first so further events from this node cannot drive the sequence a
                    ' second time.
                    CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)

                    If result Then
                        If m_Col.Count = 0 Then
                            result = False
                        End If
                    End If

                    If result Then
                        ' The node's own state is read, so a notification that did not leave it
                        ' disconnected stops the whole sequence.
                        If (m_CurrentNode.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) Or _
                            (m_CurrentNode.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection) Then

                            result = False
                        End If
                    End If

                    If result Then

                        ChainCol = CType(PWBO.Project(), clsProject).CallbackCol

                        ' call all callback objects from project collection
                        For i = 1 To ChainCol.Count
                            [Event] = CType(ChainCol.Item(i), PWID.IPACTwareProjectEvents)

                            [Event].OnDisconnectNode(m_CurrentNode.id)
                        Next

                        ' Return value is not needed; DisconnectNextNode performs its own cleanup
                        ' when it fails.
                        Call DisconnectNextNode()

                    Else
                        m_CurrentNode = Nothing
                        m_Active = False
                        m_Progress.PWWindow.Unload()
                    End If

                End If
            End If


            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Only traces, like the other project-node events that the disconnect sequence does not use.
    ''' </summary>
    Public Sub OnDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnDownload


        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnEndProjectDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnEndProjectDownload
        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnStartProjectDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnStartProjectDownload

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnTerminateApplication(ByVal refid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnTerminateApplication

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnUpload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnUpload

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    ' returns false if disconnect not still possible
    Public Function Disconnect() As Boolean

        Dim i As Integer
        Dim disconnpart As PWID.IPACTwareProjectNode
        Dim node As PWID.IPACTwareProjectNode
        Dim rootcol As PWID.IPACTwareProjectNodeCollection
        Dim result As Boolean = False

        ' Result stays True only when nothing needs disconnecting, in which case no progress
        ' action is created and True is returned.
        rootcol = PWBO.Project().Collection

        If m_NodeId = "" Then ' disconnect all nodes
            result = True
            ' Checks every node in the project collection; the first connected or connecting node
            ' with identification support means work is needed.
            For i = 1 To rootcol.Count
                node = rootcol.Item(i)
                ' async disconnect possible for f_port_dtm
                If ((node.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) Or _
                    (node.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) And _
                    node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                    result = False
                    Exit For
                End If
            Next
        Else
            ' node and childs
            disconnpart = rootcol.Item(m_NodeId)
            ' For a single node only the node itself is checked; a disconnected node with
            ' connected children still returns True without work.
            result = True
            If ((disconnpart.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) Or _
            (disconnpart.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) And _
            disconnpart.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                result = False
            End If
        End If

        If Not result Then

            ' The callback and this helper travel together; DisconnectCallback casts the data
            ' object back to clsProjectDisconnectHelper.
            m_Progress = New PWBO.clsProgressAction(AddressOf DisconnectCallback, Me, _
                            MainLanguage.GetString(TypeName(Me), "Disconnect", "Verbindung trennen"))


            If m_Progress.Start Then
                result = True
            End If

        End If

        ' Example: work needed and Start succeeds gives True, but a stop confirmed through
        ' STOPVALID has set m_Cancel and turns it into False.
        Return result And Not m_Cancel

    End Function


    ''' <summary>
    ''' An empty id selects the whole project; m_Col starts empty and is filled only by the
    ''' callback.
    ''' </summary>
    Public Sub New(ByVal id As String)

        m_NodeId = id
        m_Col = New Collection
        m_Cancel = False

    End Sub


End Class

''' <summary>
''' Connect counterpart of the helper above: parents are queued before the selected node, no project
''' callback can veto a step, and the chain is driven by OnOnlineState from
''' IPACTwareProjectNodeEvents.
''' </summary>
Friend Class clsProjectConnectHelper
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareProjectNodeEvents

    ''' <summary>
    ''' Empty string selects every node; otherwise the key of the node to connect together with its
    ''' unconnected ancestors.
    ''' </summary>
    Private m_NodeId As String
    Private m_Progress As PWBO.clsProgressAction
    Private m_Active As Boolean = False
    Private m_Col As Collection
    ''' <summary>
    ''' Set by a confirmed stop; forces Connect to return False.
    ''' </summary>
    Private m_Cancel As Boolean = False
    ''' <summary>
    ''' Node whose Connect is pending; its sink is registered on the node itself rather than through
    ''' the internal proxy.
    ''' </summary>
    Private m_CurrentNode As PWID.IPACTwareProjectNode

    ''' <summary>
    ''' Pops list entries until it finds one still in the disconnected state, then registers the
    ''' sink, advances the bar and returns proxy.Connect. Entries in any other state, such as nodes
    ''' connected meanwhile by other means, are dropped without progress. If the list runs out, or
    ''' Connect returns False, the sequence ends and the progress window is unloaded.
    ''' </summary>
    Friend Function ConnectNextNode() As Boolean

        Dim proxy As PWID.IPACTwareProjectNodeInt
        Dim result As Boolean = False

        Do While m_Col.Count > 0
            m_CurrentNode = m_Col.Item(1)
            m_Col.Remove(1)

            If m_CurrentNode.OnlineState = PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected Then
                proxy = CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt)
                m_CurrentNode.AddEventSink(Me)

                With m_Progress
                    .SetState(.CurrentValue + 1, m_CurrentNode.Caption)
                End With

                ' Only one node is started per call; the next is started from OnOnlineState.
                result = proxy.Connect()
                Exit Do
            End If
        Loop

        If Not result Then
            If Not m_CurrentNode Is Nothing Then
                m_CurrentNode.RemoveEventSink(Me)
                m_CurrentNode = Nothing
            End If
            m_Active = False
            m_Progress.PWWindow.Unload()
        End If

        ConnectNextNode = result

    End Function

    Friend ReadOnly Property Col() As Collection
        Get
            Col = m_Col
        End Get
    End Property

    Friend ReadOnly Property Progress() As PWBO.clsProgressAction
        Get
            Progress = m_Progress
        End Get
    End Property

    Friend ReadOnly Property NodeId() As String
        Get
            NodeId = m_NodeId
        End Get
    End Property

    Friend Property Active() As Boolean
        Get
            Active = m_Active
        End Get
        Set(ByVal Value As Boolean)
            m_Active = Value
        End Set
    End Property

    ''' <summary>
    ''' Same two-state protocol as DisconnectCallback. For the whole project it queues, in
    ''' collection order, every node that supports identification and is neither connected nor
    ''' connecting. For one node it queues the node unconditionally, then climbs through the first
    ''' parent, prepending each unconnected parent with identification support. Example: chain G, P,
    ''' N with G connected gives [N], then [P, N], then stops at G, so P connects before N.
    ''' </summary>
    Private Function ConnectCallback(ByVal state As PWBO.clsProgressAction.CALLBACK_TYPE, ByVal dataobject As Object) As Boolean

        Dim result As Boolean = False
        Dim helper As clsProjectConnectHelper
        Dim i As Integer
        Dim node1, node2 As PWID.IPACTwareProjectNode
        Dim rootcount As Long
        Dim rootcol As PWID.IPACTwareProjectNodeCollection

        helper = CType(dataobject, clsProjectConnectHelper)

        If state = clsProgressAction.CALLBACK_TYPE.STOPVALID Then
            If helper.Active Then
                If modMessage.ShowMessage(PWID.PACTwareEnumMessageIds.PACTwareMsgConnectionStopped _
                                                , PWID.PACTwareEnumMessageTypes.PACTwareMsgTypeQuestion _
                                                , 0, "") = PWID.PACTwareEnumMessageReturn.PACTwareMsgReturnYes Then
                    result = True
                End If
                If result Then
                    If Not m_CurrentNode Is Nothing Then
                        m_CurrentNode.RemoveEventSink(Me)
                    End If
                    m_Cancel = True
                End If
            Else
                result = True
            End If

            ConnectCallback = result
        Else
            helper.Active = True

            rootcol = PWBO.Project().Collection()

            If helper.NodeId = "" Then
                result = True
                For i = 1 To rootcol.Count
                    node2 = rootcol.Item(i)
                    If ((node2.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) And _
                       (node2.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) Or _
                        Not node2.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                        If node2.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                            helper.Col.Add(node2)
                        End If
                    End If
                Next
            Else
                node1 = rootcol.Item(helper.NodeId)
                helper.Col.Add(node1)
                ' Only the first parent is followed when a node has several.
                Do While node1.Parents.Count > 0
                    node1 = node1.Parents.Item(1)
                    If ((node1.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) And _
                        (node1.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) Or _
                        Not node1.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                        If node1.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                            ' Prepending keeps the ancestor-first order, so a parent is connected
                            ' before its children.
                            helper.Col.Add(node1, , 1)
                        End If
                    Else
                        ' A connected or connecting parent with identification support ends the
                        ' climb; parents without that use case are skipped but the climb continues
                        ' above them.
                        Exit Do
                    End If
                Loop
            End If

            ' Two steps beyond the node count, as in the disconnect sequence, with position 1 as
            ' the starting point.
            helper.Progress.Max = helper.Col.Count + 2

            With helper.Progress
                .SetState(1, "")
            End With

            result = helper.ConnectNextNode()

            ConnectCallback = result

        End If

    End Function

    Public Sub OnVisible(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal visible As Boolean) Implements PWID.IPACTwareProjectNodeEvents.OnVisible
        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnCaption(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal caption As String) Implements PWID.IPACTwareProjectNodeEvents.OnCaption

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnChangeState(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal state As PWID.PACTwareEnumNodeChangeState) Implements PWID.IPACTwareProjectNodeEvents.OnChangeState


        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    Public Sub OnIcon(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal icon As System.Drawing.Icon) Implements PWID.IPACTwareProjectNodeEvents.OnIcon

        Try
            Call modDebug.TraceIn()

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only when descriptor is the pending node itself. Ends the sequence if the list is empty
    ''' or the reported state is neither connected nor connecting. Otherwise it calls OnConnectNode
    ''' on every project callback object and starts the next node.
    ''' </summary>
    Public Sub OnOnlineState(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal state As PWID.PACTwareEnumNodeOnlineState) Implements PWID.IPACTwareProjectNodeEvents.OnOnlineState

        ' When a current node gets connected asyncronously, AsyncConnectNextNode
        ' is asked to connect the next node from col.
        ' However, it also checks whether there are other members in col, which
        ' are already in a connected state. This is the case by e.g. connection
        ' via OS command, causing the server tp connect the node automatically.
        Dim [Event] As PWID.IPACTwareProjectEvents
        Dim result As Boolean
        Dim i As Integer
        Dim ChainCol As PWUtil.clsCollection

        Try
            Call modDebug.TraceIn()

            result = True

            ' Reference comparison, so the descriptor must be the same object that ConnectNextNode
            ' stored.
            If descriptor Is m_CurrentNode Then

                m_CurrentNode.RemoveEventSink(Me)

                If result Then
                    If m_Col.Count = 0 Then
                        result = False
                    End If
                End If

                If result Then
                    ' Uses the state passed with the event rather than reading the node again.
                    If (state <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) And _
                        (state <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection) Then

                        result = False
                    End If
                End If

                If result Then

                    ChainCol = CType(PWBO.Project(), clsProject).CallbackCol

                    ' call all callback objects from project collection
                    For i = 1 To ChainCol.Count
                        [Event] = CType(ChainCol.Item(i), PWID.IPACTwareProjectEvents)

                        [Event].OnConnectNode(m_CurrentNode.id)
                    Next

                    ' Failure cleanup happens inside ConnectNextNode.
                    Call ConnectNextNode()

                Else
                    m_CurrentNode = Nothing
                    m_Active = False
                    m_Progress.PWWindow.Unload()
                End If

            End If

            Call modDebug.TraceOut()

        Catch ex As Exception
            Call modDebug.ShowExeption(ex)
        End Try

    End Sub

    ' returns false if project connect not still running
    Public Function Connect(ByVal childflag As Boolean) As Boolean

        Dim i As Integer
        Dim connpart As PWID.IPACTwareProjectNode
        Dim node As PWID.IPACTwareProjectNode
        Dim rootcol As PWID.IPACTwareProjectNodeCollection
        Dim result As Boolean = False

        ' Result stays True only when nothing needs connecting; then no progress action is
        ' created.
        rootcol = PWBO.Project().Collection

        If m_NodeId = "" Then ' connect all nodes
            result = True
            For i = 1 To rootcol.Count
                node = rootcol.Item(i)
                ' Any node that supports identification and is neither connected nor connecting
                ' means work is needed.
                If ((node.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) And _
                    (node.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) And _
                    node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                    result = False
                    Exit For
                End If
            Next
        Else
            connpart = rootcol.Item(m_NodeId)
            result = True
            ' A single node counts as needing work only by its own state; its ancestors are
            ' examined later by ConnectCallback.
            If ((connpart.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected) And _
                (connpart.OnlineState <> PWID.PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnection)) And _
                 connpart.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareUseCaseIdentification) Then
                result = False
            End If
        End If

        If Not result Then

            m_Progress = New PWBO.clsProgressAction(AddressOf ConnectCallback, Me, _
                            MainLanguage.GetString(TypeName(Me), "Connect", "Verbindung aufbauen"))

            If m_Progress.Start Then
                result = True
            End If

        End If

        ' A stop confirmed through the callback's STOPVALID branch forces False even after a
        ' successful Start.
        Return result And Not m_Cancel

    End Function


    ''' <summary>
    ''' As for the disconnect helper, an empty id selects the whole project and the list is filled
    ''' only by the callback.
    ''' </summary>
    Public Sub New(ByVal id As String)

        m_NodeId = id
        m_Col = New Collection
        m_Cancel = False

    End Sub


End Class
