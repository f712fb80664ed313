''' <summary>
''' Messages of the project tree. The text is looked up under "Errors" with the id as key; "%s" in it
''' is filled from fstr ("|"-separated) and "\n" becomes a line break.
''' </summary>
Module modMessage

    Public Function ShowMessage(ByVal lang As clsLanguage, ByVal uikernel As IPACTwareUIKernel, ByVal id As Integer, ByVal buttons As PACTwareEnumMessageTypes, ByVal helpid As Integer, ByVal fstr As String) As PACTwareEnumMessageReturn
        Dim strText As String = ""
        Dim lngRet As PACTwareEnumMessageReturn = 0
        Try
            TraceIn()
            Select Case id
                Case 501
                    'Confirm delete
                    strText = "Soll das Gerät <%s> aus dem Projekt gelöscht werden?"
                Case 502
                    'Device is online
                    strText = "Das Gerät ist online und kann nicht gelöscht werden.\nTrennen Sie zuerst die Verbindung."
            End Select
            strText = lang.GetString("Errors", CStr(id), strText)
            strText = clsStringUtil.FormatString(clsStringUtil.FillString(strText, fstr))
            lngRet = uikernel.ShowMessageBox(Nothing, strText, lang.GetString("frmMessage", "frmMessage", "Meldung"), buttons)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return lngRet
    End Function

End Module
