' Holds two helpers for project nodes: a detached copy of a project node used to build clipboard
' trees, and a driver that downloads project nodes one at a time behind a progress window. The
' copy takes its caption, tag name, type, icon, comment, catalogue object, visibility and
' persistent data from a live node when built. It gets its own GUID id and links itself under an
' optional clipboard parent by calling that parent's OnAddChild. The download helper builds a
' queue of nodes when its progress action calls back, starts the head, and waits for that node's
' OnDownload event before taking the next one. When the queue drains, or a node is refused or
' fails, the project downloads already started are ended in reverse order and the progress window
' is unloaded.
Option Strict Off
Option Explicit On 
Imports PWUtil
Imports PWID

''' <summary>
''' A copy of a project node whose queries answer from values captured in the constructor or from
''' fixed values: it reports itself loaded, unchanged and in an undefined online state, and
''' ObjectPointer gives Nothing.
''' </summary>
Public Class clsProjectNodeClipboard
    Inherits clsPWBase
    Implements PWID.IPACTwareProjectNode, PWID.IPACTwarePersistentData, PWID.IPACTwareProjectNodeTopology
    Implements PWID.IPACTwareObjectEvents
    Private m_Caption As String
    ''' <summary>
    ''' Clipboard children, filled through OnAddChild, which the constructor of a child copy calls
    ''' on its clip parent.
    ''' </summary>
    Private m_ChildsCol As clsProjectNodeCollection
    ''' <summary>
    ''' Holds at most the one clip parent given to the constructor, since only the constructor adds
    ''' to it; ParentNode reads its first item.
    ''' </summary>
    Private m_ParentsCol As PWID.IPACTwareProjectNodeCollection
    Private m_Icon As System.Drawing.Icon
    Private m_CatalogueNode As PWID.IPACTwareCatalogueNode
    ''' <summary>
    ''' Event sinks keyed by each sink's descriptor id, as added in AddEventSink.
    ''' </summary>
    Private m_CallbackCol As clsCollection
    Private m_CallbackIntCol As clsCollection
    Private m_Tagname As String
    Private m_Typ As PWID.PACTwareEnumProjectNodeTyp
    ''' <summary>
    ''' The source node's persistent data string, read once at construction and returned unchanged
    ''' by GetData.
    ''' </summary>
    Private m_Persdata As String
    ''' <summary>
    ''' Set to a fresh GUID by the constructor.
    ''' </summary>
    Private m_Id As String
    Private m_CreationDate As Date
    Private m_ChangeDate As Date
    Private m_Comment As String
    Private m_VisibleFlag As Boolean
    ''' <summary>
    ''' Drops the links to both collections, so call it only once the copy is no longer queried:
    ''' Parents and Childs then return Nothing and ParentNode reads Count from the parents
    ''' collection.
    ''' </summary>
    Friend Sub Terminate()
        m_ParentsCol = Nothing
        m_ChildsCol = Nothing
    End Sub
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            ' The constructor already sets a GUID, so the base id is used only if m_Id is still
            ' empty on first read; the value is then cached in m_Id.
            If m_Id = "" Then
                m_Id = MyBase.IPACTwareDescriptor_id
            End If
            Return m_Id
        End Get
    End Property
    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            Return PWID.PACTwareEnumObjectTyp.PROJECLIPNODE
        End Get
    End Property

    Public Function AddEventSink(ByVal sink As PWID.IPACTwareProjectNodeEvents) As Boolean Implements PWID.IPACTwareProjectNode.AddEventSink
        Dim sink_key As PWID.IPACTwareDescriptor
        Try
            TraceIn()
            ' Option Strict Off lets the sink be assigned to IPACTwareDescriptor, and its id
            ' becomes the collection key; a failure of this cast or of the Add is caught just
            ' below and returned as False rather than shown.
            sink_key = sink
            Try
                AddEventSink = m_CallbackCol.Add(sink, sink_key.id, Nothing, Nothing)
            Catch ex As Exception
                AddEventSink = False
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareProjectNodeEvents) As Boolean Implements PWID.IPACTwareProjectNode.RemoveEventSink
        Dim sink_key As PWID.IPACTwareDescriptor
        Try
            TraceIn()
            sink_key = sink
            Try
                ' Removal uses the same descriptor id that AddEventSink used as the key, so the
                ' sink must present the id it had when it was added.
                RemoveEventSink = m_CallbackCol.Remove(sink_key.id)
            Catch ex As Exception
                RemoveEventSink = False
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function AddObjectCallbackObserver(ByVal sink As Object) As Boolean Implements PWID.IPACTwareObjectEvents.AddObjectCallbackObserver
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function RemoveObjectCallbackObserver(ByVal sink As Object) As Boolean Implements PWID.IPACTwareObjectEvents.RemoveObjectCallbackObserver
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    ReadOnly Property CatalogueObject() As PWID.IPACTwareCatalogueNode Implements PWID.IPACTwareProjectNode.CatalogueObject
        Get
            Return m_CatalogueNode
        End Get
    End Property
    Public Function GetPersistentData(ByVal Descriptor As PWID.IPACTwareDescriptor) As String Implements PWID.IPACTwarePersistentData.GetPersistentData
        GetPersistentData = ""
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function SetPersistentData(ByVal Descriptor As PWID.IPACTwareDescriptor, ByVal data As String) As Boolean Implements PWID.IPACTwarePersistentData.SetPersistentData
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    ReadOnly Property Caption() As String Implements PWID.IPACTwareProjectNode.Caption
        Get
            Return m_Caption
        End Get
    End Property
    ReadOnly Property ChangeState() As PWID.PACTwareEnumNodeChangeState Implements PWID.IPACTwareProjectNode.ChangeState
        Get
            Return PWID.PACTwareEnumNodeChangeState.LOADED
        End Get
    End Property
    ReadOnly Property Childs() As PWID.IPACTwareProjectNodeCollection Implements PWID.IPACTwareProjectNode.Childs
        Get
            Return m_ChildsCol
        End Get
    End Property
    Public Function GetPrintStream(ByVal type As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareProjectNode.GetPrintStream
        GetPrintStream = ""
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    ReadOnly Property Icon() As System.Drawing.Icon Implements PWID.IPACTwareProjectNode.Icon
        Get
            If m_Icon Is Nothing Then
                ' With no icon of its own, the copy falls back to the icon of the catalogue object
                ' taken from the source node.
                Return m_CatalogueNode.Icon
            Else
                Return m_Icon
            End If
        End Get
    End Property
    ReadOnly Property ObjectPointer() As Object Implements PWID.IPACTwareProjectNode.ObjectPointer
        Get
            Return Nothing
        End Get
    End Property
    ReadOnly Property OnlineState() As PWID.PACTwareEnumNodeOnlineState Implements PWID.IPACTwareProjectNode.OnlineState
        Get
            Return PWID.PACTwareEnumNodeOnlineState.UNDEFINED
        End Get
    End Property
    ReadOnly Property Parents() As PWID.IPACTwareProjectNodeCollection Implements PWID.IPACTwareProjectNode.Parents
        Get
            Return m_ParentsCol
        End Get
    End Property
    ReadOnly Property Tagname() As String Implements PWID.IPACTwareProjectNode.Tagname
        Get
            Return m_Tagname
        End Get
    End Property
    ReadOnly Property Comment() As String Implements PWID.IPACTwareProjectNode.Comment
        Get
            Return m_Comment
        End Get
    End Property
    ReadOnly Property ChangeDate() As Date Implements PWID.IPACTwareProjectNode.ChangeDate
        Get
            Return m_ChangeDate
        End Get
    End Property
    ReadOnly Property CreationDate() As Date Implements PWID.IPACTwareProjectNode.CreationDate
        Get
            Return m_CreationDate
        End Get
    End Property
    Public Function ForceLoad() As Boolean Implements PWID.IPACTwareProjectNode.ForceLoad
        ForceLoad = False
    End Function
    ReadOnly Property Loaded() As Boolean Implements PWID.IPACTwareProjectNode.Loaded
        Get
            Return True
        End Get
    End Property
    ReadOnly Property Typ() As PWID.PACTwareEnumProjectNodeTyp Implements PWID.IPACTwareProjectNode.Typ
        Get
            Return m_Typ
        End Get
    End Property
    Public Property Visible() As Boolean Implements PWID.IPACTwareProjectNode.Visible
        Get
            Return m_VisibleFlag
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ReadOnly Property Changed() As Boolean Implements PWID.IPACTwareProjectNode.Changed
        Get
            Return False
        End Get
    End Property
    Public Function GetData() As String Implements PWID.IPACTwarePersistentData.GetData
        GetData = ""
        Try
            TraceIn()
            ' Returns the string captured from the source node's GetData, so later changes to the
            ' source are not reflected.
            GetData = m_Persdata
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function LockData() As Boolean Implements PWID.IPACTwareProjectNode.LockData
        Try
            TraceIn()
            LockData = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    ReadOnly Property ParentNode() As PWID.IPACTwareDescriptor Implements PWID.IPACTwareProjectNodeTopology.ParentNode
        Get
            ' Gives the clip parent passed to the constructor, or Nothing when the copy was made
            ' without one; the collection is 1-based.
            If m_ParentsCol.Count = 0 Then
                Return Nothing
            Else
                Return m_ParentsCol.Item(1)
            End If
        End Get
    End Property
    Public Sub SetData(ByVal data As String) Implements PWID.IPACTwarePersistentData.SetData
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Function UnlockData() As Boolean Implements PWID.IPACTwareProjectNode.UnlockData
        Try
            TraceIn()
            UnlockData = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Function AddChildValid(ByVal node As PWID.IPACTwareCatalogueNode) As Boolean Implements PWID.IPACTwareProjectNodeTopology.AddChildValid
        Try
            TraceIn()
            AddChildValid = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Sub OnAddChild(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareProjectNodeTopology.OnAddChild
        Try
            TraceIn()
            ' Called by a child copy's constructor, so the child list grows in the order the child
            ' copies are built.
            m_ChildsCol.Add(node)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnRemoveChild(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareProjectNodeTopology.OnRemoveChild
        Try
            TraceIn()
            m_ChildsCol.Remove(node)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub
    Public Function RemoveChildValid(ByVal node As PWID.IPACTwareProjectNode) As Boolean Implements PWID.IPACTwareProjectNodeTopology.RemoveChildValid
        Try
            TraceIn()
            RemoveChildValid = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function
    Sub New(ByVal projnode As PWID.IPACTwareProjectNode, ByVal clipparentnode As PWID.IPACTwareProjectNode)
        ' The parent collection is assigned first so that a given clip parent is recorded before
        ' this copy announces itself to it.
        Dim col As New clsProjectNodeCollection
        m_CallbackCol = New clsCollection
        m_CallbackIntCol = New clsCollection
        m_ParentsCol = col
        If Not clipparentnode Is Nothing Then
            col.Add(clipparentnode)
        End If
        m_ChildsCol = New clsProjectNodeCollection
        m_Caption = projnode.Caption
        m_Tagname = projnode.Tagname
        m_Typ = projnode.Typ
        m_Icon = projnode.Icon
        ' The source node must also implement IPACTwarePersistentData; its data is copied once
        ' here.
        m_Persdata = CType(projnode, PWID.IPACTwarePersistentData).GetData
        ' The copy gets its own id from clsGuid rather than the source node's id.
        m_Id = clsGuid.GetGuid
        ' Creation and change dates are both the construction time, and nothing in the class
        ' changes them afterwards.
        m_CreationDate = Now
        m_ChangeDate = Now
        m_Comment = projnode.Comment
        m_CatalogueNode = projnode.CatalogueObject
        m_VisibleFlag = projnode.Visible
        ' Linking comes last, after every field is set, so the parent's OnAddChild receives a
        ' fully initialised copy; the parent must implement IPACTwareProjectNodeTopology.
        If Not clipparentnode Is Nothing Then
            CType(clipparentnode, PWID.IPACTwareProjectNodeTopology).OnAddChild(Me)
        End If
    End Sub
End Class

''' <summary>
''' One instance serves one run: the constructor fixes the target id, Download starts the progress
''' action, and the callback and this object's OnDownload sink move the run forward node by node.
''' </summary>
Friend Class clsProjectDownloadHelper
    Inherits clsPWBase
    Implements PWID.IPACTwareProjectNodeIntEvents
    ''' <summary>
    ''' An empty id means the whole project; otherwise it is the id of the branch root or the single
    ''' node.
    ''' </summary>
    Private m_NodeId As String
    Private m_Progress As clsProgressAction
    ''' <summary>
    ''' True from the start callback until the run ends; DownloadCallback asks before stopping only
    ''' while it is set.
    ''' </summary>
    Private m_Active As Boolean = False
    ''' <summary>
    ''' Queue of nodes still to download, consumed from the front by DownloadNextNode.
    ''' </summary>
    Private m_Col As Collection
    ''' <summary>
    ''' Nodes whose StartProjectDownload succeeded, in download order; only these get
    ''' EndProjectDownload.
    ''' </summary>
    Private m_ColEndDownload As Collection
    ''' <summary>
    ''' Set on a confirmed stop or a refused or failed node, which makes Download return False.
    ''' </summary>
    Private m_Cancel As Boolean
    Private m_ChildsFlag As Boolean
    ''' <summary>
    ''' The node whose OnDownload event is awaited; OnDownload ignores events from any other node.
    ''' </summary>
    Private m_CurrentNode As PWID.IPACTwareProjectNode
    ''' <summary>
    ''' Walks the subtree depth first, parents before children, and queues only nodes whose
    ''' catalogue object supports PERMITSTART; children of a skipped node are still visited.
    ''' Example: root A without PERMITSTART whose children B and C have it queues B then C.
    ''' </summary>
    Private Sub AddToDownloadCol(ByVal node As PWID.IPACTwareProjectNode)
        Dim i, imax As Long
        If node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PERMITSTART) Then
            Col.Add(node)
        End If
        imax = node.Childs.Count()
        For i = 1 To imax
            AddToDownloadCol(node.Childs.Item(i))
        Next
    End Sub
    Friend ReadOnly Property ChildsFlag() As Boolean
        Get
            Return m_ChildsFlag
        End Get
    End Property
    ''' <summary>
    ''' Takes the head of the queue and starts its download. Any refusal or failure ends the whole
    ''' run: the sink is removed, the project downloads started are ended, Active is cleared and the
    ''' progress window is unloaded.
    ''' </summary>
    Friend Function DownloadNextNode() As Boolean
        Dim childnode As PWID.IPACTwareProjectNodeInt
        Dim accepted As Boolean = False
        Dim i As Integer
        If m_Col.Count > 0 Then
            ' Takes the head of the 1-based queue, so nodes are downloaded in the order
            ' AddToDownloadCol queued them.
            m_CurrentNode = m_Col.Item(1)
            m_Col.Remove(1)
            childnode = m_CurrentNode
            ' First of two progress steps per node; the second follows once the node is accepted,
            ' which matches the Max set in DownloadCallback.
            m_Progress.SetState(m_Progress.CurrentValue + 1, m_CurrentNode.Caption)
            ' A node that is neither open nor closed online has to be connected first; the user is
            ' asked with message 205, and a No leaves accepted False, which ends the run below.
            If (m_CurrentNode.OnlineState <> PWID.PACTwareEnumNodeOnlineState.ONLINE_OPEN) And _
              (m_CurrentNode.OnlineState <> PWID.PACTwareEnumNodeOnlineState.ONLINE_CLOSED) Then
                If modMessage.ShowMessage(205, PWID.PACTwareEnumMessageTypes.YESNO, 0&, m_CurrentNode.Caption) = _
                        PWID.PACTwareEnumMessageReturn.YES Then
                    accepted = PWBO.Project.ConnectNode(CType(m_CurrentNode, PWID.IPACTwareDescriptor).id, m_ChildsFlag)
                End If
            Else
                accepted = True
            End If
            If accepted Then
                ' The sink is added before Download so that the node's OnDownload event reaches
                ' this helper, which then takes the next node.
                childnode.AddEventSink(Me)
                m_Progress.SetState(m_Progress.CurrentValue + 1, m_CurrentNode.Caption)
                If m_ChildsFlag Then
                    ' With ChildsFlag set, each node opens a project download first, and only
                    ' nodes whose StartProjectDownload succeeded are recorded for ending later.
                    accepted = childnode.StartProjectDownload
                    If accepted Then
                        m_ColEndDownload.Add(m_CurrentNode)
                    End If
                Else
                    accepted = True
                End If
                If accepted Then
                    ' The next node is taken in OnDownload once this node reports its download,
                    ' not here.
                    accepted = childnode.Download()
                End If
            Else
                m_CurrentNode = Nothing
            End If
            If Not accepted Then
                If Not childnode Is Nothing Then
                    childnode.RemoveEventSink(Me)
                    m_CurrentNode = Nothing
                End If
                ' The project downloads already started end here as well, children before their
                ' parents.
                For i = m_ColEndDownload.Count To 1 Step -1
                    CType(m_ColEndDownload.Item(i), PWID.IPACTwareProjectNodeInt).EndProjectDownload()
                Next
                ' Not everything was downloaded, so Download reports False as after a cancel.
                m_Cancel = True
                m_Active = False
                m_Progress.PWWindow.Unload()
            End If
        Else
            ' Nothing queued at the start (an empty project): the run ends at once.
            m_Active = False
            m_Progress.PWWindow.Unload()
        End If
        Return accepted
    End Function
    Friend ReadOnly Property Col() As Collection
        Get
            Return m_Col
        End Get
    End Property
    Friend ReadOnly Property Progress() As clsProgressAction
        Get
            Return m_Progress
        End Get
    End Property
    Friend ReadOnly Property NodeId() As String
        Get
            Return m_NodeId
        End Get
    End Property
    Friend Property Active() As Boolean
        Get
            Return m_Active
        End Get
        Set(ByVal Value As Boolean)
            m_Active = Value
        End Set
    End Property
    ''' <summary>
    ''' Called by the progress action with the dataobject passed in Download, which is this same
    ''' instance. For STOPVALID it returns whether stopping is allowed; for any other state it
    ''' builds the queue, starts the first node and returns the result of DownloadNextNode.
    ''' </summary>
    Private Function DownloadCallback(ByVal state As clsProgressAction.CALLBACK_TYPE, ByVal dataobject As Object) As Boolean
        Dim cancel As Boolean = False
        Dim helper As clsProjectDownloadHelper
        Dim i As Integer
        Dim node As PWID.IPACTwareProjectNode
        Dim col As PWID.IPACTwareProjectNodeCollection

        helper = dataobject
        ' While a run is active, stopping needs a Yes to message 206, where No is the default
        ' button; once the run is inactive, stopping is allowed at once.
        If state = clsProgressAction.CALLBACK_TYPE.STOPVALID Then
            If helper.Active Then
                If modMessage.ShowMessage(206, PWID.PACTwareEnumMessageTypes.YESNO Or PWID.PACTwareEnumMessageTypes.DEFBUTTON2, 0&, "") = PWID.PACTwareEnumMessageReturn.YES Then
                    cancel = True
                End If
                If cancel Then
                    ' The node in progress is cancelled and its sink removed, so a later
                    ' OnDownload from it no longer advances the queue.
                    If Not m_CurrentNode Is Nothing Then
                        CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).Cancel()
                        CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)
                    End If
                    m_Cancel = True
                End If
            Else
                cancel = True
            End If
            DownloadCallback = cancel
        Else
            ' Set before the queue is built, so a stop request during the first node already asks
            ' for confirmation.
            helper.Active = True
            col = PWBO.Project.Collection
            If helper.NodeId = "" Then
                ' Download complete Project:
                cancel = True
                For i = 1 To col.Count()
                    node = col.Item(i)
                    ' Only nodes without parents start a walk, because AddToDownloadCol reaches
                    ' their children itself.
                    If node.Parents.Count = 0 Then
                        helper.AddToDownloadCol(node)
                    End If
                Next
            Else
                ' only one branch
                node = col.Item(helper.NodeId)
                ' With ChildsFlag the whole branch under the node is queued, filtered by
                ' PERMITSTART; without it only this node is queued, with no PERMITSTART check.
                If helper.ChildsFlag Then
                    helper.AddToDownloadCol(node)
                Else
                    ' Download one single node
                    helper.Col.Add(node)
                End If
            End If
            ' Two steps per node, plus one for the start and one for the end. Example: three
            ' queued nodes give Max 8; SetState(1) is the first step and each accepted node adds
            ' two more, reaching 7.
            helper.Progress.Max = 2 * helper.Col.Count + 2
            helper.Progress.SetState(1&, "")
            ' The value returned here reports only whether the first node was accepted; the rest
            ' of the run continues from OnDownload.
            cancel = helper.DownloadNextNode
            DownloadCallback = cancel
        End If

    End Function
    Public Sub OnConnect(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnConnect
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnDisConnect(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnDisConnect
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnDownload
        Dim cb As PWID.IPACTwareProjectEvents
        Dim c As clsCollection
        Dim i As Integer
        Dim accept As Boolean
        Dim node As PWID.IPACTwareProjectNodeInt

        Try
            TraceIn()
            accept = True
            If Not m_CurrentNode Is Nothing Then
                ' Events for other nodes, or events arriving when no node is in progress, are
                ' ignored.
                If nodeid = CType(m_CurrentNode, PWID.IPACTwareDescriptor).id Then
                    ' The sink is removed first, so further events from this node do not reach the
                    ' helper while the next node is being started.
                    CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)
                    ' Observers get OnDownloadNode for every node, the last one too.
                    c = (CType(PWBO.Project, clsProject)).CallbackCol
                    For i = 1 To c.Count
                        cb = c.Item(i, Nothing)
                        cb.OnDownloadNode(CType(m_CurrentNode, PWID.IPACTwareDescriptor).id, True)
                    Next
                    ' An empty queue ends the run; otherwise the next node is started from within
                    ' this event handler.
                    If accept AndAlso m_Col.Count = 0 Then
                        accept = False
                    End If
                    If accept Then
                        DownloadNextNode()
                    Else
                        ' Reverse order ends children before their parents, because
                        ' AddToDownloadCol queues parents first and m_ColEndDownload keeps
                        ' download order. Example: with A downloaded before its child B, B is
                        ' ended first, then A.
                        For i = m_ColEndDownload.Count To 1 Step -1
                            node = m_ColEndDownload.Item(i)
                            node.EndProjectDownload()
                        Next
                        ' Clearing the current node makes any late OnDownload event a no-op.
                        m_CurrentNode = Nothing
                        m_Active = False
                        m_Progress.PWWindow.Unload()
                    End If
                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnEndProjectDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnEndProjectDownload
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnStartProjectDownload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnStartProjectDownload
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnTerminateApplication(ByVal refid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnTerminateApplication
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnUpload(ByVal nodeid As String) Implements PWID.IPACTwareProjectNodeIntEvents.OnUpload
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Downloading the whole project (empty id) requires childflag. Without it nothing starts and
    ''' the result is False. A user cancel, or a node that refuses or fails, also makes the result
    ''' False.
    ''' </summary>
    Friend Function Download(ByVal childflag As Boolean) As Boolean
        Dim col As PWID.IPACTwareProjectNodeCollection
        Dim accept As Boolean = False
        ' Stored before the progress action starts, because DownloadCallback and DownloadNextNode
        ' read it through ChildsFlag and m_ChildsFlag.
        m_ChildsFlag = childflag
        col = PWBO.Project.Collection
        If m_NodeId = "" Then
            If childflag Then
                accept = True
            End If
        Else
            accept = True
        End If
        If accept Then
            ' The progress action receives DownloadCallback together with this instance as its
            ' data object, and the window caption comes from MainLanguage under this type's name.
            m_Progress = New clsProgressAction(AddressOf DownloadCallback, Me, MainLanguage.GetString(TypeName(Me), "Download", "Download"))
            ' Without a progress window nothing was downloaded.
            accept = False
            If m_Progress.Start() Then
                accept = True
            End If
        End If
        ' m_Cancel, set on a confirmed stop or on a refused or failed node, turns an otherwise
        ' True result into False.
        Return (accept And (Not m_Cancel))
    End Function
    ''' <summary>
    ''' Download resets neither m_Cancel nor the two collections, so each instance serves a single
    ''' run; m_Active starts False from its initializer.
    ''' </summary>
    Public Sub New(ByVal id As String)
        m_NodeId = id
        m_Col = New Collection
        m_ColEndDownload = New Collection
        m_Cancel = False
    End Sub
End Class
