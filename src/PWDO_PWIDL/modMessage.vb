''' <summary>
''' Messages of the device object. The texts are in the "Errors" section of the language file;
''' the German texts here apply where it has none.
''' </summary>
Module modMessage

    Public Function ShowMessage(ByVal id As Integer, ByVal buttons As PACTwareEnumMessageTypes, ByVal helpid As Long, ByVal fstr As String) As PACTwareEnumMessageReturn
        Dim retVal As PACTwareEnumMessageReturn = PACTwareEnumMessageReturn.Cancel
        Dim strMsg As String
        Try
            TraceIn()
            If id = 1200 Then
                strMsg = "Der Gerätetreiber <%s> konnte nicht angelegt werden!"
            Else
                strMsg = "Soll die Suche nach Gerätetreibern abgebrochen werden?"
            End If
            strMsg = MainLanguage.GetString("Errors", CStr(id), strMsg)
            strMsg = clsStringUtil.FormatString(clsStringUtil.FillString(strMsg, fstr))
            retVal = PWPOUiKernel.ShowMessageBox(Nothing, strMsg, MainLanguage.GetString("frmMessage", "frmMessage", "PACTware"), buttons)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return retVal
    End Function

End Module
