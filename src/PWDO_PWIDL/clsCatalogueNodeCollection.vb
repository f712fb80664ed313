''' <summary>
''' The catalogue nodes found by the scan, in the order of their registry entries.
''' </summary>
Public Class clsCatalogueNodeCollection
    Inherits clsPWBase
    Implements IPACTwareCatalogueNodeCollection

    ''' <summary>
    ''' Nodes are keyed by their descriptor id, so a Collection cannot hold two nodes with the same
    ''' id.
    ''' </summary>
    Private m_CatalogueNodeCol As New Collection

    Friend Sub Add(ByVal node As IPACTwareCatalogueNode)
        Try
            TraceIn()
            ' A second node with an id already present makes Collection.Add throw; ShowExeption
            ' reports it and the first node stays in place.
            m_CatalogueNodeCol.Add(node, CType(node, IPACTwareDescriptor).id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public ReadOnly Property Count() As Integer Implements IPACTwareCatalogueNodeCollection.Count
        Get
            Return m_CatalogueNodeCol.Count
        End Get
    End Property

    Public Function Item(ByVal index As Object) As IPACTwareCatalogueNode Implements IPACTwareCatalogueNodeCollection.Item
        ' Index works as on a Collection: a whole number selects by 1-based position (as the loops
        ' over Count use it), a string selects by descriptor id.
        Return CType(m_CatalogueNodeCol.Item(index), IPACTwareCatalogueNode)
    End Function
End Class
