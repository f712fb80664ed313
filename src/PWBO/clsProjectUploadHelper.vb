' Uploads one node, one node with its DTM-capable descendants, or every DTM-capable node of the
' project, one node at a time under a progress dialog. Upload starts a progress action whose start
' callback fills the queue and begins the first node through uploadNextNode. Every later node
' starts only from OnUpload, when the current node reports its upload. A node whose online state
' requires it is connected first, after asking the user. A confirmed stop cancels the current
' node, and any cancel or failure sets m_Cancel so that Upload returns False; the queue, current
' node and the Active and cancel flags are shared by the callback, uploadNextNode, OnUpload and
' Upload.
Option Explicit On
Option Strict On

Friend Class clsProjectUploadHelper
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareProjectNodeIntEvents

    ''' <summary>
    ''' This flag is also passed to ConnectNode when a node has to be connected first.
    ''' </summary>
    Friend ReadOnly Property ChildsFlag() As Boolean
        Get
            Return m_ChildsFlag
        End Get
    End Property

    ''' <summary>
    ''' Takes the first queued node, so nodes run in queue order. Each node advances progress twice:
    ''' once before connecting and once before uploading. With an empty queue it returns False and
    ''' closes the dialog.
    ''' </summary>
    Friend Function uploadNextNode() As Boolean
        Dim retval As Boolean = False

        '--- Gibts den Node in der Collection noch
        If (m_Col.Count > 0) Then

            m_CurrentNode = CType(m_Col.Item(1), PWID.IPACTwareProjectNode)
            m_Col.Remove(1)

            Dim nodeobj As PWID.IPACTwareProjectNodeInt
            nodeobj = CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt)

            m_Progress.SetState(m_Progress.CurrentValue + 1, _
                                m_CurrentNode.Caption)

            ' Nodes neither ONLINE_OPEN nor ONLINE_CLOSED must be connected first. The user is
            ' asked, and a No ends the whole batch.
            If ((m_CurrentNode.OnlineState <> PWID.PACTwareEnumNodeOnlineState.ONLINE_OPEN) And
                (m_CurrentNode.OnlineState <> PWID.PACTwareEnumNodeOnlineState.ONLINE_CLOSED)) Then
                If ShowMessage(205, _
                               PWID.PACTwareEnumMessageTypes.PACTwareMsgTypeQuestion, 0, m_CurrentNode.Caption) _
                = PWID.PACTwareEnumMessageReturn.MSGRET_YES Then
                    ' ConnectNode's result decides whether this node is uploaded at all; a No
                    ' answer leaves retval False.
                    retval = PWBO.Project.ConnectNode(CType(m_CurrentNode, PWID.IPACTwareDescriptor).id, m_ChildsFlag)
                End If
            Else
                retval = True
            End If

            If retval Then

                '--- Eigenes Ereignis registrieren
                nodeobj.AddEventSink(Me)

                m_Progress.SetState(m_Progress.CurrentValue + 1, _
                    m_CurrentNode.Caption)
                ' A True result means the batch waits for OnUpload to chain the next node; False
                ' ends the batch below.
                retval = nodeobj.Upload

            Else

                m_CurrentNode = Nothing

            End If

            ' Active is cleared before unloading, so any later stop check returns True without
            ' asking.
            If (Not retval) Then
                If (Not (nodeobj Is Nothing)) Then
                    nodeobj.RemoveEventSink(Me)
                    m_CurrentNode = Nothing
                End If
                ' Not everything was uploaded, so Upload reports False as after a cancel.
                m_Cancel = True

                m_Active = False
                m_Progress.PWWindow.Unload()

            End If

        Else
            ' Nothing queued at the start (an empty project): the batch ends at once.
            m_Active = False
            m_Progress.PWWindow.Unload()
        End If

        uploadNextNode = retval

    End Function

    Friend ReadOnly Property Col() As Microsoft.VisualBasic.Collection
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
    ''' Progress-action callback: on STOPVALID it decides whether to stop; otherwise it runs once at
    ''' start, fills the queue and begins the first node.
    ''' </summary>
    Private Function UploadCallback( _
        ByVal state As clsProgressAction.CALLBACK_TYPE, _
        ByVal dataobject As Object) _
        As Boolean

        Dim retval As Boolean = False
        Dim obj As clsProjectUploadHelper = CType(dataobject, clsProjectUploadHelper)

        If (state = clsProgressAction.CALLBACK_TYPE.STOPVALID) Then
            ' A running batch asks the user first; an inactive one returns True at once.
            If (obj.Active) Then
                If ShowMessage(214, _
                                CType(292, PWID.PACTwareEnumMessageTypes), 0, "") _
                = PWID.PACTwareEnumMessageReturn.MSGRET_YES Then
                    retval = True
                End If
            Else
                retval = True
            End If
            If retval And obj.Active Then
                ' The sink is removed after cancelling so a late OnUpload cannot chain further
                ' nodes. m_Cancel makes Upload return False.
                ' The job's own end unloads the window inactive, which is no cancel.
                If Not (m_CurrentNode Is Nothing) Then
                    CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).Cancel()
                    CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)
                End If
                m_Cancel = True
            End If
        Else

            obj.Active = True

            Dim col As PWID.IPACTwareProjectNodeCollection = _
                PWBO.Project.Collection
            Dim node As PWID.IPACTwareProjectNode
            ' An empty NodeId means the whole project: each node without parents starts a walk,
            ' and only DTM-capable nodes are queued.
            If (obj.NodeId = "") Then
                retval = True
                Dim index As Integer
                For index = 1 To col.Count
                    node = col.Item(index)
                    If (node.Parents.Count = 0) Then
                        obj.AddToUploadCol(node)
                    End If
                Next
            Else
                node = col.Item(obj.NodeId)
                ' A single node is queued alone, without the use-case check, unless childs were
                ' requested; in that case it and its descendants are filtered through
                ' AddToUploadCol.
                If (obj.ChildsFlag) Then
                    obj.AddToUploadCol(node)
                Else
                    obj.Col.Add(node)
                End If
            End If
            ' Each node takes two progress steps, plus two extra steps overall: 3 queued nodes
            ' give Max 8, starting at 1 and reaching 7 after the last node's second step.
            obj.Progress.Max = 2 * obj.Col.Count + 2

            obj.Progress.SetState(1, "")
            retval = obj.uploadNextNode

        End If

        UploadCallback = retval

    End Function

    ''' <summary>
    ''' Pre-order walk: a DTM-capable node is queued before its children, and a node without that
    ''' use case is skipped while its children are still visited.
    ''' </summary>
    Private Sub AddToUploadCol(ByVal node As PWID.IPACTwareProjectNode)
        If (node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.NODEUSECASE_DTM)) Then
            m_Col.Add(node)
        End If
        Dim index As Long
        For index = 1 To node.Childs.Count
            AddToUploadCol(node.Childs.Item(index))
        Next
    End Sub


    ''' <summary>
    ''' Empty for a whole-project upload.
    ''' </summary>
    Private m_NodeId As String
    Private m_Progress As clsProgressAction
    Private m_Active As Boolean = False
    Private m_Col As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Set by a confirmed stop or by a node that could not be connected or uploaded; it is cleared
    ''' only in the constructor.
    ''' </summary>
    Private m_Cancel As Boolean
    Private m_ChildsFlag As Boolean
    Private m_CurrentNode As PWID.IPACTwareProjectNode

    ''' <summary>
    ''' Only traced; the batch advances on OnUpload alone.
    ''' </summary>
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
        Try
            TraceIn()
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
            '--- Gibts den Node in der Collection noch
            Dim childok As Boolean = True

            ' Events for other nodes, or events arriving after a failure cleared the current node,
            ' are ignored.
            If Not m_CurrentNode Is Nothing AndAlso _
                nodeid = CType(m_CurrentNode, PWID.IPACTwareDescriptor).id Then
                ' The sink is dropped before the next node registers its own.
                CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).RemoveEventSink(Me)

                ' Every uploaded node is announced, the last one too.
                Dim col As PWUtil.clsCollection = CType(PWBO.Project, clsProject).CallbackCol
                Dim index As Integer
                Dim callback As PWID.IPACTwareProjectEvents
                For index = 1 To CInt(col.Count)
                    callback = CType(col.Item(index, Nothing), PWID.IPACTwareProjectEvents)
                    callback.OnUploadNode(CType(m_CurrentNode, PWID.IPACTwareDescriptor).id, True)
                Next

                ' childok starts True, so only an empty queue ends the batch here.
                If (childok) AndAlso (m_Col.Count = 0) Then
                    childok = False
                End If

                If (childok) Then
                    '--- Prozessabbild vom Gerät laden

                    uploadNextNode()

                Else

                    '--- Alles Hochgeladen
                    m_CurrentNode = Nothing

                    ' Ending here leaves m_Cancel untouched, so a batch that was not stopped makes
                    ' Upload return True.
                    m_Active = False
                    m_Progress.PWWindow.Unload()

                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' childflag is stored before the progress action starts, because the start callback and
    ''' ConnectNode read it.
    ''' </summary>
    Public Function Upload(ByVal childflag As Boolean) As Boolean
        Dim retval As Boolean = False
        m_ChildsFlag = childflag
        Dim col As PWID.IPACTwareProjectNodeCollection = PWBO.Project.Collection
        ' With an empty id and childflag False, nothing runs and False is returned.
        If (m_NodeId = "") Then
            If (childflag) Then
                retval = True
            End If
        Else
            retval = True
        End If

        If (retval) Then
            m_Progress = New clsProgressAction( _
                           AddressOf UploadCallback, _
                           Me, _
                           MainLanguage.GetString(TypeName(Me), "Upload", "Upload"))
            ' Without a progress window nothing was uploaded.
            retval = False
            If (m_Progress.Start) Then
                retval = True
            End If
        End If
        ' The result is False whenever the user cancelled or a node stopped the batch, even if the
        ' progress action started.
        Upload = retval And Not m_Cancel
    End Function

    ''' <summary>
    ''' An empty id selects every node of the project.
    ''' </summary>
    Public Sub New(ByVal id As String)
        MyBase.New()
        m_NodeId = id
        m_Col = New Microsoft.VisualBasic.Collection
        m_Cancel = False
    End Sub

End Class
