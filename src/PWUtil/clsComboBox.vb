''' <summary>
''' Fills a ComboBox with clsDataItem entries, which show their text through ToString and carry a
''' numeric Id. SetComboItemData selects an entry by that Id, and GetComboItemData reads the Id back
''' from the selection.
''' </summary>
Public Class clsComboBox

	Public Shared Sub AddComboItem(ByVal cmb As ComboBox, ByVal data As String, ByVal item As Long)
		cmb.Items.Add(New clsDataItem(data, item))
	End Sub

	Public Shared Function SetComboItemData(ByVal cmb As ComboBox, ByVal value As Long, Optional ByVal defindex As Long = 0, Optional ByVal setflag As Boolean = True) As Long
		Dim i As Long
		Dim itm As clsDataItem
		Dim index As Long = defindex

		' The first match wins, so with Ids 5, 7, 9, a value of 7 selects index 1, and a value of
		' 8 falls back to defindex.
		For i = 0 To cmb.Items.Count - 1
			itm = cmb.Items.Item(i)
			If itm.Id = value Then
				index = i
				Exit For
			End If
		Next
		If setflag Then
			' Setting SelectedIndex on an empty list would throw, so an empty combo is left
			' untouched while defindex is still returned.
			If cmb.Items.Count > 0 Then
				cmb.SelectedIndex = index
			End If
		End If
		Return index
	End Function

	Public Shared Function GetComboItemData(ByRef cmb As ComboBox) As Long
		Dim itm As clsDataItem
		Try
			itm = cmb.SelectedItem
			' With no selection itm is Nothing, this line throws, and -1 is returned.
			Return itm.Id
		Catch ex As Exception
			Return -1
		End Try
	End Function
End Class
