''' <summary>
''' Helfer für die Gerätetreiber. Die Treiber sind verwaltete Objekte: sie werden vom Garbage
''' Collector freigegeben und über ihre Referenz verglichen.
''' </summary>
Module modDtmHelper

    Public Sub ReleaseComDtm(ByVal dtm As Object)
        Try
            TraceIn()
            ' Nichts freizugeben: der letzte Verweis auf den Treiber entfällt beim Aufrufer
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
