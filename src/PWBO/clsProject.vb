' Keeps the project's node tree and relays its changes to the registered project event sinks.
' Requests to add, remove, move, connect, download, upload or save nodes come in through the
' IPACTwareProject methods. They are checked here by matching protocols against a parent and by
' asking each sink for approval, then passed on to device objects or to helper classes. Devices
' answer through OnCreateNode, OnDeleteNode and OnMoveNode, which update the node collection and
' notify the sinks. Caller reference ids wait in m_AddRefIdCol and m_DelRefIdCol between a request
' and that callback, so the callback can hand them back. The constructor subscribes to the device
' objects and to PWDB, so those must exist before construction.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System
Imports PWID
Imports PWUtil

''' <summary>
''' One instance serves as the project and also as the sink passed to AddEventSink on devices, on
''' each created node and on PWDB.
''' </summary>
Public Class clsProject
    Inherits PWUtil.clsPWBase
    Implements IPACTwareProject
    Implements IPACTwareDeviceEvents
    Implements IPACTwareProjectNodeEvents
    Implements IPACTwareDatabaseEvents

#Region "Member Variables"
    ''' <summary>
    ''' Points to the same object as m_ProjectCollection, set up in New. This typed reference is
    ''' used for Add and Remove, and the interface reference is used for lookups and for callers of
    ''' Collection.
    ''' </summary>
    Private m_ProjectCollectionInt As clsProjectNodeCollection
    Private m_ProjectCollection As IPACTwareProjectNodeCollection
    ''' <summary>
    ''' Holds pending additions as "parentid|catalogueid|refid" strings. AddProjectNode adds an
    ''' entry before CreateNode, and OnCreateNode consumes the first entry whose first two fields
    ''' match the new node.
    ''' </summary>
    Private m_AddRefIdCol As clsCollection
    ''' <summary>
    ''' Maps a node id to the caller's refid for a pending removal. RemoveNode fills it, and
    ''' NodeDestroyed reads the entry and removes it.
    ''' </summary>
    Private m_DelRefIdCol As clsCollection
    Private m_ProjectName As String
    ''' <summary>
    ''' Holds the registered project sinks, keyed by descriptor id. Every notification loop walks it
    ''' by 1-based index.
    ''' </summary>
    Private m_CallbackCol As New clsCollection
    ''' <summary>
    ''' Holds the unsaved flag reported to sinks through OnChanged. It is only assigned in
    ''' SetChangeFlag, so sinks hear each transition once.
    ''' </summary>
    Private m_Changed As Boolean
    ''' <summary>
    ''' Set by structural edits (add, remove, move, create) and cleared by OnLoadData and
    ''' OnSaveData. While it is True, SaveProjectNode leaves m_Changed on after a single-node save.
    ''' </summary>
    Private m_ProjectChanged As Boolean
#End Region

#Region "Helper functions"

#Region "Node destroyed function"
    'Helper function
    Friend Sub NodeDestroyed(ByVal node As IPACTwareProjectNode)
        Dim count, i As Integer
        Dim callback As IPACTwareProjectEvents
        Dim refid As String = m_DelRefIdCol.Item(CType(node, PWID.IPACTwareDescriptor).id, "")

        If refid <> "" Then
            m_DelRefIdCol.Remove(CType(node, PWID.IPACTwareDescriptor).id)
        End If

        If (Not node Is Nothing) Then
            ' Call OnRemoveProjectNode eventsink
            count = m_CallbackCol.Count
            ' Sinks are told before the node leaves the collection, so during OnRemoveProjectNode
            ' a sink can still find the node by its id.
            For i = 1 To count
                callback = m_CallbackCol.Item(i, Nothing)
                callback.OnRemoveProjectNode(refid, CType(node, PWID.IPACTwareDescriptor).id)
            Next i

            ' Unsubscribing first means the node's later events no longer reach this project once
            ' it is out of the collection.
            node.RemoveEventSink(Me)
            m_ProjectCollectionInt.Remove(node)
        End If
    End Sub
#End Region

