''' <summary>
''' A TreeView that sorts the children of one node by their text.
''' </summary>
Public Class ctrlTreeView
	Inherits TreeView

	''' <summary>
	''' Nothing sorts the top-level nodes. The selection is kept.
	''' </summary>
	Public Sub SortChildNodes(ByVal node As TreeNode)
		Dim nodes As TreeNodeCollection
		Dim sorted As New List(Of TreeNode)
		Dim selected As TreeNode = Me.SelectedNode
		If node Is Nothing Then
			nodes = Me.Nodes
		Else
			nodes = node.Nodes
		End If
		For Each child As TreeNode In nodes
			sorted.Add(child)
		Next
		sorted.Sort(Function(a, b) String.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase))
		Me.BeginUpdate()
		nodes.Clear()
		nodes.AddRange(sorted.ToArray)
		Me.SelectedNode = selected
		Me.EndUpdate()
	End Sub
End Class
