''' <summary>
''' Turns the user administration's numeric message ids into texts and shows them. GetMessage looks
''' each id up in the "Errors" section of MainLanguage, using the decimal id as key and a German
''' fallback; unknown ids get a generic error text with the number appended. ShowMessage fills the
''' "%s" placeholders from the "|"-separated fstr, turns "\n" into line breaks and passes the text,
''' titled from the "frmMessage" entry, to the UI kernel's message box. It returns the box's answer,
''' or Cancel if anything throws.
''' </summary>
Module modMessage

    ''' <summary>
    ''' The ids also serve as keys in the language file, so 1000 is looked up as "1000".
    ''' </summary>
    Public Const MSG_NO_USER As Short = 1000
    Public Const MSG_WRONG_PASSWORD As Short = 1001
    Public Const MSG_PASSWORD_MISMATCH As Short = 1002
    Public Const MSG_NO_WRITE_ACCESS As Short = 1003

    ''' <summary>
    ''' Text from the "Errors" section of the language file; the German texts are the defaults.
    ''' </summary>
    Public Function GetMessage(ByVal id As Short) As String
        Dim strRet As String = ""
        Try
            TraceIn()
            Select Case id
                Case MSG_NO_USER
                    ' Str(1000) returns " 1000" with a leading space for the sign, so LTrim is
                    ' needed to get the key "1000".
                    strRet = MainLanguage.GetString("Errors", LTrim(Str(id)), "Es ist kein Benutzer eingerichtet!")
                Case MSG_WRONG_PASSWORD
                    strRet = MainLanguage.GetString("Errors", LTrim(Str(id)), "Das Passwort ist falsch!")
                Case MSG_PASSWORD_MISMATCH
                    strRet = MainLanguage.GetString("Errors", LTrim(Str(id)), "Das Passwort und die Bestätigung stimmen nicht überein!")
                Case MSG_NO_WRITE_ACCESS
                    strRet = MainLanguage.GetString("Errors", LTrim(Str(id)), "Sie haben kein Recht, in HKEY_LOCAL_MACHINE zu schreiben.\nDie Benutzerverwaltung kann nicht geändert werden.")
                Case Else
                    ' Here Str keeps its leading space, so id 1005 gives the default text followed
                    ' by " 1005".
                    strRet = MainLanguage.GetString("Errors", "Default", "Programmfehler! Fehlernummer") & Str(id)
            End Select
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return strRet
    End Function

    Public Function ShowMessage(ByVal id As Short, Optional ByVal buttons As PWID.PACTwareEnumMessageTypes = PWID.PACTwareEnumMessageTypes.MSG_OK, Optional ByVal helpid As Long = 0, Optional ByVal fstr As String = "") As PWID.PACTwareEnumMessageReturn
        ' Cancel is returned when building or showing the message throws.
        Dim enmRet As PWID.PACTwareEnumMessageReturn = PWID.PACTwareEnumMessageReturn.Cancel
        Dim strText As String
        Try
            TraceIn()
            ' Fill the "%s" placeholders first, then turn "\n" into line breaks
            strText = PWUtil.clsStringUtil.FillString(GetMessage(id), fstr)
            strText = PWUtil.clsStringUtil.FormatString(strText)
            enmRet = PWPOUiKernel.ShowMessageBox(Nothing, strText, MainLanguage.GetString("frmMessage", "frmMessage", "Meldung"), buttons)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return enmRet
    End Function

End Module
