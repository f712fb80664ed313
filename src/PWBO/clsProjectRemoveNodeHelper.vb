' Deletes a project node together with its registered descendants, one at a time under a progress
' dialog, children before their parents. RemoveNode starts a progress action whose start callback
' fills the queue and deletes the first node. Each further node is deleted only after the device
' object reports the previous deletion through OnDeleteNode, which leads into NodeDestroyed and
' then RemoveNextNode. Before each deletion every project callback may veto it, and a veto or a
' failed DeleteNode ends the batch and clears the success flag. The queue, current node, Active
' flag and success flag are shared between the callback, the event handler and RemoveNode.
Option Explicit On
Option Strict On

Friend Class clsProjectRemoveNodeHelper
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareDeviceEvents

    ''' <summary>
    ''' Progress-action callback with two roles: on STOPVALID it decides whether the dialog may
    ''' stop; otherwise it runs once at start to build the queue and delete the first node.
    ''' </summary>
    Private Shared Function RemoveNodeCallback( _
    ByVal state As clsProgressAction.CALLBACK_TYPE, _
    ByVal dataobject As Object) _
    As Boolean

        Dim retval As Boolean = False
        Dim obj As clsProjectRemoveNodeHelper = CType(dataobject, clsProjectRemoveNodeHelper)

        ' While a deletion is running the user is asked first, and True is returned only on a Yes
        ' answer; when the batch is inactive, True is returned at once.
        If (state = clsProgressAction.CALLBACK_TYPE.STOPVALID) Then
            If (obj.Active) Then
                If ShowMessage(207, _
                    CType(292, PWID.PACTwareEnumMessageTypes), 0, "") _
                = PWID.PACTwareEnumMessageReturn.MSGRET_YES Then

                    If Not (obj.CurrentNode Is Nothing) Then

                        ' On Yes, the project and this helper are both told the current node is
                        ' gone, as if its device had reported the deletion.
                        CType(PWBO.Project, clsProject).NodeDestroyed(obj.CurrentNode)
                        obj.NodeDestroyed(obj.CurrentNode)

                    End If

                    retval = True

                End If
            Else
                retval = True
            End If
            Return retval
        Else

            obj.Active = True

            Dim col As PWID.IPACTwareProjectNodeCollection = _
                PWBO.Project.Collection

            ' The start node is queued first and stays last, because AddToDeleteCol inserts each
            ' descendant at the front.
            Dim node As PWID.IPACTwareProjectNode = _
                    col.Item(obj.NodeId)

            obj.Col.Add(node)
            obj.AddToDeleteCol(node)
            ' The maximum is two steps over the queue size: with a root and two children Max is 5,
            ' the start sets 1, and each deletion adds 1.
            obj.Progress.Max = (obj.Col.Count + 2)

            obj.Progress.SetState(1, "")
            retval = obj.RemoveNextNode()
            Return retval

        End If

    End Function
    Private ReadOnly Property CurrentNode() As PWID.IPACTwareProjectNode
        Get
            Return m_CurrentNode
        End Get
    End Property

    ''' <summary>
    ''' Inserting at position 1 before recursing puts each node ahead of all its ancestors. For root
    ''' R with child A (which has child G) and child B, the queue becomes B, G, A, R, so children
    ''' are deleted before parents.
    ''' </summary>
    Private Sub AddToDeleteCol(ByVal node As PWID.IPACTwareProjectNode)
        Dim index As Long
        For index = 1 To node.Childs.Count
            Dim tchildnode As PWID.IPACTwareProjectNode = node.Childs.Item(index)
            ' Only children that GetProjectNode finds by id are queued and descended into.
            If (PWBO.Project.GetProjectNode(CType(tchildnode, PWID.IPACTwareDescriptor).id) IsNot Nothing) Then
                m_Col.Add(tchildnode, , 1, )
                AddToDeleteCol(tchildnode)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reached from OnDeleteNode and from a confirmed stop; events for any node other than the
    ''' current one are ignored. childok starts True, so only an empty queue ends the batch here,
    ''' leaving m_Success as the last RemoveNextNode set it.
    ''' </summary>
    Private Sub NodeDestroyed(ByVal node As PWID.IPACTwareProjectNode)
        Dim childok As Boolean = True
        If (node Is m_CurrentNode) Then
            CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).DeviceObject.RemoveEventSink(Me)
            If (childok) AndAlso (m_Col.Count = 0) Then
                childok = False
            End If

            If (childok) Then
                RemoveNextNode()
            Else
                m_CurrentNode = Nothing
                m_Active = False
                m_Progress.PWWindow.Unload()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the head of the queue. The next call comes only from NodeDestroyed, once the device
    ''' object reports this deletion.
    ''' </summary>
    Friend Function RemoveNextNode() As Boolean
        Dim childok As Boolean = False

        If (m_Col.Count > 0) Then

            m_CurrentNode = CType(m_Col.Item(1), PWID.IPACTwareProjectNode)
            m_Col.Remove(1)

            Dim nodeobj As PWID.IPACTwareProjectNodeInt
            nodeobj = CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt)

            '--- call Callback
            Dim callbackcol As PWUtil.clsCollection = _
                CType(PWBO.Project, clsProject).CallbackCol
            Dim index As Long
            childok = True
            ' Every registered project callback may veto the deletion. The first False stops the
            ' loop, and Nothing entries count as consent, so with no callbacks the node is
            ' deleted.
            For index = 1 To callbackcol.Count
                Dim callback As PWID.IPACTwareProjectEvents = _
                    CType(callbackcol.Item(index, Nothing), PWID.IPACTwareProjectEvents)
                If Not callback Is Nothing Then
                    childok = callback.RemoveProjectNodeValid(m_RefId, CType(m_CurrentNode, PWID.IPACTwareDescriptor).id)
                    If (childok) Then
                        Continue For
                    Else
                        Exit For
                    End If
                Else
                    childok = True
                End If
            Next

            If (childok) Then

                '--- Eigenes Ereignis registrieren
                nodeobj.DeviceObject.AddEventSink(Me)

                m_Progress.SetState(m_Progress.CurrentValue + 1, _
                    m_CurrentNode.Caption)
                ' DeleteNode's result decides success; a False ends the batch below.
                childok = nodeobj.DeviceObject.DeleteNode _
                    (m_CurrentNode, m_DeletePermanent)

            Else

                m_CurrentNode = Nothing

            End If

        Else
            ' When called with an empty queue, the batch ends as failed.
            m_CurrentNode = Nothing
        End If

        '--- Falls Löschen nicht möglich: Work around 
        If (Not childok) Then
            If (Not (m_CurrentNode Is Nothing)) Then
                CType(m_CurrentNode, PWID.IPACTwareProjectNodeInt).DeviceObject.RemoveEventSink(Me)
                m_CurrentNode = Nothing
            End If
            m_Success = False
            m_Active = False
            m_Progress.PWWindow.Unload()
        Else
            m_Success = True
        End If

        RemoveNextNode = childok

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

    Public Sub OnMoveNode( _
    ByVal node As PWID.IPACTwareProjectNode, _
    ByVal newparentnode As PWID.IPACTwareProjectNode, _
    ByVal oldparentnode As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnMoveNode
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnCreateNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnCreateNode
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDeleteNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnDeleteNode
        Try
            TraceIn()
            NodeDestroyed(node)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnGetCatalogueNodes(ByVal nodes As PWID.IPACTwareCatalogueNodeCollection) Implements PWID.IPACTwareDeviceEvents.OnGetCatalogueNodes
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private m_NodeId As String
    Private m_Progress As clsProgressAction
    Private m_Active As Boolean = False
    Private m_Col As Microsoft.VisualBasic.Collection
    Private m_RefId As String
    Private m_DeletePermanent As Boolean

    Private m_CurrentNode As PWID.IPACTwareProjectNode
    Private m_Success As Boolean

    ''' <summary>
    ''' Returns m_Success only if the progress action's Start reports True; otherwise it returns
    ''' False.
    ''' </summary>
    Public Function RemoveNode() As Boolean
        Dim retval As Boolean = False
        Dim col As PWID.IPACTwareProjectNodeCollection = PWBO.Project.Collection
        Dim node As PWID.IPACTwareProjectNode = col.Item(m_NodeId)

        m_Progress = New clsProgressAction( _
            AddressOf RemoveNodeCallback, _
            Me, _
            MainLanguage.GetString(TypeName(Me), "RemoveNode", "Gerätetreiber löschen"))
        If (m_Progress.Start) Then
            retval = m_Success
        End If
        RemoveNode = retval
    End Function

    ''' <summary>
    ''' refid is passed to each veto callback, and deletepermanent to each DeleteNode call.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal refid As String, ByVal deletepermanent As Boolean)
        MyBase.New()
        m_NodeId = id
        m_RefId = refid
        m_Col = New Microsoft.VisualBasic.Collection
        m_DeletePermanent = deletepermanent
    End Sub

End Class
