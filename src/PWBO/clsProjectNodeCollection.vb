' Keeps project nodes in a collection keyed by each node's descriptor id. Adding and removing are
' limited to this assembly, while lookup by id string or by 1-based position is exposed through
' the project node collection interface.
Option Explicit On

Public Class clsProjectNodeCollection
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareProjectNodeCollection

    Private m_ProjectNodeCol As PWUtil.clsCollection

    Public Sub New()
        MyBase.New()
        m_ProjectNodeCol = New PWUtil.clsCollection
    End Sub

    Friend Sub Add(ByVal ProjectNode As PWID.IPACTwareProjectNode)

        Dim node_desc As PWID.IPACTwareDescriptor

        ' The assignment requires every node to also implement IPACTwareDescriptor. Its id becomes
        ' the key, so Remove must be given a node with the same id.
        node_desc = ProjectNode
        m_ProjectNodeCol.Add(ProjectNode, node_desc.id, Nothing, Nothing)

    End Sub

    Friend Sub Remove(ByVal ProjectNode As PWID.IPACTwareProjectNode)

        Dim node_desc As PWID.IPACTwareDescriptor

        node_desc = ProjectNode
        m_ProjectNodeCol.Remove(node_desc.id)

    End Sub

    ' MUSS NUR REIN WEIL COLLECTION DIE FALSCHEN PROPERTIES ODER INTERFACES BENUTZT
    Public ReadOnly Property Count() As Integer Implements PWID.IPACTwareProjectNodeCollection.Count
        Get
            Return CInt(m_ProjectNodeCol.Count)
        End Get
    End Property

    Public Function Item(ByVal index As Object) As PWID.IPACTwareProjectNode Implements PWID.IPACTwareProjectNodeCollection.Item
        ' Daten beschaffen
        Dim lindex As Long
        Dim retval As PWID.IPACTwareProjectNode
        retval = Nothing

        ' A String is matched against each node's id in order; the first match is returned, and no
        ' match returns Nothing.
        If TypeOf (index) Is String Then
            For lindex = 1 To m_ProjectNodeCol.Count
                If (CType(m_ProjectNodeCol.Item(lindex, Nothing), PWID.IPACTwareDescriptor).id = index) Then
                    retval = CType(m_ProjectNodeCol.Item(lindex, Nothing), PWID.IPACTwareProjectNode)
                    Exit For
                End If
            Next
        Else
            ' Any other index is taken as a 1-based position; with 3 nodes, an index of 0 or 4
            ' returns Nothing instead of raising.
            If (index > 0) And (index <= m_ProjectNodeCol.Count) Then
                retval = CType(m_ProjectNodeCol.Item(index, Nothing), PWID.IPACTwareProjectNode)
            End If
        End If
        Return retval

    End Function

End Class
