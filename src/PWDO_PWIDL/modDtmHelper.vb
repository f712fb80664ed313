''' <summary>
''' Helpers for the device drivers. The drivers are managed objects: the garbage collector frees
''' them, and they are compared by reference.
''' </summary>
Module modDtmHelper

    Public Sub ReleaseComDtm(ByVal dtm As Object)
        Try
            TraceIn()
            ' Nothing to free: the caller drops the last reference to the driver
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function IsCOMEqual(ByVal dtm1 As Object, ByVal dtm2 As Object) As Boolean
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            blnRet = dtm1 Is dtm2
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

End Module
