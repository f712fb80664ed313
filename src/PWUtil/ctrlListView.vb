''' <summary>
''' A ListView that sorts its items by the text of one column.
''' </summary>
Public Class ctrlListView
	Inherits ListView

	Private Class clsColumnComparer
		Implements IComparer
		Public Column As Integer
		Public Order As SortOrder
		Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
			' Compares culture-aware and case-insensitively; negating the result for Descending
			' puts "b" before "a".
			Dim intRet As Integer = String.Compare(ColumnText(x), ColumnText(y), StringComparison.CurrentCultureIgnoreCase)
			If Order = SortOrder.Descending Then intRet = -intRet
			Return intRet
		End Function
		Private Function ColumnText(ByVal item As Object) As String
			Dim lvItem As ListViewItem = CType(item, ListViewItem)
			' An item with fewer subitems than Column compares as "", so it comes first in
			' ascending order.
			If Column < lvItem.SubItems.Count Then Return lvItem.SubItems(Column).Text
			Return ""
		End Function
	End Class

	Public Sub Sorter(ByVal column As Integer, ByVal order As SortOrder)
		Dim comparer As New clsColumnComparer
		comparer.Column = column
		comparer.Order = order
		' Assigning a new sorter and then calling Sort re-sorts the items immediately.
		Me.ListViewItemSorter = comparer
		Me.Sort()
	End Sub
End Class
