' Stand-in for the child-driver collection of a vendor's driver (COM PACTwareConfigDTMs):
' 1-based positions; Remove takes a position or a driver and ignores one that is not there.
Public Class clsDtmCollection
    Implements PACTwareConfigDTMs

    Private m_List As New List(Of PACTwareConfigDTM)

    Public Sub Add(ByVal data As PACTwareConfigDTM) Implements _QuaneVelConfigDTMs.Add
        m_List.Add(data)
    End Sub

    Public Function Item(ByVal Index As Object) As PACTwareConfigDTM Implements _QuaneVelConfigDTMs.Item
        Return m_List(CInt(Index) - 1)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements _QuaneVelConfigDTMs.GetEnumerator, IEnumerable.GetEnumerator
        Return m_List.ToArray().GetEnumerator()
    End Function

    Public Sub Remove(ByVal Index As Object) Implements _QuaneVelConfigDTMs.Remove
        If TypeOf Index Is PACTwareConfigDTM Then
            m_List.Remove(CType(Index, PACTwareConfigDTM))
        ElseIf CInt(Index) >= 1 And CInt(Index) <= m_List.Count Then
            m_List.RemoveAt(CInt(Index) - 1)
        End If
    End Sub

    Public ReadOnly Property Count() As Integer Implements _QuaneVelConfigDTMs.Count
        Get
            Return m_List.Count
        End Get
    End Property
End Class
