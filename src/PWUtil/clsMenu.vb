' Holds menu items in a VB Collection keyed by each item's descriptor id. Every item must also
' implement IPACTwareDescriptor, or the casts in Add and Remove fail.
Imports PWID

Public Class clsMenu
    Inherits clsPWBase
    Implements IPACTwareMenu

    Private m_Col As Microsoft.VisualBasic.Collection

    Sub Add(ByVal menuitem As IPACTwareMenuItem) Implements IPACTwareMenu.Add
        ' A second item with the same id raises an error from the Collection.
        m_Col.Add(menuitem, CType(menuitem, IPACTwareDescriptor).id)
    End Sub

    Sub Remove(ByVal index As Integer) Implements IPACTwareMenu.Remove
        ' index is 1-based, as in any VB Collection.
        m_Col.Remove(index)
    End Sub

    Sub Remove(ByVal menuitem As IPACTwareMenuItem) Implements IPACTwareMenu.Remove
        m_Col.Remove(CType(menuitem, IPACTwareDescriptor).id)
    End Sub

    Public ReadOnly Property Count() As Long Implements IPACTwareMenu.Count
        Get
            Count = m_Col.Count
        End Get
    End Property

    Function Item(ByVal index As Object) As IPACTwareMenuItem Implements IPACTwareMenu.Item
        Dim menuitem As IPACTwareMenuItem = Nothing
        Try
            ' index may be a 1-based position or an id key. Any failure is reported through
            ' modDebug and returns Nothing.
            menuitem = CType(m_Col.Item(index), IPACTwareMenuItem)
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
        Return menuitem

    End Function

    Sub New()
        MyBase.New()
        m_Col = New Microsoft.VisualBasic.Collection
    End Sub

End Class