#Region "Remove helper function"
    'Helper function
    'Input       Param   : The id of the node to remove
    '              Param   : The relative refid
    '              Param   : A flag that will indicate if the node has to be removed from the db
    'Returntype :  If the delete was successfull True else False

    Friend Function RemoveNode(ByVal id As String, ByVal refid As String, ByVal deletepermanent As Boolean) As Boolean
        ' The refid is stored under the node id before the helper runs, so that NodeDestroyed can
        ' pass it to the sinks when the deletion is reported. The actual removal and the
        ' permanent-delete choice are left to clsProjectRemoveNodeHelper.
        Dim success As Boolean = False
        Dim removenodehelper As clsProjectRemoveNodeHelper

        'FILL REFID COL
        m_DelRefIdCol.Add(refid, id, Nothing, Nothing)

        removenodehelper = New clsProjectRemoveNodeHelper(id, refid, deletepermanent)
        success = removenodehelper.RemoveNode()

        RemoveNode = success
    End Function

#End Region

#Region "ProjectNameSet"
    ''' <summary>
    ''' OnProjectNameChanged is raised only when the name really differs. For example, OnSaveData
    ''' with the current name sends no event.
    ''' </summary>
    Friend WriteOnly Property ProjectName() As String
        Set(ByVal Value As String)
            Dim callback As IPACTwareProjectEvents
            Dim count, i As Long

            If m_ProjectName <> Value Then
                m_ProjectName = Value

                ' Call OnNameChanged eventsink
                count = m_CallbackCol.Count
                For i = 1 To count
                    callback = m_CallbackCol.Item(i, Nothing)
                    callback.OnProjectNameChanged(m_ProjectName)
                Next i
            End If
        End Set
    End Property
#End Region

#Region "SetChangeFlag"

    ''' <summary>
    ''' The early exit sends OnChanged only on a transition. Two successful AddProjectNode calls in
    ''' a row produce a single OnChanged(True).
    ''' </summary>
    Friend Sub SetChangeFlag(ByVal flag As Boolean)
        Dim callback As IPACTwareProjectEvents
        Dim count, i As Long

        If flag = m_Changed Then Exit Sub
        m_Changed = flag
        ' Call OnChanged eventsink
        count = m_CallbackCol.Count
        For i = 1 To count
            callback = m_CallbackCol.Item(i, Nothing)
            callback.OnChanged(m_Changed)
        Next i

    End Sub
#End Region

#Region "TriggerOnChange"

    Friend Sub TriggerChange()
        Dim node As PWID.IPACTwareProjectNode
        Dim state As PWID.PACTwareEnumNodeChangeState
        Dim count, i As Integer

        count = Me.m_ProjectCollection.Count()

        For i = 1 To count
            node = Me.m_ProjectCollection.Item(i)
            state = node.ChangeState
        Next i


    End Sub
#End Region

#End Region

