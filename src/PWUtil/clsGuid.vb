''' <summary>
''' Returns a new random GUID as upper-case text inside braces.
''' </summary>
Public Class clsGuid
    Public Shared Function GetGuid() As String
        GetGuid = "{" & UCase(Guid.NewGuid().ToString()) & "}"
    End Function
End Class
