' Two collections each wrap a VB Collection, one holding protocols and one holding project nodes,
' keyed by each item's descriptor id. Add and Remove are Friend, so only this assembly changes the
' contents, while Count and Item are reachable through the interfaces.
Imports PWID

Public Class clsProtocolCollection
    Inherits PWUtil.clsPWBase
    Implements IPACTwareProtocolCollection


    'local variable to hold collection
    Private m_ProtocolCol As New Collection


    Friend Sub Add(ByVal item As IPACTwareProtocol) Implements IPACTwareProtocolCollection.Add
        Dim IPACTDesc As IPACTwareDescriptor
        IPACTDesc = item
        ' A second item with an id already present raises an error, because Collection keys must
        ' be unique.
        m_ProtocolCol.Add(item, IPACTDesc.id, Nothing, Nothing)
    End Sub

    Friend Sub Remove(ByVal item As IPACTwareProtocol) Implements IPACTwareProtocolCollection.Remove
        Dim IPACTDesc As IPACTwareDescriptor
        IPACTDesc = item
        ' Removing an id that is not in the collection raises an error.
        m_ProtocolCol.Remove((IPACTDesc.id))
    End Sub


    Public ReadOnly Property Count() As Integer Implements IPACTwareProtocolCollection.Count
        Get
            Count = m_ProtocolCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' The untyped index can be a string key or a 1-based position, and an unknown value raises an
    ''' error.
    ''' </summary>
    Public Function Item(ByVal index) As IPACTwareProtocol Implements IPACTwareProtocolCollection.Item
        'used when referencing an element in the collection
        Item = m_ProtocolCol.Item(index)
    End Function

End Class
Public Class clsProjectNodeCollection
    Inherits PWUtil.clsPWBase
    Implements IPACTwareProjectNodeCollection

    'local variable to hold collection
    Private m_ProjectNodeCol As New Collection


    Friend Sub Add(ByVal ProjectNode As IPACTwareProjectNode)

        Dim IPACTDesc As IPACTwareDescriptor
        IPACTDesc = ProjectNode
        ' A duplicate id raises an error here as well.
        m_ProjectNodeCol.Add(ProjectNode, IPACTDesc.id)
    End Sub

    Friend Sub Remove(ByVal ProjectNode As IPACTwareProjectNode)
        Dim IPACTDesc As IPACTwareDescriptor
        IPACTDesc = ProjectNode
        m_ProjectNodeCol.Remove((IPACTDesc.id))
    End Sub

    Public ReadOnly Property Count() As Integer Implements IPACTwareProjectNodeCollection.Count
        Get
            Count = m_ProjectNodeCol.Count()
        End Get
    End Property

    Public Function Item(ByVal index) As IPACTwareProjectNode Implements IPACTwareProjectNodeCollection.Item
        Dim i As Long
        Item = Nothing
        If TypeOf index Is System.String Then

            For i = 1 To m_ProjectNodeCol.Count

                ' A linear scan returns the first node whose id equals the string, or Nothing if
                ' none matches.
                If CType(m_ProjectNodeCol.Item(i), PWID.IPACTwareDescriptor).id = index Then
                    Item = CType(m_ProjectNodeCol.Item(i), PWID.IPACTwareProjectNode)
                    Exit For
                End If
            Next
        Else
            ' An out-of-range position returns Nothing instead of raising; with 3 nodes, both 0
            ' and 4 give Nothing.
            If (index > 0 And index <= m_ProjectNodeCol.Count) Then
                Item = CType(m_ProjectNodeCol.Item(index), PWID.IPACTwareProjectNode)
            End If
        End If
    End Function

End Class
