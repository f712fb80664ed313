' Shows the host kernel's clipboard as a tree and lets the user copy nodes between the project and
' the clipboard. Kernel clipboard events arrive through the project-events interface and are
' posted with BeginInvoke to private handlers, which rebuild or edit the tree on the control's
' thread. Each tree node's Tag holds the kernel node id, and selection, lookup and drag-and-drop
' use it to find kernel nodes. Initialise must run first: it stores the window, language helper
' and kernel, fills the tree, registers as event sink and computes role flags, and Unload reverses
' this. Dropping a project node copies it into the clipboard, and Paste adds the selected
' clipboard node to the project.
Option Explicit On 

Imports PWID
Imports PWUtil

Partial Public Class ctrlClipboard
    Inherits PWUtil.ctrlPWBase
    Implements PWID.IPACTwareProjectEvents


    ''' <summary>
    ''' Indices of the built-in images in imgTree, also used as slots in m_UserFlags. CMAXIMAGE is
    ''' the number of built-in images: AddProjectNode appends node icons at or above it, and
    ''' ClearProject trims back to it.
    ''' </summary>
    Private Const CINTERFACE As Integer = 0
    Private Const CDEVICE As Integer = 1
    Private Const CGATEWAY As Integer = 2
    Private Const CBLOCK As Integer = 3
    Private Const CROOT As Integer = 4
    Private Const CEMPTY As Integer = 5
    Private Const CMAXIMAGE As Integer = 6

    ''' <summary>
    ''' Type codes numbered like the first four image indices, plus group and company.
    ''' </summary>
    Private Const CTYPE_INTERFACE As Integer = 0
    Private Const CTYPE_DEVICE As Integer = 1
    Private Const CTYPE_GATEWAY As Integer = 2
    Private Const CTYPE_BLOCK As Integer = 3
    Private Const CTYPE_GROUP As Integer = 4
    Private Const CTYPE_COMPANY As Integer = 5

    Private m_HostPcStr As String
    Private m_NameStr As String
    Private m_DriverStr As String
    Private m_DeviceStr As String
    Private m_GatewayStr As String
    ''' <summary>
    ''' A VB array bound is the upper index, so this holds CMAXIMAGE + 1 = 7 entries.
    ''' </summary>
    Private m_TypeDescriptionStr(CMAXIMAGE) As String



    '--- Modulweite Deklaration ------------------------------------------------------------
    '-----------------------------------------------------------------------------------------

    Private m_PWWindow As PWID.IPACTwareWindow
    Private m_PWEvent As PWID.IPACTwareControlEvents
    Private m_Source As clsAddin
    Private m_PWBO As PWID.IPACTwareKernel
    ''' <summary>
    ''' Maps a node id, as key, to the index of the icon appended for that node. It is only created
    ''' by ClearProject, so ClearProject must run before AddProjectNode records an icon. Adding the
    ''' same id twice raises an error, which AddProjectNode's handler reports.
    ''' </summary>
    Private m_ImageMapCol As Collection
    Private m_SortedColumn As Object = -1
    Private m_Connected As Boolean
    Private m_Disposed As Boolean
    ''' <summary>
    ''' Bound once in the constructor so the event callbacks can pass them to BeginInvoke and run
    ''' tree edits on the control's thread.
    ''' </summary>
    Private m_AddProjectNodeDelegate As AddProjectNodeDelegate
    Private m_DeleteProjectNodeDelegate As DeleteProjectNodeDelegate
    Private m_ClearProjectDelegate As ClearProjectDelegate
    Private m_RefreshProjectDelegate As RefreshProjectDelegate
    Private m_UpdateProjectNodeDelegate As UpdateProjectNodeDelegate
    Private m_Language As clsControlLanguageHelper
    ''' <summary>
    ''' Area around the last left-button press, sized by the system drag size. It is Empty when no
    ''' drag may start, and MouseMove starts a drag only once the pointer leaves it.
    ''' </summary>
    Private m_DragBox As Rectangle
    ''' <summary>
    ''' Upper bound CMAXIMAGE - 1 gives six slots, 0 to 5. Initialise sets slots 0 to 4 from role
    ''' thresholds, and slot CEMPTY stays False.
    ''' </summary>
    Private m_UserFlags(CMAXIMAGE - 1) As Boolean

    Public Delegate Sub AddProjectNodeDelegate(ByVal id As String)
    Public Delegate Sub ClearProjectDelegate()
    Public Delegate Sub DeleteProjectNodeDelegate(ByVal id As String)
    Public Delegate Sub RefreshProjectDelegate()
    Public Delegate Sub UpdateProjectNodeDelegate(ByVal prjnode As PWID.IPACTwareProjectNode)

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()


        '--- Initialisierung der Modul-Variablen ---------------------------------------

        m_Disposed = False
        ' The delegates exist before Initialise registers the event sink, so OnAddProjectNode and
        ' OnRemoveProjectNode always have something to post.
        m_AddProjectNodeDelegate = New AddProjectNodeDelegate(AddressOf AddProjectNode)
        m_ClearProjectDelegate = New ClearProjectDelegate(AddressOf ClearProject)
        m_DeleteProjectNodeDelegate = New DeleteProjectNodeDelegate(AddressOf DeleteProjectNode)
        m_RefreshProjectDelegate = New RefreshProjectDelegate(AddressOf RefreshProject)
        m_UpdateProjectNodeDelegate = New UpdateProjectNodeDelegate(AddressOf UpdateProjectNode)
    End Sub

    ''' <summary>
    ''' Decides whether the catalogue node may sit under parentnod. With no parent, it may only if
    ''' it requires no protocols. Otherwise it may if any protocol id the parent supports equals any
    ''' id the node requires. The collections are 1-based, and the found check after the inner Exit
    ''' For ends both loops on the first match. Example: parent supports {A, B} and the node
    ''' requires {B}, so the match comes at ip = 2 and the result is True. A node requiring nothing
    ''' under a parent gives False because the inner loop never runs.
    ''' </summary>
    Private Function IsValidParent(ByVal catalognod As PWID.IPACTwareCatalogueNode, ByVal parentnod As PWID.IPACTwareProjectNode) As Object
        Dim ip As Long
        Dim jp As Long
        Dim found As Boolean
        Dim catprotcol As PWID.IPACTwareProtocolCollection
        Dim parprotcol As PWID.IPACTwareProtocolCollection

        found = False
        catprotcol = Nothing
        parprotcol = Nothing
        If parentnod Is Nothing Then
            found = catalognod.RequiredProtocols.Count = 0
            Return found
        Else
            catprotcol = catalognod.RequiredProtocols
            parprotcol = parentnod.CatalogueObject.SupportedProtocols
            found = False
            For ip = 1 To parprotcol.Count
                For jp = 1 To catprotcol.Count
                    If parprotcol.Item(ip).Id = catprotcol.Item(jp).Id Then
                        found = True
                        Exit For
                    End If
                Next
                If found Then
                    Exit For
                End If
            Next
            Return found
        End If
    End Function

    ''' <summary>
    ''' Reloads the localised name returned by IPACTwareInfomation_Name and the host window caption,
    ''' then lets the helper relabel the controls. It needs m_Source, m_PWWindow and m_Language, so
    ''' it can only run after Initialise has set them.
    ''' </summary>
    Private Sub SetLanguage()
        m_NameStr = m_Source.MainLanguage.GetString(TypeName(Me), TypeName(Me), "Clipboard")

        m_PWWindow.Caption = m_Source.MainLanguage.GetString(Me.Name, Me.Name, "Clipboard")

        '--- Update required controls
        '---------------------------------------------------------------------------------
        m_Language.Update()

    End Sub

    ''' <summary>
    ''' Depth-first search for the node whose Tag equals id. Passing Nothing starts at the top-level
    ''' nodes, and the root call compares no Tag itself. Returns the first match in pre-order, or
    ''' Nothing.
    ''' </summary>
    Private Function GetNodeById(ByVal node As TreeNode, ByVal id As String) As TreeNode
        Dim nod1 As TreeNode
        Dim nodes As TreeNodeCollection

        If Not (node Is Nothing) Then
            If node.Tag = id Then
                Return node
            Else
                nodes = node.Nodes
            End If
        Else
            nodes = treeProject.Nodes
        End If

        For Each nod1 In nodes
            node = GetNodeById(nod1, id)
            If Not (node Is Nothing) Then
                Return node
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Both adding and updating set the caption here, so a node looks the same either way.
    ''' </summary>
    Private Sub SetNodeCaption(ByVal node As TreeNode, ByVal prjnode As PWID.IPACTwareProjectNode)
        node.Text = prjnode.Caption
    End Sub

    ''' <summary>
    ''' Adds the clipboard node with this id to the tree. It is reached through
    ''' m_AddProjectNodeDelegate or directly from RefreshProject. Invisible nodes get no tree node.
    ''' </summary>
    Private Sub AddProjectNode(ByVal id As String)
        Dim imageindex As Long
        Dim treenode As TreeNode
        Dim newtreenode As TreeNode
        Dim parentid As String
        Dim node As PWID.IPACTwareProjectNode
        Dim newprjnod As PWID.IPACTwareProjectNode

        Try
            TraceIn()
            If Not m_Disposed Then
                parentid = ""
                newprjnod = m_PWBO.Clipboard.GetProjectNode(id)
                If newprjnod.Visible Then
                    ' Follows first parents upward to the nearest visible ancestor, because hidden
                    ' nodes have no tree node. If there is none, parentid stays "" and the node
                    ' goes to the top level. Only Parents.Item(1) is followed when a node has
                    ' several parents.
                    If newprjnod.Parents.Count > 0 Then
                        node = newprjnod.Parents.Item(1)
                        Do While True
                            If node.Visible Then
                                parentid = node.id
                                Exit Do
                            ElseIf node.Parents.Count > 0 Then
                                node = node.Parents.Item(1)
                            Else
                                Exit Do
                            End If
                        Loop
                    End If

                    ' When the parent has no tree node yet, this returns Nothing and the node is
                    ' placed at the top level instead.
                    treenode = GetNodeById(Nothing, parentid)
                    ' A node's own icon is appended to imgTree, so its index is at or above
                    ' CMAXIMAGE, and the index is recorded under the node's id.
                    If Not newprjnod.Icon Is Nothing Then
                        Me.imgTree.Images.Add(newprjnod.Icon)
                        imageindex = Me.imgTree.Images.Count - 1
                        m_ImageMapCol.Add(imageindex, id, Nothing, Nothing)
                    Else
                        ' Without an icon, the built-in image follows from the protocols. It is
                        ' CEMPTY when the node requires none and supports none, and CINTERFACE
                        ' when it requires none but supports some. It is CDEVICE when it requires
                        ' some but supports none, and CGATEWAY when it both requires and supports
                        ' some. Example: a node needing one protocol and offering none gets index
                        ' 1.
                        imageindex = CGATEWAY
                        If newprjnod.CatalogueObject.RequiredProtocols.Count = 0 Then
                            If newprjnod.CatalogueObject.SupportedProtocols.Count = 0 Then
                                imageindex = CEMPTY
                            Else
                                imageindex = CINTERFACE
                            End If
                        ElseIf newprjnod.CatalogueObject.SupportedProtocols.Count = 0 Then
                            imageindex = CDEVICE
                        End If
                    End If

                    If Not treenode Is Nothing Then
                        ' The text starts as the catalogue name; SetNodeCaption below replaces it
                        ' with the project node caption.
                        newtreenode = treenode.Nodes.Add(newprjnod.CatalogueObject.Name)
                    Else
                        newtreenode = treeProject.Nodes.Add(newprjnod.CatalogueObject.Name)
                    End If


                    With newtreenode
                        .Tag = id
                        .ImageIndex = CInt(imageindex)
                        .SelectedImageIndex = CInt(imageindex)
                    End With

                    SetNodeCaption(newtreenode, newprjnod)

                    ' Expands and re-sorts the parent so the new child is visible and in order.
                    If Not treenode Is Nothing Then
                        treenode.Expand()
                        treeProject.SortChildNodes(treenode)
                    End If
                    ' Selecting the first top-level node can raise AfterSelect, which passes that
                    ' node to the kernel as the selected clipboard node.
                    treeProject.SelectedNode = treeProject.Nodes(0)
                    ' Paste is enabled only for the designer role or higher, the same threshold
                    ' btPaste_Click checks.
                    btPaste.Enabled = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTDesignerRole
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ' ----------------------------------------------------------------------------------------
    Private Sub DeleteProjectNode(ByVal id As String)
        Dim treenode As TreeNode
        Dim nod1 As TreeNode
        Dim found As Boolean

        Try
            TraceIn()
            If Not m_Disposed Then
                found = False

                ' Errors from the removal are ignored, so the Paste state below is still checked.
                treenode = GetNodeById(Nothing, id)
                If Not treenode Is Nothing Then
                    Try
                        treeProject.Nodes.Remove(treenode)
                    Catch
                    End Try
                End If

                ' The loop only tests whether any top-level node remains. With an empty tree Paste
                ' is disabled; otherwise its state is left as it was.
                For Each nod1 In treeProject.Nodes
                    found = True
                    Exit For
                Next
                If Not found Then
                    btPaste.Enabled = False
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ' ----------------------------------------------------------------------------------------
    Private Sub RefreshProject()
        ' Rebuilds the tree from scratch: it clears the tree, the appended images and the id map,
        ' then adds each node of the kernel's 1-based clipboard collection in order. A child that
        ' comes before its parent in the collection lands at the top level, because AddProjectNode
        ' cannot find the parent's tree node yet.
        Dim idx As Integer
        Dim prjcol As PWID.IPACTwareProjectNodeCollection

        Try
            TraceIn()
            If Not m_Disposed Then
                ClearProject()
                prjcol = m_PWBO.Clipboard.Collection
                For idx = 1 To prjcol.Count
                    AddProjectNode(prjcol.Item(idx).id)
                Next
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ' ----------------------------------------------------------------------------------------
    Private Sub ClearProject()

        Try
            TraceIn()
            If Not m_Disposed Then
                treeProject.Nodes.Clear()
                ' Removes only images appended after the built-in ones, so indices 0 to CMAXIMAGE
                ' - 1 stay valid. The id map is reset to match.
                Do While imgTree.Images.Count > CMAXIMAGE
                    imgTree.Images.RemoveAt(imgTree.Images.Count - 1)
                Loop

                m_ImageMapCol = New Collection
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ' ----------------------------------------------------------------------------------------
    Private Sub UpdateProjectNode(ByVal prjnode As PWID.IPACTwareProjectNode)
        ' Changes only the caption; the image and position stay. An id with no tree node is
        ' ignored.
        Dim node As TreeNode

        Try
            TraceIn()
            If Not m_Disposed Then
                node = GetNodeById(Nothing, prjnode.id)
                If Not node Is Nothing Then
                    SetNodeCaption(node, prjnode)
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Fixed identifier by which the host recognises this control type.
    ''' </summary>
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As System.String
        Get
            Return "{9CC55696-5F1F-4144-A5A4-304883C72708}"
        End Get
    End Property

    ''' <summary>
    ''' Holds the value SetLanguage stored; it is Nothing until Initialise has run.
    ''' </summary>
    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As System.String
        Get
            Return m_NameStr
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareInfomation_Icon() As System.Drawing.Icon
        Get
            ' Loads the icon from an embedded resource located relative to this type's namespace,
            ' creating a new Icon on every call.
            Return New Icon(Me.GetType(), "CLIPBOARD.ICO")
        End Get
    End Property

    ''' <summary>
    ''' Accepted but has no effect on the view; only add and remove events change the tree.
    ''' </summary>
    Public Sub OnMoveProjectNode(ByVal id As System.String, ByVal newparentid As System.String, ByVal oldparentid As System.String) Implements PWID.IPACTwareProjectEvents.OnMoveProjectNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSaveProjectNode(ByVal id As System.String, ByVal success As System.Boolean) Implements PWID.IPACTwareProjectEvents.OnSaveProjectNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Overloads Sub OnProjectNameChanged(ByVal name As System.String) Implements PWID.IPACTwareProjectEvents.OnProjectNameChanged
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The validation callbacks approve every request; ret stays False only if tracing throws.
    ''' </summary>
    Public Function AddProjectNodeValid(ByVal refid As System.String, ByVal parentid As System.String, ByVal catalogueid As System.String) As System.Boolean Implements PWID.IPACTwareProjectEvents.AddProjectNodeValid
        Dim ret As Boolean = False

        Try
            TraceIn()
            ret = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return ret
    End Function

    Public Function DisconnectNodeValid(ByVal id As System.String) As System.Boolean Implements PWID.IPACTwareProjectEvents.DisconnectNodeValid
        Dim ret As Boolean = False

        Try
            TraceIn()
            ret = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' The tree change is posted with BeginInvoke, so this returns before the node is added. refid
    ''' is not used.
    ''' </summary>
    Public Sub OnAddProjectNode(ByVal refid As System.String, ByVal id As System.String) Implements PWID.IPACTwareProjectEvents.OnAddProjectNode
        Try
            TraceIn()
            BeginInvoke(m_AddProjectNodeDelegate, New Object() {id})
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnChanged(ByVal changed As Boolean) Implements PWID.IPACTwareProjectEvents.OnChanged
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnConnectNode(ByVal id As System.String) Implements PWID.IPACTwareProjectEvents.OnConnectNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDisconnectNode(ByVal id As System.String) Implements PWID.IPACTwareProjectEvents.OnDisconnectNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnDownloadNode(ByVal id As System.String, ByVal success As System.Boolean) Implements PWID.IPACTwareProjectEvents.OnDownloadNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Posted like the add event; the tree node is removed later on the control's thread.
    ''' </summary>
    Public Sub OnRemoveProjectNode(ByVal refid As System.String, ByVal id As System.String) Implements PWID.IPACTwareProjectEvents.OnRemoveProjectNode
        Try
            TraceIn()
            BeginInvoke(m_DeleteProjectNodeDelegate, New Object() {id})
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnUploadNode(ByVal id As System.String, ByVal success As System.Boolean) Implements PWID.IPACTwareProjectEvents.OnUploadNode
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function RemoveProjectNodeValid(ByVal refid As System.String, ByVal id As System.String) As System.Boolean Implements PWID.IPACTwareProjectEvents.RemoveProjectNodeValid
        Dim ret As Boolean = False

        Try
            TraceIn()
            ret = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Order matters. m_Source and m_PWBO must be set before RefreshProject reads the clipboard.
    ''' The tree is filled before AddEventSink, so events cover only later changes. SetLanguage
    ''' comes last because it needs m_PWWindow and m_Language.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As PWID.IPACTwareControlEvents, ByVal srcobj As PWID.IPACTwareDescriptor, ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        m_PWEvent = eventsink
        m_PWWindow = CType(eventsink, PWID.IPACTwareWindow)
        m_Source = CType(srcobj, clsAddin)
        ' Tells the add-in which window shows the clipboard; Unload resets it to "".
        m_Source.ClipboardWndId = m_PWWindow.id

        m_Language = New clsControlLanguageHelper(m_Source.MainLanguage, Me, Nothing)

        m_PWBO = m_Source.PWPOUiKernel.PACTwareKernel

        RefreshProject()
        m_PWBO.Clipboard.AddEventSink(Me)

        ' Each flag is True when the user role reaches that slot's threshold. In this file only
        ' CBLOCK, for dragging out, and CGATEWAY, for dropping in, are read.
        m_UserFlags(CINTERFACE) = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTUserRole
        m_UserFlags(CDEVICE) = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTOberserverRole
        m_UserFlags(CGATEWAY) = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTDesignerRole
        m_UserFlags(CBLOCK) = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTMaintainerRole
        m_UserFlags(CROOT) = m_PWBO.UserRole >= PWID.PACTwareEnumUserRoleType.PACTAdminRole

        SetLanguage()

        Return True
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        ' Runs first, while m_PWEvent is still set. The references cleared below must come from
        ' Initialise, so this must follow it.
        m_PWEvent.OnUnload()

        m_PWEvent = Nothing
        m_PWWindow = Nothing
        m_Source.ClipboardWndId = ""
        m_Source = Nothing

        m_PWBO.Clipboard.RemoveEventSink(Me)
        m_PWBO = Nothing
        Return True
    End Function

    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            ' Reads the LCID from the shared language object, so the getter needs Initialise to
            ' have set m_Source.
            Return m_Source.MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                TraceIn()
                ' Changes the shared language, then re-localises this control's strings and
                ' controls.
                m_Source.MainLanguage.SetLanguageLcid(Value, False)
                SetLanguage()
                TraceOut()
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property

    Private Sub treeProject_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeProject.KeyDown
        If e.KeyCode = Keys.Delete Then
        End If
    End Sub

    ''' <summary>
    ''' Copies the tree selection to the kernel. A node whose Tag is "" clears the kernel's selected
    ''' clipboard node.
    ''' </summary>
    Private Sub treeProject_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeProject.AfterSelect
        Dim projectnode As PWID.IPACTwareProjectNode

        Try
            TraceIn()
            projectnode = Nothing
            If treeProject.SelectedNode.Tag <> "" Then
                projectnode = m_PWBO.Clipboard.GetProjectNode(CStr(treeProject.SelectedNode.Tag))
            End If
            m_PWBO.SelectedClipboardNode = projectnode
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub


    ''' <summary>
    ''' A drag starts only for users past the CBLOCK threshold, with the left button held, after the
    ''' pointer leaves m_DragBox. The dragged data is the node's id string.
    ''' </summary>
    Private Sub treeProject_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseMove
        Dim treenode As TreeNode

        If m_UserFlags(CBLOCK) Then
            If e.Button = MouseButtons.Left Then
                ' Uses And, so both sides are evaluated. An Empty box blocks the drag, so a press
                ' made with another button never starts one.
                If Not m_DragBox = Rectangle.Empty And Not m_DragBox.Contains(e.X, e.Y) Then
                    treenode = treeProject.GetNodeAt(New Point(e.X, e.Y))
                    If Not treenode Is Nothing Then
                        treeProject.DoDragDrop(treenode.Tag, DragDropEffects.Move)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub treeProject_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseUp
        m_DragBox = Rectangle.Empty
    End Sub

    ''' <summary>
    ''' Selects the node under the pointer for any button, so a right-click also moves the
    ''' selection. Then, for the left button, it centres a box of the system drag size on the point.
    ''' Example: a 4x4 drag size at (100, 50) gives a box at (98, 48) of size 4x4.
    ''' </summary>
    Private Sub treeProject_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeProject.MouseDown
        Dim treenode As TreeNode

        treenode = treeProject.GetNodeAt(New Point(e.X, e.Y))
        If Not treenode Is Nothing Then
            treeProject.SelectedNode = treenode
        End If

        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            m_DragBox = New Rectangle(New Point(CInt(e.X - System.Windows.Forms.SystemInformation.DragSize.Width / 2), _
            CInt(e.Y - System.Windows.Forms.SystemInformation.DragSize.Height / 2)), _
            System.Windows.Forms.SystemInformation.DragSize)
        Else
            m_DragBox = Rectangle.Empty
        End If

    End Sub

    ''' <summary>
    ''' Move is accepted anywhere over the tree; DragDrop decides whether anything happens.
    ''' </summary>
    Private Sub treeProject_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeProject.DragOver
        Try
            TraceIn()
            e.Effect = DragDropEffects.Move
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Copies a dropped project node into the clipboard. It needs the CGATEWAY flag, text data
    ''' holding a node id, a node the kernel project returns for that id, and catalogue support for
    ''' reading project data. Lookup errors are swallowed, so an unknown id does nothing. The tree
    ''' is not edited here.
    ''' </summary>
    Private Sub treeProject_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeProject.DragDrop
        Dim id As String
        Dim catnod As PWID.IPACTwareCatalogueNode
        Dim clpnod As PWID.IPACTwareProjectNode = Nothing

        Try
            TraceIn()
            If m_UserFlags(CGATEWAY) Then
                If e.Data.GetDataPresent(DataFormats.Text) Then
                    id = CStr(e.Data.GetData(DataFormats.Text))
                    catnod = Nothing
                    Try
                        clpnod = m_PWBO.Project.GetProjectNode(id)
                    Catch ex As Exception
                    End Try
                    If Not clpnod Is Nothing Then
                        If clpnod.CatalogueObject.UseCaseSupported(PACTwareEnumDeviceUseCase.PACTProjectDataRead) Then
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                            ' The clipboard is cast to the internal project interface to reach its
                            ' AddProjectNode.
                            CType(m_PWBO.Clipboard, PWID.IPACTwareProjectInt).AddProjectNode(clpnod)
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        End If
                    End If
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
            ' Resets the cursor so an error does not leave the wait cursor showing.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Handles both the Paste button and a double-click on the tree. It adds the kernel's selected
    ''' clipboard node to the project under the selected project node, or with "" as parent id when
    ''' none is selected. A newly generated GUID is passed as the fourth argument.
    ''' </summary>
    Private Sub btPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btPaste.Click, treeProject.DoubleClick
        Dim projectnodeid As String

        Try
            TraceIn()
            If m_PWBO.UserRole < PWID.PACTwareEnumUserRoleType.PACTDesignerRole Then
                Exit Sub
            End If
            If Not m_PWBO.SelectedClipboardNode Is Nothing Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                If m_PWBO.SelectedProjectNode Is Nothing Then
                    projectnodeid = ""
                Else
                    projectnodeid = m_PWBO.SelectedProjectNode.id
                End If
                m_PWBO.Project.AddProjectNode(projectnodeid, m_PWBO.SelectedClipboardNode.id, "", PWUtil.clsGuid.GetGuid())
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

End Class
