' Stores clsDataItem objects (text, numeric id, optional tag) in a WinForms ListBox, and selects
' or reads items by that id instead of by position.
Option Strict On
Option Explicit On
Imports System.Windows.Forms

Public Class clsListBox
    Public Shared Sub AddListItem(ByVal lst As ListBox, ByVal data As String, _
                            ByVal item As Long, Optional ByVal tag As Object = Nothing)
        Dim sitem As clsDataItem

        sitem = New clsDataItem(data, item, tag)
        lst.Items.Add(sitem)
    End Sub

    Public Shared Function SetListItemData(ByVal lst As ListBox, ByVal value As Long, _
                                           Optional ByVal defindex As Long = 0, _
                                           Optional ByVal setflag As Boolean = True) As Long
        Dim i As Long
        Dim sitem As clsDataItem
        Dim selindex As Long

        selindex = defindex
        ' Linear search for the first item whose Id equals value. When none matches, defindex is
        ' used.
        For i = 0 To lst.Items.Count - 1
            sitem = CType(lst.Items(CInt(i)), clsDataItem)
            If sitem.Id = value Then
                selindex = i
                Exit For
            End If
        Next
        If setflag Then
            ' Selection is applied only to a non-empty list. The chosen index is returned even
            ' when setflag is False.
            If lst.Items.Count > 0 Then lst.SelectedIndex = CInt(selindex)
        End If
        Return selindex
    End Function

    Public Shared Function GetListItemData(ByVal lst As ListBox, Optional ByRef tag As Object = Nothing) As Long
        Dim sitem As clsDataItem

        Try
            ' With no selection, sitem.Tag throws on Nothing; an item of another type fails the
            ' cast. Both cases give -1.
            sitem = CType(lst.SelectedItem, clsDataItem)
            tag = sitem.Tag
            GetListItemData = sitem.Id
        Catch ex As Exception
            GetListItemData = -1
        End Try
        Exit Function
    End Function
End Class
