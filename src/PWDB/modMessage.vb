''' <summary>
''' Message texts and their display by number. GetMessage first looks up the localized text in the
''' "Errors" section and falls back to built-in German defaults. ShowMessage fills placeholders,
''' formats the text and shows it in a message box.
''' </summary>
Module modMessage

    Public NoWarningCol As New Collection

    Public Const MSG_INV_FILE_VERSION As Short = 700
    Public Const MSG_INV_PW24_FILE As Short = 701
    Public Const MSG_FILE_LOADERR As Short = 702
    Public Const MSG_PROJECT_NOT_SAVED As Short = 703
    Public Const MSG_OVERWRITE_EXISTING_NOT_ALLOWED As Short = 704

    Public Const ERR_FILE_LOAD_DTM As Short = 705
    Public Const MSG_FILESAVE_ERR As Short = 706

    Public Sub PrintLangFile()
        ' Each id from 1 to 2000 with a text is requested once with that text as the default.
        For i As Short = 1 To 2000
            Dim msg As String = GetMessage(i)
            If msg <> "" Then
                MainLanguage.GetString("Errors", LTrim(Str(i)), msg)
            End If
        Next
    End Sub

    Public Function GetMessage(ByRef id As Short) As String
        ' Str puts a leading space before positive numbers; LTrim removes it, so the key for 706
        ' is "706".
        GetMessage = MainLanguage.GetString("Errors", LTrim(Str(id)), "")

        ' Built-in texts apply only when the language has no entry; ids without a case stay "".
        If GetMessage = "" Then
            Select Case id
                Case MSG_INV_FILE_VERSION
                    GetMessage = "Die Datendatei wurde mit einer alten Version von PACTware erstellt.\n" & _
                                    "Sie kann mit dieser Version des Programms nicht geladen werden!"

                Case MSG_INV_PW24_FILE
                    GetMessage = "Die Datendatei wurde mit einer nicht unterstützten Version von PACTware 2.4 erstellt.\n" & _
                                    "Um das Projekt zu importieren, speichern Sie es nochmals mit einer neuen Version von PACTware 2.4."

                Case MSG_FILE_LOADERR
                    GetMessage = "Die Projektdatei <%s> konnte nicht geladen werden." & _
                                  "\n\n" & _
                                  "Fehler: %s"

                Case MSG_PROJECT_NOT_SAVED
                    GetMessage = "Das Projekt wurde noch nicht gespeichert oder die Projektdatei konnte nicht gefunden werden." & _
                                  "\n" & _
                                  "Sie müssen das vollständige Projekt einmal speichern, bevor Sie diese Funktion aufrufen können."

                Case MSG_OVERWRITE_EXISTING_NOT_ALLOWED
                    GetMessage = "Mit dieser Benutzerrolle dürfen Sie bestehende Dateien nicht überschreiben!"

                Case ERR_FILE_LOAD_DTM
                    GetMessage = "Der Gerätetreiber <%s> konnte nicht geladen werden!"

                Case MSG_FILESAVE_ERR
                    ' The literal \n and %s are left for ShowMessage's FillString and FormatString
                    ' calls.
                    GetMessage = "Beim Schreiben der Datendatei ist ein Fehler aufgetreten:\n\n" & _
                               "%s"

            End Select
        End If

    End Function

    Public Function ShowMessage(ByRef id As Short, Optional ByRef buttons As PWID.PACTwareEnumMessageTypes = PWID.PACTwareEnumMessageTypes.MSG_OK, Optional ByRef helpid As Long = 0, Optional ByRef fstr As String = "") As PWID.PACTwareEnumMessageReturn
        Dim dlgtitle As String = MainLanguage.GetString("frmMessage", "frmMessage", "PACTware")

        Dim ret As String = GetMessage(id)
        ' Unknown id: default text plus the number; Str's leading space separates them, e.g. "...
        ' Fehlernummer 999".
        If ret = "" Then
            ret = MainLanguage.GetString("Errors", "Default", "Programmfehler! Fehlernummer")
            ret = ret & Str(id)
        End If

        ret = PWUtil.clsStringUtil.FillString(ret, fstr)
        ret = PWUtil.clsStringUtil.FormatString(ret)
        ' Returns the button the user pressed; no owner window is passed.
        ShowMessage = PWPOUiKernel.ShowMessageBox(Nothing, ret, dlgtitle, buttons)

    End Function

End Module
