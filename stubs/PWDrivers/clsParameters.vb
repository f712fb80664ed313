' Stand-in for the parameter objects of a vendor's driver (COM PACTwareParameter and
' PACTwareParameters): a name/value pair and an ordered collection of them, indexed by name or by
' 1-based position.
Public Class clsParameter
    Implements PACTwareParameter

    Private m_Name As String
    Private m_Value As Object

    Public Sub let_value(ByVal value As Object) Implements _QuaneVelParameter.let_value
        m_Value = value
    End Sub

    Public Property name() As String Implements _QuaneVelParameter.name
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property value() As Object Implements _QuaneVelParameter.value
        Get
            Return m_Value
        End Get
        Set(ByVal Value As Object)
            m_Value = Value
        End Set
    End Property
End Class

Public Class clsParameters
    Implements PACTwareParameters

    Private m_List As New List(Of PACTwareParameter)

    Public Function Add(ByVal name As String, Optional ByRef data As Object = Nothing, Optional ByRef persistent As Boolean = True) As PACTwareParameter Implements _PACTwareParameters.Add
        Dim par As New clsParameter
        par.name = name
        par.value = data
        m_List.Add(par)
        Return par
    End Function

    Public Sub Clear() Implements _PACTwareParameters.Clear
        m_List.Clear()
    End Sub

    ''' <summary>
    ''' A name, or a 1-based position; Nothing when there is no such parameter.
    ''' </summary>
    Public Function Item(ByVal Index As Object) As PACTwareParameter Implements _PACTwareParameters.Item
        If TypeOf Index Is String Then
            Return m_List.Find(Function(par) par.name = CStr(Index))
        End If
        Return m_List(CInt(Index) - 1)
    End Function

    Default Public ReadOnly Property Param(ByVal Index As Object) As PACTwareParameter Implements PACTwareParameters.Item
        Get
            Return Item(Index)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements _PACTwareParameters.GetEnumerator, IEnumerable.GetEnumerator
        Return m_List.GetEnumerator()
    End Function

    Public Sub Remove(ByVal Index As Object) Implements _PACTwareParameters.Remove
        m_List.Remove(Item(Index))
    End Sub
End Class
