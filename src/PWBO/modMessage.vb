''' <summary>
''' The kernel's messages (200-218). Each text is looked up under [Errors] &lt;id&gt; of the language
''' file; the German text below is the default. "%s" is filled from fstr, "\n" is a line break.
''' </summary>
Friend Module modMessage

    ''' <summary>
    ''' Shows message id through the UI kernel and returns the button the user pressed. An unknown
    ''' id shows "Programmfehler! Fehlernummer" and the number.
    ''' </summary>
    Public Function ShowMessage(ByVal id As Integer, ByVal buttons As PWID.PACTwareEnumMessageTypes, ByVal helpid As Long, ByVal fstr As String) As PWID.PACTwareEnumMessageReturn
        Dim strText As String
        Try
            TraceIn()
            Select Case id
                Case 200
                    strText = "Der Gerätetreiber <%s> konnte nicht aus dem Projekt entfernt werden.\nTrotzdem fortfahren?"
                Case 201
                    strText = "Der Gerätetreiber <%s> konnte nicht in das Projekt eingefügt werden!"
                Case 203
                    strText = "Der Gerätetreiber konnte nicht gelöscht werden!"
                Case 205
                    strText = "Der Gerätetreiber <%s> ist nicht mit dem Gerät verbunden.\nSoll die Verbindung aufgebaut werden?"
                Case 206
                    strText = "Soll der Download abgebrochen werden?"
                Case 207
                    strText = "Soll das Löschen der Gerätetreiber abgebrochen werden?"
                Case 208
                    strText = "Es ist kein Geräteobjekt installiert!\nGeräte können nicht bearbeitet werden."
                Case 212
                    strText = "Der Gerätekatalog kann nur bei einem leeren Projekt aktualisiert werden!"
                Case 214
                    strText = "Soll der Upload abgebrochen werden?"
                Case 216
                    strText = "Die Katalogdatei PACTWARE.CAT kann nicht geschrieben werden!\nDer Gerätekatalog wird nicht aktualisiert."
                Case PWID.PACTwareEnumMessageIds.PACTwareMsgDisconnectionStopped
                    strText = "Soll das Trennen der Verbindung abgebrochen werden?"
                Case PWID.PACTwareEnumMessageIds.PACTwareMsgConnectionStopped
                    strText = "Soll der Verbindungsaufbau abgebrochen werden?"
                Case Else
                    strText = MainLanguage.GetString("Errors", "Default", "Programmfehler! Fehlernummer") & Str(id)
            End Select
            strText = MainLanguage.GetString("Errors", CStr(id), strText)

            ' Placeholders are filled before FormatString runs over the whole text.
            strText = PWUtil.clsStringUtil.FormatString(PWUtil.clsStringUtil.FillString(strText, fstr))
            ShowMessage = PWPOUiKernel.ShowMessageBox(Nothing, strText, MainLanguage.GetString("frmMessage", "frmMessage", "PACTware"), buttons)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

End Module