#Region "IPACTwareProject"

    ''' <summary>
    ''' Gives other classes in the assembly the live sink collection. OnOnlineState iterates it
    ''' through this property.
    ''' </summary>
    Friend ReadOnly Property CallbackCol() As clsCollection
        Get
            CallbackCol = m_CallbackCol
        End Get
    End Property

    ''' <summary>
    ''' Flattens a subtree depth-first, adding each node before its children. A tree A(B(C), D)
    ''' gives A, B, C, D. The paste loop in AddProjectNode relies on this order: a parent has always
    ''' been created, and its new id recorded, before any of its children is reached.
    ''' </summary>
    Private Sub AddToClipCol(ByVal clipcol As clsCollection, ByVal clipboardnode As PWID.IPACTwareProjectNode)
        'ALLES TOEVOEGEN
        clipcol.Add(clipboardnode, Nothing, Nothing, Nothing)
        Dim j, count As Integer

        count = clipboardnode.Childs.Count()

        For j = 1 To count
            Call AddToClipCol(clipcol, clipboardnode.Childs.Item(j))
        Next j
    End Sub

    ''' <summary>
    ''' A node may sit at the root only if it requires no protocols. Under a parent, at least one
    ''' required protocol Id must equal one of the parent's supported protocol Ids. For example,
    ''' required {X} with supported {Y, X} matches at i=2, k=1. Required {} under a parent gives
    ''' False, because the inner loop never runs.
    ''' </summary>
    Private Function IsValidParent(ByVal catalognod As PWID.IPACTwareCatalogueNode, ByVal parentnod As PWID.IPACTwareProjectNode)
        Dim found As Boolean = False
        Dim protcolrequ As PWID.IPACTwareProtocolCollection = Nothing
        Dim protcolsupp As PWID.IPACTwareProtocolCollection = Nothing
        Dim i, k As Long

        If parentnod Is Nothing Then
            found = (catalognod.RequiredProtocols.Count = 0)
        Else
            protcolrequ = catalognod.RequiredProtocols
            protcolsupp = parentnod.CatalogueObject.SupportedProtocols
            found = False
            ' Dirty routine
            ' for now.
            For i = 1 To protcolsupp.Count
                For k = 1 To protcolrequ.Count
                    If protcolsupp.Item(i).Id = protcolrequ.Item(k).Id Then
                        found = True
                        ' Exit For leaves only the inner loop; the found test below then ends the
                        ' outer one.
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next i
        End If
        IsValidParent = found
    End Function

    ''' <summary>
    ''' Sinks are keyed by their IPACTwareDescriptor id, so a sink must also implement that
    ''' interface. Registering a second sink with an id already present gives False and an error
    ''' trace; the first registration is kept.
    ''' </summary>
    Public Function AddEventSink(ByVal sink As PWID.IPACTwareProjectEvents) As Boolean Implements PWID.IPACTwareProject.AddEventSink
        Dim success As Boolean = True
        Dim descrsink As IPACTwareDescriptor

        Try
            TraceIn()

            ' This implicit conversion depends on Option Strict Off.
            descrsink = sink

            Try
                success = m_CallbackCol.Add(sink, descrsink.id, Nothing, Nothing)

            Catch ex As Exception
                'Gets called when double
                success = False
            End Try

            'Trace add/remove of sinks
            If Not success Then
                ShowData(PROT_ERROR, "Eventsink already defined! (" & descrsink.id & ")")
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        AddEventSink = success
    End Function

    ''' <summary>
    ''' The sink is removed by its descriptor id. An id that was never registered is absorbed by the
    ''' inner Catch, and the method still returns True.
    ''' </summary>
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareProjectEvents) As Boolean Implements PWID.IPACTwareProject.RemoveEventSink
        Dim success As Boolean = True
        Dim descrsink As IPACTwareDescriptor

        Try
            TraceIn()

            descrsink = sink
            Try
                m_CallbackCol.Remove(descrsink.id)
                success = True
            Catch ex As Exception
                'Gets called when double
            End Try

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        RemoveEventSink = success
    End Function

    ''' <summary>
    ''' Works in two modes. With catalogueid, it creates one node of that catalogue type. With an
    ''' empty catalogueid and a clipboardid, it copies a clipboard subtree. In both modes the parent
    ''' is resolved and protocols are checked, then each sink may veto through AddProjectNodeValid,
    ''' and only then are nodes created. The returned value covers the request itself. Sinks learn
    ''' of each new node through OnCreateNode.
    ''' </summary>
    Public Function AddProjectNode(ByVal parentid As String, ByVal clipboardid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean Implements PWID.IPACTwareProject.AddProjectNode
        Dim clipboardnode As PWID.IPACTwareProjectNode
        Dim catalogueobject As PWID.IPACTwareCatalogueNode
        Dim nodeid As String
        Dim success As Boolean = True

        Dim clipcol As clsCollection
        Dim childIDCol As clsCollection
        Dim childID As String

        Dim parentnodeobject As PWID.IPACTwareProjectNode
        Dim i, j, count As Integer
        Dim parentid_local As String

        Dim projecteventobject As PWID.IPACTwareProjectEvents
        Dim protcolreq As PWID.IPACTwareProtocolCollection
        Dim sRefID As String
        Dim protcolsup As PWID.IPACTwareProtocolCollection

        Try
            TraceIn()

            clipboardnode = Nothing
            parentnodeobject = Nothing
            catalogueobject = Nothing
            parentid_local = ""
            protcolreq = Nothing
            protcolsup = Nothing

            ' An empty parentid means the root. A parentid not in the collection fails the whole
            ' request.
            If parentid <> "" Then
                Try
                    parentnodeobject = Me.m_ProjectCollection.Item(parentid)
                Catch ex As Exception
                    success = False
                End Try
            End If

            If success Then
                If catalogueid <> "" Then
                    Try
                        catalogueobject = PWBO.Catalogue.Item(catalogueid)
                    Catch ex As Exception
                        success = False
                    End Try

                    If success Then
                        ' If the node cannot go under the chosen parent, the loop climbs to that
                        ' parent's first parent and tries again, ending at the root (Nothing). For
                        ' example, asked for P1 whose parent is P0: if P1 rejects and P0 accepts,
                        ' the node is placed under P0. Once the parent is Nothing, the Else branch
                        ' ends the loop after one last root check.
                        Do
                            success = IsValidParent(catalogueobject, parentnodeobject)
                            If Not success And Not parentnodeobject Is Nothing Then
                                Try
                                    parentnodeobject = parentnodeobject.Parents.Item(1)
                                Catch ex As Exception
                                    parentnodeobject = Nothing
                                End Try
                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                Else
                    'Handles things transferred to the clipboard
                    If clipboardid <> "" Then
                        Try
                            clipboardnode = PWBO.Clipboard.Collection.Item(clipboardid)
                        Catch ex As Exception
                            success = False
                        End Try

                        catalogueobject = clipboardnode.CatalogueObject

                        ' Unlike the catalogue path, the clipboard root is checked against the
                        ' given parent only, with no climb to ancestors. Nodes below the root are
                        ' not checked.
                        If parentid = "" Then
                            success = (catalogueobject.RequiredProtocols.Count = 0)
                        Else
                            protcolreq = catalogueobject.RequiredProtocols
                            protcolsup = parentnodeobject.CatalogueObject.SupportedProtocols
                            success = False

                            For i = 1 To protcolsup.Count
                                For j = 1 To protcolreq.Count
                                    If protcolsup.Item(i).Id = protcolreq.Item(j).Id Then
                                        success = True
                                        Exit For
                                    End If
                                Next
                                If (success) Then Exit For
                            Next
                        End If
                    End If
                End If
            End If

            If success Then
                ' nodeid is the catalogue object's id, not a project node id. Sinks receive it in
                ' AddProjectNodeValid, and it forms the middle field of the pending refid entry.
                nodeid = CType(catalogueobject, PWID.IPACTwareDescriptor).id

                'CALL EVENTSINKS
                count = m_CallbackCol.Count

                ' The first sink that returns False stops the loop and the request; later sinks
                ' are not asked.
                For i = 1 To count
                    'Post procesing projectnode event
                    projecteventobject = m_CallbackCol.Item(i, Nothing)
                    success = projecteventobject.AddProjectNodeValid(refid, parentid, nodeid)
                    If Not success Then
                        Exit For
                    End If
                Next i
            End If

            If success Then
                If clipboardid = "" Then
                    ' Example: parent "P1", catalogue id "C7" and refid "W3" give
                    ' "P1|C7|W3". OnCreateNode matches on the first two fields to recover
                    ' "W3". The parent is the one the climb above picked, under which the node
                    ' is created.
                    If Not parentnodeobject Is Nothing Then
                        parentid_local = CType(parentnodeobject, PWID.IPACTwareDescriptor).id
                    End If
                    sRefID = parentid_local & "|" & nodeid & "|" & refid
                    ' The entry is queued before CreateNode, so an OnCreateNode arriving during
                    ' that call can already find it.
                    Me.m_AddRefIdCol.Add(sRefID, Nothing, Nothing, Nothing)
                    success = catalogueobject.DeviceObject.CreateNode(parentnodeobject, clipboardnode, catalogueobject)

                    If Not success Then
                        ' After a failed creation, the pending entry is taken back out. The scan
                        ' runs from the newest entry, so the one just added is removed, not an
                        ' older entry with the same parent and catalogue ids.
                        For i = m_AddRefIdCol.Count To 1 Step -1
                            sRefID = m_AddRefIdCol.Item(i, Nothing)
                            If parentid_local = clsStringUtil.NextString(sRefID, "|", "", False) Then
                                If nodeid = clsStringUtil.NextString(sRefID, "|", "", False) Then
                                    m_AddRefIdCol.Remove(i)
                                    Exit For
                                End If
                            End If
                        Next i
                    End If

                Else
                    ' childIDCol maps each clipboard node id to the id of the project node made
                    ' from it. The first node goes under parentnodeobject. Each later node goes
                    ' under the copy of its first clipboard parent; for example, if clipboard a
                    ' became n1, then a's child b is created under n1. No refid entry is queued on
                    ' this path, so pasted nodes normally reach sinks with an empty refid.
                    childIDCol = New clsCollection
                    clipcol = New clsCollection

                    Call AddToClipCol(clipcol, clipboardnode)

                    For i = 1 To clipcol.Count
                        clipboardnode = clipcol.Item(i, Nothing)
                        If i > 1 Then
                            parentnodeobject = PWBO.Project.GetProjectNode(childIDCol.Item(CType(clipboardnode.Parents.Item(1), PWID.IPACTwareDescriptor).id, Nothing))
                        End If
                        ' Each node is recreated by the device of its own catalogue entry, from
                        ' the blob returned by GetData on the clipboard node.
                        childID = CType(clipboardnode.CatalogueObject.DeviceObject(), PWID.IPACTwareDeviceInt).CreateNodeFromClipboardBlob(CType(parentnodeobject, PWID.IPACTwareDescriptor), CType(clipboardnode, PWID.IPACTwarePersistentData).GetData())
                        If childID <> "" Then
                            childIDCol.Add(childID, CType(clipboardnode, PWID.IPACTwareDescriptor).id, Nothing, Nothing)
                        Else
                            ShowMessage(201, PWID.PACTwareEnumMessageTypes.Error, 0, clipboardnode.CatalogueObject.Name)
                            success = False
                            Exit For
                        End If
                    Next
                End If
            Else
                ' This branch is reached when the parent, catalogue or clipboard lookup failed, a
                ' protocol check failed, or a sink vetoed. Message 201 then names the catalogue
                ' entry, or shows a fixed placeholder if none was resolved.
                If catalogueobject Is Nothing Then
                    sRefID = "<UNKOWN>"
                Else
                    sRefID = catalogueobject.Name
                End If

                ShowMessage(201, PWID.PACTwareEnumMessageTypes.Error, 0, sRefID)
            End If

            If success Then
                ' Both flags are raised only on success, so a failed or vetoed request leaves the
                ' project's saved state unchanged.
                Me.SetChangeFlag(True)
                m_ProjectChanged = True
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        AddProjectNode = success
    End Function

    Public ReadOnly Property Collection() As PWID.IPACTwareProjectNodeCollection Implements PWID.IPACTwareProject.Collection
        Get
            ' This is the live collection: OnCreateNode adds to it and NodeDestroyed removes from
            ' it.
            Collection = m_ProjectCollection
        End Get
    End Property

    Public Function ConnectNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProject.ConnectNode
        Dim connecthelper As clsProjectConnectHelper
        Dim success As Boolean = False

        Try
            TraceIn()

            ' A new helper is built for each call, and any exception it raises is traced and
            ' yields False.
            connecthelper = New clsProjectConnectHelper(id)
            success = connecthelper.Connect(childsflag)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        ConnectNode = success
    End Function

    Public Function DisconnectNode(ByVal id As String) As Boolean Implements PWID.IPACTwareProject.DisconnectNode
        Dim disconnecthelper As clsProjectDisconnectHelper
        Dim success As Boolean = True

        Try
            TraceIn()

            ' The disconnect work is done by clsProjectDisconnectHelper, and its result is
            ' returned as is.
            disconnecthelper = New clsProjectDisconnectHelper(id)
            success = disconnecthelper.Disconnect

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        DisconnectNode = success
    End Function

    Public ReadOnly Property Changed() As Boolean Implements PWID.IPACTwareProject.Changed
        Get
            Changed = m_Changed
        End Get
    End Property

    Public Function DownloadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProject.DownloadNode
        Dim downloadhelper As clsProjectDownloadHelper
        Dim success As Boolean = False

        Try
            TraceIn()

            ' The helper does the download; an exception is traced and the result stays False.
            downloadhelper = New clsProjectDownloadHelper(id)
            success = downloadhelper.Download(childsflag)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        DownloadNode = success
    End Function

    Public Function GetProjectNode(ByVal id As String) As PWID.IPACTwareProjectNode Implements PWID.IPACTwareProject.GetProjectNode
        Dim node As PWID.IPACTwareProjectNode = Nothing

        Try
            TraceIn()

            Try
                ' An id that is not in the collection throws inside Item. That exception is
                ' swallowed, so callers such as the paste loop in AddProjectNode get Nothing back.
                node = Me.m_ProjectCollection.Item(id)
            Catch ex As Exception
                'Gets called if no node is found
            End Try

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        GetProjectNode = node
    End Function

    Public Function GetProjectNodeByTag(ByVal Tagname As String) As PWID.IPACTwareProjectNode Implements PWID.IPACTwareProject.GetProjectNodeByTag
        Dim node As PWID.IPACTwareProjectNode = Nothing

        Try
            TraceIn()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        GetProjectNodeByTag = node
    End Function

    Public Function LockProject() As Boolean Implements PWID.IPACTwareProject.LockProject
        Dim success As Boolean = False

        Try
            TraceIn()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        LockProject = success
    End Function

    Public ReadOnly Property Name() As String Implements PWID.IPACTwareProject.Name
        Get
            Name = m_ProjectName
        End Get
    End Property

    Public Sub ReleaseProjectNode(ByVal id As String) Implements PWID.IPACTwareProject.ReleaseProjectNode
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function RemoveProjectNode(ByVal id As String, ByVal refid As String) As Boolean Implements PWID.IPACTwareProject.RemoveProjectNode
        Dim node As PWID.IPACTwareProjectNode
        Dim success As Boolean = True

        Try
            TraceIn()

            node = Me.m_ProjectCollection.Item(id)

            If success Then
                ' RemoveProjectNode always asks for permanent deletion. A failed removal shows
                ' message 203.
                success = Me.RemoveNode(id, refid, True)

                If Not success Then
                    ShowMessage(203, PWID.PACTwareEnumMessageTypes.Error, 0, "")
                End If
            End If

            If success Then
                ' The change flags are raised as soon as the removal request succeeds.
                Me.SetChangeFlag(True)
                m_ProjectChanged = True
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        RemoveProjectNode = success
    End Function

    Public Function UnLockProject() As Boolean Implements PWID.IPACTwareProject.UnLockProject
        Dim success As Boolean = True

        Try
            TraceIn()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        UnLockProject = success
    End Function

    Public Function UploadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProject.UploadNode
        Dim uploadhelper As clsProjectUploadHelper
        Dim success As Boolean = False

        Try
            TraceIn()

            ' The helper does the upload; an exception is traced and the result stays False.
            uploadhelper = New clsProjectUploadHelper(id)
            success = uploadhelper.Upload(childsflag)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        UploadNode = success
    End Function

    Public Function MoveProjectNode(ByVal id As String, ByVal newparentid As String) As Boolean Implements IPACTwareProject.MoveProjectNode
        Dim success As Boolean = False
        Dim node As IPACTwareProjectNode
        Dim newparentnode As IPACTwareProjectNode = Nothing
        Dim catlogueobject As IPACTwareCatalogueNode = Nothing

        Try
            TraceIn()
            node = Me.m_ProjectCollection.Item(id)

            If Not (node Is Nothing) Then
                success = True
            End If

            ' A node that is online or locked cannot be moved.
            If (node.OnlineState = PWID.PACTwareEnumNodeOnlineState.DEVICEISONLINE) Or (node.OnlineState = PWID.PACTwareEnumNodeOnlineState.DEVICEISLOCKED) Then
                success = False
            End If

            If success Then
                newparentnode = Me.m_ProjectCollection.Item(newparentid)

                catlogueobject = node.CatalogueObject
                ' The new parent is tested with IsValidParent directly. Unlike AddProjectNode,
                ' there is no climb to an ancestor.
                success = IsValidParent(catlogueobject, newparentnode)
            End If

            If success Then
                ' The device performs the move. When it reports through OnMoveNode, the sinks are
                ' notified and m_ProjectChanged is set.
                success = catlogueobject.DeviceObject().MoveNode(node, newparentnode)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ' Here an exception explicitly forces False, for example when id or newparentid is not
            ' in the collection.
            success = False
            ShowExeption(ex)
        End Try
        MoveProjectNode = success
    End Function

    Public Function SaveProjectNode(ByVal id As String) As Boolean Implements PWID.IPACTwareProject.SaveProjectNode
        Dim success As Boolean = False
        Dim otherchangesfound As Boolean
        Dim i, count As Integer
        Dim node As PWID.IPACTwareProjectNode
        Dim projectevents As IPACTwareProjectEvents

        Try
            TraceIn()

            node = Me.m_ProjectCollection.Item(id)

            If Not node Is Nothing Then
                ' The node is saved alone through the database's internal interface. If the node
                ' is not found, success stays False.
                success = CType(PWDB, PWID.IPACTwareDatabaseInt).SaveSingleProjectNode(node)
            End If

            count = m_CallbackCol.Count

            '+++ CALL EVENT +++
            For i = 1 To count
                projectevents = m_CallbackCol.Item(i, Nothing)
                projectevents.OnSaveProjectNode(id, success)
            Next i
            '--- CALL EVENT ---

            If success And Not m_ProjectChanged Then
                ' m_Changed is cleared only when no structural edit is pending and no node is
                ' still NewNode. For example: a project is loaded, one node is edited and saved,
                ' no node is NewNode, so sinks get OnChanged(False). After an add since the load,
                ' m_ProjectChanged is True and the flag stays on.
                count = Me.m_ProjectCollection.Count
                For i = 1 To count
                    node = Me.m_ProjectCollection.Item(i)
                    otherchangesfound = False

                    If node.ChangeState = PACTwareEnumNodeChangeState.NewNode Then
                        otherchangesfound = True
                        Exit For
                    End If
                Next i

                If Not otherchangesfound Then
                    SetChangeFlag(False)
                End If
            End If


            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        SaveProjectNode = success
    End Function
#End Region

#Region "IPACTwareDeviceEvents"
    '******************************************************************
    'Description      : Node triggered the OnMoveNode call.
    '******************************************************************
    Public Sub OnMoveNode(ByVal node As PWID.IPACTwareProjectNode, ByVal newparentnode As PWID.IPACTwareProjectNode, ByVal oldparentnode As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnMoveNode
        ' Nodes are turned into ids, with "" standing for a root parent. Every sink is notified
        ' and m_ProjectChanged is set, but m_Changed is left as it is.
        Dim i As Integer
        Dim callback As IPACTwareProjectEvents
        Dim newparentid, oldparentid As String

        Try
            TraceIn()
            If Not node Is Nothing Then
                If Not (newparentnode Is Nothing) Then
                    newparentid = CType(newparentnode, PWID.IPACTwareDescriptor).id
                Else
                    newparentid = ""
                End If
                If Not (oldparentnode Is Nothing) Then
                    oldparentid = CType(oldparentnode, PWID.IPACTwareDescriptor).id
                Else
                    oldparentid = ""
                End If

                For i = 1 To m_CallbackCol.Count
                    callback = m_CallbackCol.Item(i, Nothing)
                    callback.OnMoveProjectNode(CType(node, PWID.IPACTwareDescriptor).id, newparentid, oldparentid)
                Next i

                m_ProjectChanged = True
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnCreateNode call.
    '******************************************************************
    Public Sub OnCreateNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnCreateNode
        Dim catalogueid As String
        Dim i As Integer
        Dim callback As IPACTwareProjectEvents
        Dim parentid As String
        Dim refid As String
        Dim sNodeRefID As String

        Try
            TraceIn()
            If Not node Is Nothing Then
                ' The node is added to the collection before the sinks are told, so they can look
                ' it up by id in OnAddProjectNode.
                Me.m_ProjectCollectionInt.Add(node)

                parentid = ""

                ' A root node gets parentid "". This matches entries that AddProjectNode built
                ' with an empty parentid_local.
                If node.Parents.Count > 0 Then
                    parentid = CType(node.Parents.Item(1), PWID.IPACTwareDescriptor).id
                End If

                catalogueid = CType(node.CatalogueObject, PWID.IPACTwareDescriptor).id

                refid = ""
                ' Entries are scanned from the oldest and the first match is consumed. For
                ' example, pending "P1|C7|W3", and a node of catalogue C7 created under P1, gives
                ' refid "W3". Two pending requests for the same parent and catalogue are resolved
                ' in the order they were made.
                For i = 1 To m_AddRefIdCol.Count
                    sNodeRefID = m_AddRefIdCol.Item(i, Nothing)

                    'XDREF="projectid|catalogid|windowrefid"
                    If parentid = clsStringUtil.NextString(sNodeRefID, "|", "", False) Then
                        If catalogueid = clsStringUtil.NextString(sNodeRefID, "|", "", False) Then
                            refid = clsStringUtil.NextString(sNodeRefID, "|", "", False)
                            m_AddRefIdCol.Remove(i)
                            Exit For
                        End If
                    End If
                Next i


                'Call eventsink
                For i = 1 To m_CallbackCol.Count
                    callback = m_CallbackCol.Item(i, Nothing)
                    callback.OnAddProjectNode(refid, CType(node, IPACTwareDescriptor).id)
                Next i

                ' After this subscription, the node's OnChangeState, OnOnlineState and other
                ' events reach this project.
                node.AddEventSink(Me)

                m_ProjectChanged = True

                ' Only a node in NewNode state raises m_Changed here.
                If node.ChangeState = PWID.PACTwareEnumNodeChangeState.NewNode Then
                    Me.SetChangeFlag(True)
                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnDeleteNode call
    '******************************************************************
    Public Sub OnDeleteNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareDeviceEvents.OnDeleteNode
        ' All deletion work, including use of the pending refid, happens in NodeDestroyed.
        Try
            TraceIn()
            Me.NodeDestroyed(node)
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

    Public Sub OnVisible(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal visible As Boolean) Implements PWID.IPACTwareProjectNodeEvents.OnVisible
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnCaption call.
    '******************************************************************
    Public Sub OnCaption(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal caption As String) Implements PWID.IPACTwareProjectNodeEvents.OnCaption
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnChangeState call.
    '******************************************************************
    Public Sub OnChangeState(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal state As PWID.PACTwareEnumNodeChangeState) Implements PWID.IPACTwareProjectNodeEvents.OnChangeState
        Try
            TraceIn()
            'Async handler
            If (state = PWID.PACTwareEnumNodeChangeState.NewNode) Then
                Me.SetChangeFlag(True)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnIcon
    '******************************************************************
    Public Sub OnIcon(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal icon As System.Drawing.Icon) Implements PWID.IPACTwareProjectNodeEvents.OnIcon
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    '******************************************************************
    'Description      : Node triggered the OnOnlineState
    '******************************************************************
    Public Sub OnOnlineState(ByVal descriptior As PWID.IPACTwareDescriptor, ByVal state As PWID.PACTwareEnumNodeOnlineState) Implements PWID.IPACTwareProjectNodeEvents.OnOnlineState
        Dim node As PWID.IPACTwareProjectNode
        Dim connected As Boolean
        Dim projecteventobject As PWID.IPACTwareProjectEvents
        Dim i As Integer

        Try
            TraceIn()
            If Not (descriptior Is Nothing) Then
                node = descriptior

                ' For all projectevents
                connected = ((state = PWID.PACTwareEnumNodeOnlineState.DEVICEISONLINE) Or (state = PWID.PACTwareEnumNodeOnlineState.DEVICEISLOCKED))

                For i = 1 To Me.CallbackCol.Count
                    projecteventobject = Me.CallbackCol.Item(i, Nothing)

                    If connected Then
                        projecteventobject.OnConnectNode(descriptior.id)
                    Else
                        projecteventobject.OnDisconnectNode(descriptior.id)
                    End If
                Next i
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region "IPACTwareDatabaseEvents"

    Public Sub OnLoadData(ByVal name As String) Implements PWID.IPACTwareDatabaseEvents.OnLoadData
        Dim otherchangesfound As Boolean
        Dim i, count As Integer
        Dim node As PWID.IPACTwareProjectNode

        Try
            TraceIn()

            ' The name is taken first, and OnProjectNameChanged fires only if it differs.
            ProjectName = name

            otherchangesfound = False

            ' After a load, m_Changed is set to True if any node is NewNode and False otherwise.
            ' m_ProjectChanged is reset, so only edits made after the load count as structural.
            ' For example, if nodes 1 to 3 are loaded and node 2 is NewNode, the scan stops at 2
            ' and sinks get OnChanged(True) if the flag was off.
            count = Me.m_ProjectCollection.Count

            For i = 1 To count
                node = Me.m_ProjectCollection.Item(i)
                otherchangesfound = (node.ChangeState = PACTwareEnumNodeChangeState.NewNode)

                If otherchangesfound Then
                    Exit For
                End If
            Next i

            SetChangeFlag(otherchangesfound)
            m_ProjectChanged = False
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnLockData(ByVal ThisObject As PWID.IPACTwareDescriptor) Implements PWID.IPACTwareDatabaseEvents.OnLockData
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSaveData(ByVal name As String) Implements PWID.IPACTwareDatabaseEvents.OnSaveData
        Try
            TraceIn()

            ' A whole-project save takes the new name and clears both flags.
            ProjectName = name
            SetChangeFlag(False)
            m_ProjectChanged = False
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function OnUnLockData(ByVal ThisObject As PWID.IPACTwareDescriptor) As Boolean Implements PWID.IPACTwareDatabaseEvents.OnUnLockData
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

#End Region

#Region "Construct"

    Public Sub New()
        Dim i As Integer
        Dim device As PWID.IPACTwareDevice

        ' The collections are created before any subscription, so they are ready for events that
        ' arrive once the sinks are registered.
        m_AddRefIdCol = New clsCollection
        m_DelRefIdCol = New clsCollection
        m_ProjectCollectionInt = New clsProjectNodeCollection
        ' Both collection fields refer to this one instance.
        m_ProjectCollection = m_ProjectCollectionInt

        m_Changed = False

        ' Only the device objects present at construction time are subscribed by this loop.
        For i = 1 To PWBOInt.DeviceObjects.Count()
            device = PWBOInt.DeviceObjects.Item(i)
            device.AddEventSink(Me)
        Next i

        'Add statemachines eventsink
        PWDB.AddEventSink(Me)
    End Sub

#End Region

End Class
