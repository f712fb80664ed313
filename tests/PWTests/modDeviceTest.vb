Imports System.Reflection

''' <summary>
''' What the device tests share: the views opened through the View menu, catalogue entries and
''' project nodes found by their captions, and gestures Mono cannot make (a drop, a key, a double
''' click) raised on the control so that its own handlers run.
''' </summary>
Public Module modDeviceTest

    ''' <summary>
    ''' The views update through BeginInvoke; this lets those calls run.
    ''' </summary>
    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' Opens the view through the View menu and returns its control named name; the view's window
    ''' is brought to the front so that its nodes have their places on the screen.
    ''' </summary>
    Public Function ViewControl(Of T As Control)(ByVal main As Form, ByVal entry As String, ByVal view As String, ByVal name As String) As T
        ClickMenu(main, "Ansicht", entry)
        For Each ctl As Control In main.Controls.Find(name, True)
            If ctl.Parent.GetType.Name = view OrElse ctl.Parent.Parent.GetType.Name = view Then
                Front(ctl)
                Return CType(ctl, T)
            End If
        Next
        Throw New ArgumentException(view & "." & name)
    End Function

    ''' <summary>
    ''' Brings the child window of the view holding ctl to the front.
    ''' </summary>
    Public Sub Front(ByVal ctl As Control)
        ctl.FindForm.Activate()
    End Sub

    Public Function ProjectTree(ByVal main As Form) As TreeView
        Return ViewControl(Of TreeView)(main, "Projekt", "ctrlProject", "treeProject")
    End Function

    Public Function ClipboardTree(ByVal main As Form) As TreeView
        Return ViewControl(Of TreeView)(main, "Clipboard", "ctrlClipboard", "treeProject")
    End Function

    Public Function CatalogueList(ByVal main As Form) As ListView
        Return ViewControl(Of ListView)(main, "Gerätekatalog", "ctrlDeviceCatalogue", "lsvModule")
    End Function

    ''' <summary>
    ''' Selects the catalogue entry with this caption; the view makes it the kernel's selection.
    ''' </summary>
    Public Function SelectEntry(ByVal lsv As ListView, ByVal caption As String) As IPACTwareCatalogueNode
        For Each itm As ListViewItem In lsv.Items
            If itm.Text = caption Then
                itm.Selected = True
                Return CType(itm.Tag, IPACTwareCatalogueNode)
            End If
        Next
        Throw New ArgumentException(caption)
    End Function

    ''' <summary>
    ''' The tree node showing the project node with this id ("" is the host PC).
    ''' </summary>
    Public Function TreeNodeOf(ByVal tree As TreeView, ByVal id As String) As TreeNode
        Return TreeNodes(tree).Find(Function(n) CStr(n.Tag) = id)
    End Function

    ''' <summary>
    ''' The tree's nodes, each before its children.
    ''' </summary>
    Public Function TreeNodes(ByVal tree As TreeView) As List(Of TreeNode)
        Dim col As New List(Of TreeNode)
        AddTreeNodes(tree.Nodes, col)
        Return col
    End Function

    Private Sub AddTreeNodes(ByVal nodes As TreeNodeCollection, ByVal col As List(Of TreeNode))
        For Each n As TreeNode In nodes
            col.Add(n)
            AddTreeNodes(n.Nodes, col)
        Next
    End Sub

    ''' <summary>
    ''' The tree as text, one line a node, indented by depth: "HOST PC", "  pw-comm", ...
    ''' </summary>
    Public Function TreeText(ByVal tree As TreeView) As String
        Return String.Join("|", TreeNodes(tree).ConvertAll(Function(n) Space(2 * n.Level) & n.Text))
    End Function

    ''' <summary>
    ''' The project's nodes with this caption, in the order they were added.
    ''' </summary>
    Public Function NodesOf(ByVal main As TestMain, ByVal caption As String) As List(Of IPACTwareProjectNode)
        Dim col As New List(Of IPACTwareProjectNode)
        For i As Integer = 1 To main.Kernel.Project.Collection.Count
            If main.Kernel.Project.Collection.Item(i).Caption = caption Then col.Add(main.Kernel.Project.Collection.Item(i))
        Next
        Return col
    End Function

    ''' <summary>
    ''' Selects the tree node of this project node (Nothing: the host PC); the view makes it the
    ''' kernel's selection.
    ''' </summary>
    Public Sub SelectNode(ByVal tree As TreeView, ByVal node As IPACTwareDescriptor)
        Pump()
        tree.SelectedNode = TreeNodeOf(tree, If(node Is Nothing, "", node.id))
    End Sub

    ''' <summary>
    ''' The catalogue view's Add entry for the entry caption, with the tree node of parent selected
    ''' (Nothing: the host PC).
    ''' </summary>
    Public Sub AddEntry(ByVal lsv As ListView, ByVal tree As TreeView, ByVal parent As IPACTwareDescriptor, ByVal caption As String)
        SelectNode(tree, parent)
        SelectEntry(lsv, caption)
        lsv.ContextMenu.MenuItems(1).PerformClick()
        Pump()
    End Sub

    ''' <summary>
    ''' Raises the control's protected On... method, so its handlers run as for the gesture.
    ''' </summary>
    Public Sub Raise(ByVal ctl As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, New Object() {e})
        Pump()
    End Sub

    ''' <summary>
    ''' Drops text (an id, as the drag sources send it) on the tree node of the project node
    ''' target (Nothing: the host PC, or no node).
    ''' </summary>
    Public Sub Drop(ByVal tree As TreeView, ByVal target As IPACTwareDescriptor, ByVal text As String)
        Front(tree)
        Dim nod As TreeNode = TreeNodeOf(tree, If(target Is Nothing, "", target.id))
        Dim rct As Drawing.Rectangle = If(nod Is Nothing, Drawing.Rectangle.Empty, nod.Bounds)
        Dim pt As Drawing.Point = tree.PointToScreen(New Drawing.Point(rct.X + 2, rct.Y + rct.Height \ 2))
        Raise(tree, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Text, text), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.None))
    End Sub

End Module
