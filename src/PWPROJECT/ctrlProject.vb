' Mirrors the kernel's project as a tree view whose nodes carry project-node ids in their Tag,
' under a fixed root node for the host whose Tag is the empty string. Kernel, project and per-node
' events arrive through the implemented event interfaces and are queued onto the control's thread
' with BeginInvoke. There, private methods add, remove, move, hide, show and relabel tree nodes,
' locating them through the recursive GetNodeById. User actions travel the other way: selection,
' drag and drop, the Delete key, right-click and double-click become kernel calls, and the tree
' changes only when the kernel's events come back. Initialise must run before Load, because Load
' builds the tree from the kernel's project and then subscribes to its events, which Unload drops
' again.
Imports PWID
Imports PWUtil

Public Class ctrlProject
    Implements IPACTwareKernelEvents, IPACTwareActionEvents, IPACTwareProjectEvents, IPACTwareProjectNodeEvents

#Region " Declarations "

    'Index of the displayimages in the imgTree 
    Const CINTERFACE As Integer = 0
    Const CDEVICE As Integer = 1
    Const CGATEWAY As Integer = 2
    Const CBLOCK As Integer = 3
    Const CROOT As Integer = 4
    Const CEMPTY As Integer = 5
    ''' <summary>
    ''' The first CMAXIMAGE (6) images, indices 0 to 5, are fixed. ClearProject trims the list back
    ''' to that count, so icons added for project nodes after a clear get indices of 6 or more.
    ''' </summary>
    Const CMAXIMAGE As Integer = 6

    'Type of image as recieved from the context of the requested catalognode.
    Const CTYPE_INTERFACE As Integer = 0
    Const CTYPE_DEVICE As Integer = 1
    Const CTYPE_GATEWAY As Integer = 2
    Const CTYPE_BLOCK As Integer = 3
    Const CTYPE_GROUP As Integer = 4
    Const CTYPE_COMPANY As Integer = 5

    Private m_HostPcStr As String
    Private m_NameStr As String
    Private m_DriverStr As String
    Private m_DeviceStr As String
    Private m_GatewayStr As String
    ''' <summary>
    ''' Sized by CMAXIMAGE, so it holds indices 0 to 6; SetLanguage fills 0 to 5.
    ''' </summary>
    Private m_TypeDescriptionStr(Me.CMAXIMAGE) As String

    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents

    ''' <summary>
    ''' Source object that created the control and supplies the language source and the UI kernel;
    ''' set in Initialise and cleared in Unload.
    ''' </summary>
    Private m_Source As clsAddin
    ''' <summary>
    ''' Records the image index of each icon added by AddProjectNode together with the node id;
    ''' replaced with a new, empty collection on every ClearProject.
    ''' </summary>
    Private m_ImageMapCol As clsCollection
    Private m_SortedColumn As Object = -1
    ''' <summary>
    ''' True while the root node is drawn bold, meaning at least one project node was last seen
    ''' online; SetNodeCaption keeps it in step.
    ''' </summary>
    Private m_Connected As Boolean
    ''' <summary>
    ''' Checked by the tree-changing methods so they do nothing once set; it starts False in New.
    ''' </summary>
    Private m_Disposed As Boolean

#End Region

#Region " Delegate declarations "
    ''' <summary>
    ''' Signatures matching the private tree-update methods, so kernel callbacks can hand the work
    ''' to the control's thread with BeginInvoke.
    ''' </summary>
    Delegate Sub DeleteProjectNodeDelegate(ByVal id As String)
    Delegate Sub ClearProjectDelegate()
    Delegate Sub RefreshProjectDelegate()
    Delegate Sub AddProjectNodeDelegate(ByVal id As String, ByVal selectnode As Boolean)
    Delegate Sub UpdateProjectNodeDelegate(ByVal prjnode As IPACTwareProjectNode)
    Delegate Sub MoveProjectNodeDelegate(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String)
    Delegate Sub SelectProjectNodeDelegate(ByVal id As String)
    Delegate Sub HideProjectNodeDelegate(ByVal id As String)
    Delegate Sub ShowProjectNodeDelegate(ByVal prjnode As IPACTwareProjectNode)

    ''' <summary>
    ''' Created once in New, before any kernel event can be queued.
    ''' </summary>
    Dim m_AddProjectNodeDelegate As AddProjectNodeDelegate
    Dim m_DeleteProjectNodeDelegate As DeleteProjectNodeDelegate
    Dim m_ClearProjectDelegate As ClearProjectDelegate
    Dim m_RefreshProjectDelegate As RefreshProjectDelegate
    Dim m_UpdateProjectNodeDelegate As UpdateProjectNodeDelegate
    Dim m_MoveProjectNodeDelegate As MoveProjectNodeDelegate
    Dim m_SelectProjectNodeDelegate As SelectProjectNodeDelegate
    Dim m_HideProjectNodeDelegate As HideProjectNodeDelegate
    Dim m_ShowProjectNodeDelegate As ShowProjectNodeDelegate
#End Region

    ''' <summary>
    ''' Built in Initialise; SetLanguage calls its Update after refreshing the strings.
    ''' </summary>
    Private m_Language As clsControlLanguageHelper

    ''' <summary>
    ''' Kernel whose project, catalogue and clipboard this control reads; set in Initialise and set
    ''' to Nothing at the end of Unload.
    ''' </summary>
    Private m_PWBO As IPACTwareKernel

#Region " Control events "

    ''' <summary>
    ''' Runs when a hidden node becomes visible again. While it was hidden, its children were
    ''' attached to its nearest visible ancestor, so after adding the node itself this pulls each
    ''' child's existing tree node back underneath it. Returns at once when the node is already in
    ''' the tree, so repeated show events do not duplicate it.
    ''' </summary>
    Private Sub ShowProjectNode(ByVal prjnod As IPACTwareProjectNode)
        Dim cdesc As IPACTwareDescriptor
        Dim i As Integer
        'Check if node is already added
        Dim oNode As TreeNode = GetNodeById(Nothing, prjnod.id)
        If oNode IsNot Nothing Then Return

        'Add the node to the control
        AddProjectNode(prjnod.id, False)

        'Add the childs to the node
        Dim childnod As TreeNode = GetNodeById(Nothing, prjnod.id)
        If childnod IsNot Nothing Then
            For i = 1 To prjnod.Childs.Count
                cdesc = prjnod.Childs.Item(i)
                oNode = GetNodeById(Nothing, cdesc.id)
                If oNode IsNot Nothing Then
                    ' Removing before Add is required because a tree node can belong to only one
                    ' node collection at a time.
                    oNode.Remove()
                    childnod.Nodes.Add(oNode)
                End If
            Next
        End If

        oNode = GetNodeById(Nothing, prjnod.id)
        If oNode IsNot Nothing Then
            ' Expanding the parent as well makes the restored node itself visible.
            oNode.Expand()
            If oNode.Parent IsNot Nothing Then
                oNode.Parent.Expand()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inverse of ShowProjectNode: the node's children are moved up to its parent, keeping them in
    ''' the tree, and then the node itself is removed. A top-level node has no parent to take its
    ''' children, so it is removed together with them.
    ''' </summary>
    Private Sub HideProjectNode(ByVal id As String)
        Dim child As TreeNode
        Dim nxt As TreeNode
        Dim oNode As TreeNode = GetNodeById(Nothing, id)
        If oNode Is Nothing Then Return
        Dim parent As TreeNode = oNode.Parent
        If parent IsNot Nothing Then
            child = oNode.FirstNode

            While (child IsNot Nothing)
                nxt = child
                ' The next sibling is read before the removal, because a removed node no longer
                ' has a NextNode in this tree.
                child = child.NextNode
                oNode.Nodes.Remove(nxt)
                parent.Nodes.Add(nxt)
            End While
            parent.Nodes.Remove(oNode)
        Else
            treeProject.Nodes.Remove(oNode)
        End If

    End Sub
    ''' <summary>
    ''' Unknown ids leave the selection unchanged; the empty id matches the root, whose Tag is "".
    ''' </summary>
    Private Sub SelectProjectNode(ByVal id As String)
        Dim oNode As TreeNode = GetNodeById(Nothing, id)
        If oNode IsNot Nothing Then
            treeProject.SelectedNode = oNode
        End If

    End Sub
    ''' <summary>
    ''' The node is detached first and then attached under the new parent, which is expanded so the
    ''' moved node stays visible. If the new parent is not in the tree, for example because it is
    ''' hidden, the node becomes a top-level node. The current parent is read from the tree itself
    ''' rather than from oldparentid.
    ''' </summary>
    Private Sub MoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String)
        Dim oNodeParent As TreeNode
        Dim oNodeNew As TreeNode
        Dim oNode As TreeNode = GetNodeById(Nothing, id)
        If oNode Is Nothing Then Return
        Dim parent As TreeNode = oNode.Parent
        If parent IsNot Nothing Then
            parent.Nodes.Remove(oNode)
        Else
            treeProject.Nodes.Remove(oNode)
        End If

        oNodeNew = GetNodeById(Nothing, newparentid)
        If oNodeNew IsNot Nothing Then
            oNodeNew.Nodes.Add(oNode)
            oNodeNew.Expand()
        Else
            treeProject.Nodes.Add(oNode)
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a catalogue entry may be placed under a project node: at least one protocol
    ''' id the parent supports must equal one the entry requires. With no parent node, only entries
    ''' that require no protocol qualify. Example: a parent supporting ids A and B accepts an entry
    ''' requiring B but not one requiring only C. An entry that requires nothing is rejected under
    ''' any parent, because the inner loop then has nothing to match.
    ''' </summary>
    Private Function IsValidParent(ByVal catalognod As IPACTwareCatalogueNode, ByVal parentnod As IPACTwareProjectNode)
        Dim valid As Boolean
        Dim parentprotocols As IPACTwareProtocolCollection
        Dim requiredprotocols As IPACTwareProtocolCollection
        Dim i As Long
        Dim k As Long
        valid = False
        requiredprotocols = Nothing
        parentprotocols = Nothing
        If parentnod Is Nothing Then
            valid = (catalognod.RequiredProtocols.Count = 0)
        Else
            requiredprotocols = catalognod.RequiredProtocols
            parentprotocols = parentnod.CatalogueObject.SupportedProtocols
            valid = False
            For i = 1 To parentprotocols.Count
                For k = 1 To requiredprotocols.Count
                    If parentprotocols.Item(i).Id = requiredprotocols.Item(k).Id Then
                        valid = True
                        Exit For
                    End If
                Next k
                ' Leaves the outer loop too once a match is found; the Exit For above only ends
                ' the inner loop.
                If valid Then Exit For
            Next i

        End If
        Return valid
    End Function
    ''' <summary>
    ''' Reloads every display string from the main language source, using each literal as the
    ''' fallback when no translation exists, and relabels the root node. Called from Initialise and
    ''' whenever the language property is set.
    ''' </summary>
    Private Sub SetLanguage()
        Dim cName As String = TypeName(Me)
        m_HostPcStr = m_Source.MainLanguage.GetString(cName, "HostPc", "HOST PC")
        m_DriverStr = m_Source.MainLanguage.GetString(cName, "Driver", "Treiber")
        m_DeviceStr = m_Source.MainLanguage.GetString(cName, "Device", "Gerät")
        m_GatewayStr = m_Source.MainLanguage.GetString(cName, "Gateway", "Gateway")

        ' Str reserves a leading space for the sign of non-negative numbers, so Trim$ is needed to
        ' build keys such as "Type0" rather than "Type 0".
        m_TypeDescriptionStr(Me.CTYPE_INTERFACE) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_INTERFACE)), "Treiber")
        m_TypeDescriptionStr(Me.CTYPE_DEVICE) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_DEVICE)), "Gerät(e)")
        m_TypeDescriptionStr(Me.CTYPE_GATEWAY) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_GATEWAY)), "Gateway(s)")
        m_TypeDescriptionStr(Me.CTYPE_BLOCK) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_BLOCK)), "Blockgerät(e)")
        m_TypeDescriptionStr(Me.CTYPE_GROUP) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_GROUP)), "DTM Komponente(n)")
        m_TypeDescriptionStr(Me.CTYPE_COMPANY) = m_Source.MainLanguage.GetString(cName, "Type" & Trim$(Str(Me.CTYPE_COMPANY)), "DTM Komponente(n)")

        ' The displayed name comes from the source object, not from the language file.
        m_NameStr = DirectCast(m_Source, IPACTwareInfomation).Name
        m_Language.Update()

        ' Only the root's text is refreshed here; project node captions come from the kernel.
        If treeProject.Nodes.Count > 0 Then
            treeProject.Nodes(0).Text = m_HostPcStr
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search for the tree node whose Tag equals id. Called with Nothing, it starts
    ''' from the top-level nodes; called with a node, it tests that node and then its subtree. It
    ''' returns the first match in tree order, or Nothing. Because the root's Tag is "",
    ''' GetNodeById(Nothing, "") returns the root, which AddProjectNode relies on for nodes without
    ''' a visible parent.
    ''' </summary>
    Private Function GetNodeById(ByVal node As TreeNode, ByVal id As String) As TreeNode
        Dim n As TreeNode
        Dim nodes As TreeNodeCollection
        If node Is Nothing Then
            nodes = treeProject.Nodes
        Else
            ' Tag is an Object, so this comparison is late bound against the string id.
            If node.Tag = id Then
                Return node
            End If
            nodes = node.Nodes
        End If
        For Each n In nodes
            node = GetNodeById(n, id)
            If node IsNot Nothing Then
                Return node
            End If
        Next n
        Return Nothing

    End Function
    ''' <summary>
    ''' Sets a node's bold state, text and sort position from the kernel's view of the project node.
    ''' It also keeps the root's bold state showing whether any node is online. It must only be
    ''' called after the node is in the tree, because it takes its font from node.TreeView.
    ''' </summary>
    Private Sub SetNodeCaption(ByVal node As TreeNode, ByVal prjnode As IPACTwareProjectNode)
        Dim Caption As String = ""
        Dim connected As Boolean
        Dim i As Long
        Dim prjnod As IPACTwareProjectNode
        Dim bForcesort As Boolean = False
        Caption = prjnode.Caption
        ' A node counts as online in either of these two states; every other state is drawn
        ' regular.
        If prjnode.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_device_online Or prjnode.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_server_and_device Then
            node.NodeFont = New Font(node.TreeView.Font, FontStyle.Bold)
            connected = True
        Else
            node.NodeFont = New Font(node.TreeView.Font, FontStyle.Regular)
            connected = False
        End If
        'check for connectionstate change
        If connected <> Me.m_Connected Then
            ' A single node going offline must not clear the root's bold state while another node
            ' is still online, so the whole project is scanned before deciding. Example: with two
            ' nodes online, the first going offline finds the second, and the root stays bold.
            If connected = False Then 'The old state was connected, however the current node is disconnected
                For i = 1 To m_PWBO.Project.Collection.Count
                    prjnod = m_PWBO.Project.Collection.Item(i)
                    If prjnod.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_device_online Or prjnod.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_server_and_device Then
                        connected = True
                        Exit For
                    End If
                Next i
            End If
            ' Checked again because the scan may have found another online node.
            If connected <> Me.m_Connected Then
                m_Connected = connected
                If connected = True Then
                    Me.treeProject.Nodes(0).NodeFont = New Font(node.TreeView.Font, FontStyle.Bold)
                Else
                    Me.treeProject.Nodes(0).NodeFont = New Font(node.TreeView.Font, FontStyle.Regular)
                End If
            End If

        End If
        ' Example: a node captioned Sensor that is online to server and device and has unsaved
        ' changes gets the text "[ * ] Sensor #".
        If prjnode.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_server_and_device Then
            Caption = Caption & " #"
        End If
        If prjnode.ChangeState = PACTwareEnumNodeChangeState.PWNodeChange_Changed Then
            Caption = "[ * ] " & Caption
        End If
        ' Only a changed text resorts the siblings, so frequent state events with the same caption
        ' do not trigger a sort. Top-level nodes have no parent and are not resorted.
        bForcesort = (node.Text <> Caption)
        node.Text = Caption
        If bForcesort And node.Parent IsNot Nothing Then
            treeProject.SortChildNodes(node.Parent)
        End If
    End Sub


    ''' <summary>
    ''' Creates the tree node for a kernel project node. A visible node goes under the tree node of
    ''' its nearest visible ancestor, found by following the first parent upward, or under the root
    ''' when no ancestor is visible. Nothing is added when that ancestor's tree node is missing.
    ''' </summary>
    Private Sub AddProjectNode(ByVal id As String, ByVal selectnode As Boolean)
        Try
            TraceIn()

            If m_Disposed = False Then
                Dim imageindex As Long
                Dim i As Integer
                Dim parentid As String = ""
                Dim validadd As Boolean = True
                Dim prjnod As IPACTwareProjectNode
                Dim parentnod As IPACTwareProjectNode
                Dim nod1 As TreeNode
                Dim nod2 As TreeNode
                Dim nod3 As TreeNode
                prjnod = m_PWBO.Project.GetProjectNode(id)
                ' Registered before the Visible test, so hidden nodes still deliver OnVisible when
                ' they are shown later.
                prjnod.AddEventSink(DirectCast(Me, IPACTwareProjectNodeEvents))
                If prjnod.Visible = True Then
                    If prjnod.Parents.Count > 0 Then
                        ' Only the first parent is followed at each level.
                        parentnod = prjnod.Parents.Item(1)
                        Do
                            If parentnod.Visible = True Then
                                parentid = parentnod.id
                                Exit Do
                            ElseIf parentnod.Parents.Count > 0 Then
                                parentnod = parentnod.Parents.Item(1)
                            Else
                                Exit Do
                            End If
                        Loop
                    End If
                    ' With parentid still "", this finds the root through its empty Tag.
                    nod1 = GetNodeById(Nothing, parentid)
                    If nod1 IsNot Nothing Then

                        'Add the close icon to the imagelist if it is available
                        If prjnod.Icon Is Nothing = False Then
                            ' The icon takes the next free image index, which is recorded against
                            ' the node id.
                            Me.imgTree.Images.Add(prjnod.Icon)
                            imageindex = imgTree.Images.Count - 1
                            m_ImageMapCol.Add(imageindex, id, Nothing, Nothing)
                        Else
                            ' Without an icon, the image follows from the protocol counts. None
                            ' required and none supported gives CEMPTY, none required with some
                            ' supported gives CINTERFACE, and some required with none supported
                            ' gives CDEVICE. Some of both keeps the CGATEWAY default; for example,
                            ' an entry requiring 1 protocol and supporting 2 shows the gateway
                            ' image.
                            imageindex = Me.CGATEWAY
                            Select Case prjnod.CatalogueObject.RequiredProtocols.Count
                                Case 0 ' NO Parent
                                    Select Case prjnod.CatalogueObject.SupportedProtocols.Count
                                        Case 0 'No child
                                            imageindex = Me.CEMPTY
                                        Case Else ' Childs
                                            imageindex = Me.CINTERFACE
                                    End Select
                                Case Else ' With parent
                                    Select Case prjnod.CatalogueObject.SupportedProtocols.Count
                                        Case 0
                                            imageindex = Me.CDEVICE
                                    End Select
                            End Select
                        End If

                        With treeProject
                            .SuspendLayout()
                            ' The catalogue name is only a first text; SetNodeCaption replaces it
                            ' with the node's caption right after the node is placed.
                            nod2 = nod1.Nodes.Add(prjnod.CatalogueObject.Name)
                            With nod2
                                .Tag = id
                                .ImageIndex = CInt(imageindex)
                                .SelectedImageIndex = CInt(imageindex)
                            End With
                            SetNodeCaption(nod2, prjnod)
                            ' For this one device object id, the depth of the new node is counted:
                            ' i starts at 1 for the parent and adds 1 per ancestor above it.
                            ' Example: a parent directly under the root gives i = 2, which is
                            ' valid; a parent three levels below the root gives i = 4, which is
                            ' not. The node is added either way; validadd only decides whether it
                            ' is expanded into view and selected.
                            If prjnod.CatalogueObject.DeviceObject.id = "{F458DA44-A6FB-4e01-BF22-996C8918C143}" Then ' A DTM Component
                                i = 1
                                nod3 = nod1
                                Do While nod3.Parent Is Nothing = False
                                    i = i + 1
                                    nod3 = nod3.Parent
                                Loop
                                validadd = (i <= 3)
                            Else
                                validadd = True
                            End If
                            ' Selecting the node also moves the kernel selection, through
                            ' treeProject_AfterSelect.
                            If selectnode = True Then
                                If validadd = True Then
                                    nod1.Expand()
                                    Me.treeProject.SelectedNode = nod2
                                End If
                            End If
                            .ResumeLayout()
                        End With
                    End If
                End If
            End If

            TraceOut(Nothing)
        Catch ex As Exception
            ' Errors are reported rather than rethrown, so one failing node does not stop
            ' RefreshProject's loop.
            ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the tree node with its subtree, then unregisters this control from the kernel's
    ''' project node when the kernel still returns it.
    ''' </summary>
    Private Sub DeleteProjectNode(ByVal id As String)
        Try
            TraceIn()
            If m_Disposed = False Then
                Dim node As TreeNode = GetNodeById(Nothing, id)
                Dim prjnode As IPACTwareProjectNode
                If node Is Nothing = False Then
                    ' Errors from removing the tree node are ignored so the event sink is still
                    ' released.
                    Try
                        node.Remove()
                    Catch
                    End Try
                End If
                prjnode = m_PWBO.Project.GetProjectNode(id)
                If prjnode Is Nothing = False Then
                    prjnode.RemoveEventSink(DirectCast(Me, IPACTwareProjectNodeEvents))
                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Unregisters this control from every node in the kernel's project. It does nothing when the
    ''' root has no children, as right after ClearProject. It needs m_PWBO, so Unload calls it
    ''' before clearing that field.
    ''' </summary>
    Private Sub RemoveProjectNodeEventSinks()
        If m_PWBO Is Nothing Then Exit Sub
        If treeProject.Nodes.Count > 0 AndAlso treeProject.Nodes(0).Nodes.Count > 0 Then
            Dim i As Integer
            Dim prjnod As IPACTwareProjectNode
            For i = 1 To m_PWBO.Project.Collection.Count
                prjnod = m_PWBO.Project.Collection.Item(i)
                prjnod.RemoveEventSink(DirectCast(Me, IPACTwareProjectNodeEvents))
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole tree from the kernel's project. Nodes are added in collection order, and
    ''' AddProjectNode adds a node only when its parent's tree node already exists, so parents must
    ''' precede their children in the collection. Each node is added with selection requested, so
    ''' the last one that qualifies for selection ends up selected.
    ''' </summary>
    Private Sub RefreshProject()
        Dim i As Integer
        Dim cdesc As IPACTwareDescriptor
        Try
            TraceIn()
            If m_Disposed = False Then
                ClearProject()
                For i = 1 To m_PWBO.Project.Collection.Count
                    cdesc = m_PWBO.Project.Collection.Item(i)

                    AddProjectNode(cdesc.id, True)

                Next i
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Empties the tree and the image map, then recreates the root node with the host caption, an
    ''' empty Tag and the root image. Event sinks are released first, while the tree still shows
    ''' whether any project nodes were loaded.
    ''' </summary>
    Private Sub ClearProject()
        Dim node As TreeNode
        Try
            TraceIn()
            If m_Disposed = False Then
                'Clear the treeview
                RemoveProjectNodeEventSinks()

                treeProject.Nodes.Clear()

                'Clear the imagelist 
                While imgTree.Images.Count > Me.CMAXIMAGE
                    ' Removes images from the end, so the fixed images at indices 0 to CMAXIMAGE-1
                    ' stay.
                    imgTree.Images.RemoveAt(imgTree.Images.Count - 1)
                End While
                m_ImageMapCol = New clsCollection

                ' The tree's own font becomes bold while the root gets a regular font;
                ' SetNodeCaption later switches the root to bold when a node comes online.
                treeProject.Font = New Font(Me.treeProject.Font, FontStyle.Bold)
                node = treeProject.Nodes.Add(m_HostPcStr)
                With node
                    .NodeFont = New Font(node.TreeView.Font, FontStyle.Regular)
                    .ImageIndex = Me.CROOT
                    .SelectedImageIndex = Me.CROOT
                    .Tag = ""
                End With
                ' Selecting the root sets the kernel's selected project node to Nothing through
                ' treeProject_AfterSelect.
                treeProject.SelectedNode = node
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)

        End Try
    End Sub

    ''' <summary>
    ''' Called for caption, change-state and online-state events; every detail is read again from
    ''' the node, so one method covers all three.
    ''' </summary>
    Private Sub UpdateProjectNode(ByVal prjnode As IPACTwareProjectNode)
        Try
            TraceIn()
            If Not m_Disposed Then
                Dim node As TreeNode = Me.GetNodeById(Nothing, prjnode.id)
                If node IsNot Nothing Then
                    Me.SetNodeCaption(node, prjnode)
                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSelectCatalogueNode(ByVal node As IPACTwareCatalogueNode) Implements IPACTwareKernelEvents.OnSelectCatalogueNode
        Try
            TraceIn()
            'Don't do a thing 
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the calling thread, unlike the handlers that queue their work with BeginInvoke. A
    ''' Nothing node becomes the empty id, which selects the root.
    ''' </summary>
    Public Sub OnSelectProjectNode(ByVal node As IPACTwareProjectNode) Implements IPACTwareKernelEvents.OnSelectProjectNode
        Try
            TraceIn()
            Dim nodeid As String = ""

            If node IsNot Nothing Then
                nodeid = node.id
            End If
            Me.SelectProjectNode(nodeid)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnSelectClipboardNode(ByVal node As IPACTwareProjectNode) Implements IPACTwareKernelEvents.OnSelectClipboardNode
        Try
            TraceIn()
            'Don't do a thing 
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return m_NameStr
        End Get
    End Property

    Public Sub OnChangeState(ByVal id As String, ByVal state As Boolean) Implements IPACTwareKernelEvents.OnChangeState

    End Sub

    ''' <summary>
    ''' BeginInvoke queues the work on the control's thread and returns at once, so the kernel is
    ''' not blocked and tree nodes are only touched on the thread that owns them. The handlers below
    ''' follow the same pattern.
    ''' </summary>
    Public Sub OnNewProject(ByVal success As Boolean) Implements IPACTwareKernelEvents.OnNewProject
        Try
            TraceIn()
            Me.BeginInvoke(m_ClearProjectDelegate)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnOpenProject(ByVal success As Boolean) Implements IPACTwareKernelEvents.OnOpenProject

    End Sub

    Public Sub OnSaveProject() Implements IPACTwareKernelEvents.OnSaveProject

    End Sub

    Public Sub OnScanDeviceCatalgue(ByVal success As Boolean) Implements IPACTwareKernelEvents.OnScanDeviceCatalgue

    End Sub

    Public Function ScanDeviceCatalogueValid() As Boolean Implements IPACTwareKernelEvents.ScanDeviceCatalogueValid
        Return True
    End Function

    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements IPACTwareProjectEvents.OnMoveProjectNode
        Try
            TraceIn()
            ' The move is applied from the node's current parent in the tree; see MoveProjectNode.
            Me.BeginInvoke(m_MoveProjectNodeDelegate, id, newparentid, oldparentid)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnSaveProjectNode

    End Sub

    Public Sub OnProjectNameChanged(ByVal name As String) Implements IPACTwareProjectEvents.OnProjectNameChanged

    End Sub

    ''' <summary>
    ''' These checks always return True, so this control never blocks the kernel's add, disconnect
    ''' or remove operations.
    ''' </summary>
    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements IPACTwareProjectEvents.AddProjectNodeValid
        Return True
    End Function

    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements IPACTwareProjectEvents.DisconnectNodeValid
        Return True
    End Function

    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnAddProjectNode
        Try
            TraceIn()
            ' True selects the new node, which also makes it the kernel's selected node.
            Me.BeginInvoke(m_AddProjectNodeDelegate, id, True)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnChanged(ByVal changed As Boolean) Implements IPACTwareProjectEvents.OnChanged

    End Sub

    Public Sub OnConnectNode(ByVal id As String) Implements IPACTwareProjectEvents.OnConnectNode

    End Sub

    Public Sub OnDisconnectNode(ByVal id As String) Implements IPACTwareProjectEvents.OnDisconnectNode

    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnDownloadNode

    End Sub

    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnRemoveProjectNode
        Try
            TraceIn()
            ' Removing the tree node and releasing its event sink happen later, on the control's
            ' thread.
            Me.BeginInvoke(m_DeleteProjectNodeDelegate, id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnUploadNode

    End Sub

    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements IPACTwareProjectEvents.RemoveProjectNodeValid
        Return True
    End Function
    ''' <summary>
    ''' Set in Initialise: element k is True when the user role is at least the k-th role level,
    ''' from None at 0 to Administrator at 4. Only element 3, Configure or higher, is read, to allow
    ''' dragging in treeProject_MouseMove.
    ''' </summary>
    Private m_UserFlags(5) As Boolean

#Region " IPACTware control interface "
    ''' <summary>
    ''' Called by the host before Load. It stores the event sink and the source object, takes the
    ''' kernel from the source's UI kernel, loads the display strings and records the user role
    ''' flags. The event sink must also implement the window interface and srcobj must be a
    ''' clsAddin, or the casts throw.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean


        m_PWEvent = eventsink
        m_PWWindow = DirectCast(eventsink, IPACTwareWindow)

        'Retrieve information about the calling program
        m_Source = DirectCast(srcobj, clsAddin)
        m_PWBO = m_Source.PWUiKernel.PACTwareKernel
        m_Language = New clsControlLanguageHelper(m_Source.MainLanguage, DirectCast(Me, Control), Nothing)

        Me.SetLanguage()
        With m_PWBO
            ' The role enumeration is compared by its numeric order, so each higher role also sets
            ' every lower flag.
            m_UserFlags(0) = (.UserRole >= PACTwareEnumUserRole.PWUserRole_None)
            m_UserFlags(1) = (.UserRole >= PACTwareEnumUserRole.PWUserRole_Operator)
            m_UserFlags(2) = (.UserRole >= PACTwareEnumUserRole.PWUserRole_Maintenance)
            m_UserFlags(3) = (.UserRole >= PACTwareEnumUserRole.PWUserRole_Configure)
            m_UserFlags(4) = (.UserRole >= PACTwareEnumUserRole.PWUserRole_Administrator)
        End With

        Return True
    End Function

    ''' <summary>
    ''' Notifies the host first, then releases the node event sinks while the kernel reference is
    ''' still set. Next it removes the action, project and kernel sinks, and finally drops the
    ''' kernel. Returns False when any step throws.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Dim success As Boolean = False
        Try
            TraceIn()

            m_PWEvent.OnUnload()

            'Remove the event sink of the devices
            Me.RemoveProjectNodeEventSinks()

            m_PWEvent = Nothing
            m_PWWindow = Nothing
            m_Source = Nothing

            'Remove the sink from the KernelEvent
            DirectCast(m_PWBO, IPACTwareAction).RemoveEventSink(DirectCast(Me, IPACTwareActionEvents))
            m_PWBO.Project.RemoveEventSink(DirectCast(Me, IPACTwareProjectEvents))
            m_PWBO.RemoveEventSink(DirectCast(Me, IPACTwareKernelEvents))
            m_PWBO = Nothing

            success = True
            TraceOut(Nothing)

        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return success
    End Function

    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            ' The language is held by the source object's language source; this control only
            ' forwards it.
            Return m_Source.MainLanguage.SelectedLCID
        End Get

        Set(ByVal Value As Integer)
            Try
                TraceIn()
                ' Strings are reloaded after the change so the tree shows the new language at
                ' once.
                m_Source.MainLanguage.SetLanguageLcid(Value, False)

                Me.SetLanguage()
                TraceOut(Nothing)
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A hidden node is taken out of the tree by id, with its children moved up to its parent. A
    ''' shown node is rebuilt from the descriptor, which is passed on as the project node.
    ''' </summary>
    Public Sub OnVisible(ByVal descriptor As IPACTwareDescriptor, ByVal visible As Boolean) Implements IPACTwareProjectNodeEvents.OnVisible
        Try
            TraceIn()
            If visible = False Then
                Me.BeginInvoke(m_HideProjectNodeDelegate, descriptor.id)
            Else
                Me.BeginInvoke(m_ShowProjectNodeDelegate, descriptor)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The caption argument is not needed, because UpdateProjectNode reads the current caption from
    ''' the node.
    ''' </summary>
    Public Sub OnCaption(ByVal descriptor As IPACTwareDescriptor, ByVal caption As String) Implements IPACTwareProjectNodeEvents.OnCaption
        Try
            TraceIn()
            Me.BeginInvoke(m_UpdateProjectNodeDelegate, descriptor)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub IPACTwareProjectNodeEvents_OnChangeState(ByVal descriptor As IPACTwareDescriptor, ByVal state As PACTwareEnumNodeChangeState) Implements IPACTwareProjectNodeEvents.OnChangeState
        Try
            TraceIn()
            Me.BeginInvoke(m_UpdateProjectNodeDelegate, descriptor)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnIcon(ByVal descriptor As IPACTwareDescriptor, ByVal icon As System.Drawing.Icon) Implements IPACTwareProjectNodeEvents.OnIcon

    End Sub

    ''' <summary>
    ''' An online state change can alter both this node's font and the root's bold state, and
    ''' SetNodeCaption handles both.
    ''' </summary>
    Public Sub OnOnlineState(ByVal descriptor As IPACTwareDescriptor, ByVal state As PACTwareEnumNodeOnlineState) Implements IPACTwareProjectNodeEvents.OnOnlineState
        Try
            TraceIn()
            Me.BeginInvoke(m_UpdateProjectNodeDelegate, descriptor)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Pushes the tree selection to the kernel. The root's empty Tag maps to no project node.
    ''' </summary>
    Private Sub treeProject_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeProject.AfterSelect
        Try
            TraceIn()
            Dim prjnode As IPACTwareProjectNode = Nothing

            If treeProject.SelectedNode.Tag <> "" Then
                prjnode = m_PWBO.Project.GetProjectNode(treeProject.SelectedNode.Tag)
            End If
            'set the selected kernel project node.
            m_PWBO.SelectedProjectNode = prjnode

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Decides the drop effect. The dragged text is an id that is looked up first in the catalogue
    ''' and, when that throws, in the clipboard. Either way, IsValidParent decides with the
    ''' resulting catalogue entry whether the node under the pointer may take it.
    ''' </summary>
    Private Sub treeProject_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeProject.DragOver
        Try
            TraceIn()
            Dim effect As DragDropEffects
            effect = DragDropEffects.None
            Dim catalogid As String
            Dim catalogobj As IPACTwareCatalogueNode
            Dim treenod As TreeNode
            Dim prjnode As IPACTwareProjectNode
            If e.Data.GetDataPresent(DataFormats.Text) Then
                catalogid = e.Data.GetData(DataFormats.Text)
                'test if it is a catalogue node
                catalogobj = Nothing
                Try
                    catalogobj = m_PWBO.Catalogue.Item(catalogid)
                Catch
                    Try
                        prjnode = m_PWBO.Clipboard.GetProjectNode(catalogid)
                        catalogobj = prjnode.CatalogueObject
                    Catch
                    End Try
                End Try

                If catalogobj Is Nothing = False Then
                    ' Drag coordinates are in screen units, so they are converted to the tree's
                    ' client area before the hit test.
                    treenod = Me.treeProject.GetNodeAt(Me.treeProject.PointToClient(New Point(e.X, e.Y)))

                    If treenod Is Nothing = False Then
                        ' Uses the same test as treeProject_DragDrop, so the cursor only shows
                        ' Move where a drop leads to an add request.
                        If IsValidParent(catalogobj, m_PWBO.Project.GetProjectNode(treenod.Tag)) Then
                            effect = DragDropEffects.Move
                        End If
                    End If
                End If
            End If
            e.Effect = effect
            TraceOut(Nothing)

        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the kernel to add the dropped entry under the node beneath the pointer, with a new id
    ''' from clsGuid. The tree itself only changes when the kernel raises OnAddProjectNode.
    ''' </summary>
    Private Sub treeProject_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeProject.DragDrop
        Try
            TraceIn()
            Dim catalogid As String
            Dim catalogobj As IPACTwareCatalogueNode
            Dim catid As String = ""
            Dim prjid As String = ""
            Dim treenod As TreeNode
            Dim prjnod As IPACTwareProjectNode
            If e.Data.GetDataPresent(DataFormats.Text) Then
                ' The wait cursor is reset both on the normal path and in the Catch block.
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                catalogid = e.Data.GetData(DataFormats.Text)
                'test if it is a catalogue node
                catalogobj = Nothing
                prjnod = Nothing
                Try
                    catalogobj = m_PWBO.Catalogue.Item(catalogid)
                Catch ex As Exception
                    Try
                        prjnod = m_PWBO.Clipboard.GetProjectNode(catalogid)
                        catalogobj = prjnod.CatalogueObject
                        prjid = prjnod.id
                    Catch
                    End Try
                End Try

                If catalogobj Is Nothing = False Then
                    treenod = Me.treeProject.GetNodeAt(Me.treeProject.PointToClient(New Point(e.X, e.Y)))

                    If treenod Is Nothing = False Then
                        If IsValidParent(catalogobj, m_PWBO.Project.GetProjectNode(treenod.Tag)) Then
                            ' A catalogue drop passes the catalogue id in catid with an
                            ' empty prjid. A clipboard drop passes the node id in prjid with
                            ' an empty catid.
                            If prjid = "" Then
                                catid = catalogobj.id
                            End If
                            m_PWBO.Project.AddProjectNode(treenod.Tag, prjid, catid, clsGuid.GetGuid)

                        End If
                    End If
                End If
                Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
            Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' On the Delete key, removes the selected node after a confirmation. Only nodes whose
    ''' catalogue entry supports the edit use case qualify, and online nodes are refused with an
    ''' error message. The tree changes when the kernel raises OnRemoveProjectNode.
    ''' </summary>
    Private Sub treeProject_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeProject.KeyDown
        If e.KeyCode = Keys.Delete Then
            If m_PWBO.SelectedProjectNode IsNot Nothing Then
                If m_PWBO.SelectedProjectNode.CatalogueObject.UseCaseSupported(PACTwareEnumDeviceUseCase.PWUseCase_Edit) = True Then
                    ' A No answer stops here; any other answer continues.
                    If ShowMessage(m_Source.MainLanguage, m_Source.PWUiKernel, 501, PACTwareEnumMessageTypes.PWMsg_Question_Yes_No, 0, m_PWBO.SelectedProjectNode.Caption) = PACTwareEnumMessageReturn.PWMsg_Answer_No Then
                        Exit Sub
                    End If
                    If m_PWBO.SelectedProjectNode.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_device_online Or m_PWBO.SelectedProjectNode.OnlineState = PACTwareEnumNodeOnlineState.PWNodeOnlineState_server_and_device Then
                        ShowMessage(m_Source.MainLanguage, m_Source.PWUiKernel, 502, PACTwareEnumMessageTypes.PWMsg_Error, 0, "")
                        Exit Sub
                    End If
                    m_PWBO.Project.RemoveProjectNode(m_PWBO.SelectedProjectNode.id, clsGuid.GetGuid)
                End If
            End If


        End If

    End Sub

    ''' <summary>
    ''' Area around the last left-button press that the pointer must leave before a drag starts;
    ''' Rectangle.Empty means no drag is pending.
    ''' </summary>
    Private m_DragBox As Rectangle
    Private Sub treeProject_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseDown
        Dim node As TreeNode
        Dim projectnode As IPACTwareProjectNode
        Try
            TraceIn()
            ' The right-clicked node is selected in both the tree and the kernel before the device
            ' menu opens, so the menu acts on that node.
            If e.Button = MouseButtons.Right Then
                node = treeProject.GetNodeAt(New Point(e.X, e.Y))
                'Show the rightclick menu of the treeview
                If node Is Nothing = False Then
                    projectnode = m_PWBO.Project.GetProjectNode(node.Tag)
                    treeProject.SelectedNode = node
                    m_PWBO.SelectedProjectNode = projectnode
                    Me.m_Source.PWUiKernel.ShowDeviceMenu(projectnode)
                End If
            End If
            If e.Button = MouseButtons.Left Then
                ' The box is DragSize in size and centred on the press point. Example: with a 4 by
                ' 4 drag size and a press at (100, 50), it spans from (98, 48) to (102, 52).
                m_DragBox = New Rectangle(New Point(e.X - (SystemInformation.DragSize.Width / 2), e.Y - (SystemInformation.DragSize.Height / 2)), SystemInformation.DragSize)
            Else
                m_DragBox = Rectangle.Empty
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the properties view of the selected node through the UI kernel; nothing happens when
    ''' the kernel returns no project node for the Tag.
    ''' </summary>
    Private Sub treeProject_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeProject.DoubleClick
        Try
            TraceIn()
            Dim treenode As TreeNode
            Dim prjnode As IPACTwareProjectNode
            treenode = treeProject.SelectedNode
            If treenode Is Nothing = False Then
                prjnode = m_PWBO.Project.GetProjectNode(treenode.Tag)
                If prjnode Is Nothing = False Then
                    DirectCast(m_Source.PWUiKernel, IPACTwareUIKernelAction).DoProjectNodeAction(prjnode, PACTwareEnumUserinterfaceType.PWUserInterface_Properties, "")
                End If
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)

        End Try
    End Sub

    ''' <summary>
    ''' A drag starts only for users with the Configure role or higher, with the left button held
    ''' and the pointer outside m_DragBox. The dragged data is the node's Tag, its project-node id,
    ''' which the drop handlers read as text.
    ''' </summary>
    Private Sub treeProject_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseMove
        If m_UserFlags(3) = True Then
            If (e.Button = MouseButtons.Left) Then
                If m_DragBox <> Rectangle.Empty And Not m_DragBox.Contains(e.X, e.Y) Then
                    Dim node As TreeNode = Me.treeProject.GetNodeAt(New Point(e.X, e.Y))
                    If node IsNot Nothing Then
                        ' DoDragDrop does not return until the drag operation ends.
                        Me.treeProject.DoDragDrop(node.Tag, DragDropEffects.Move)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub treeProject_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseUp
        ' Clears the pending drag, so movement after the release cannot start one without a new
        ' press.
        m_DragBox = Rectangle.Empty
    End Sub

    ''' <summary>
    ''' Builds the tree from the current project first, then subscribes to action, project and
    ''' kernel events so that later changes arrive as events. Requires Initialise to have set
    ''' m_PWBO.
    ''' </summary>
    Private Sub ctrlProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TraceIn()
            RefreshProject()
            'Attach an eventsink to the kernal 
            DirectCast(m_PWBO, IPACTwareAction).AddEventSink(DirectCast(Me, IPACTwareActionEvents))
            m_PWBO.Project.AddEventSink(DirectCast(Me, IPACTwareProjectEvents))
            m_PWBO.AddEventSink(DirectCast(Me, IPACTwareKernelEvents))
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        m_Disposed = False

        ' The delegates are created here, before Load subscribes to kernel events, so every
        ' BeginInvoke in the event handlers has a target.
        m_AddProjectNodeDelegate = New AddProjectNodeDelegate(AddressOf AddProjectNode)
        m_ClearProjectDelegate = New ClearProjectDelegate(AddressOf ClearProject)
        m_DeleteProjectNodeDelegate = New DeleteProjectNodeDelegate(AddressOf DeleteProjectNode)
        m_RefreshProjectDelegate = New RefreshProjectDelegate(AddressOf RefreshProject)
        m_UpdateProjectNodeDelegate = New UpdateProjectNodeDelegate(AddressOf UpdateProjectNode)
        m_MoveProjectNodeDelegate = New MoveProjectNodeDelegate(AddressOf MoveProjectNode)
        m_SelectProjectNodeDelegate = New SelectProjectNodeDelegate(AddressOf SelectProjectNode)
        m_HideProjectNodeDelegate = New HideProjectNodeDelegate(AddressOf HideProjectNode)
        m_ShowProjectNodeDelegate = New ShowProjectNodeDelegate(AddressOf ShowProjectNode)

    End Sub

End Class
