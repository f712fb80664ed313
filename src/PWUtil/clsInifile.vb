Option Strict On
Option Explicit On

Public Class clsInifile
    ''' <summary>
    ''' Managed counterparts of the INI functions of kernel32, which this platform lacks. Sections
    ''' and keys are matched without regard to case; lpReturnedString receives the value (or
    ''' lpDefault) cut to nSize - 1 characters and ended by a null.
    ''' </summary>
    Public Shared Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, _
                    ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As New List(Of String)
        Dim i As Integer = FindKey(lpApplicationName, lpKeyName, lpFileName, lines)
        If i = -1 Then
            lines.Add("[" & lpApplicationName & "]")
            lines.Add(lpKeyName & "=" & lpString)
        ElseIf i < 0 Then
            lines.Insert(-i - 2, lpKeyName & "=" & lpString)
        Else
            lines(i) = lpKeyName & "=" & lpString
        End If
        System.IO.File.WriteAllLines(lpFileName, lines.ToArray, System.Text.Encoding.Default)
        Return 1
    End Function

    Public Shared Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, _
                    ByVal lpDefault As String, ByRef lpReturnedString As String, _
                    ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lines As New List(Of String)
        Dim value As String = lpDefault
        Dim keys As New List(Of String)
        Dim i As Integer = FindKey(lpApplicationName, lpKeyName, lpFileName, lines, keys)
        If lpKeyName Is Nothing Then
            ' Without a key the section's key names are listed, each ended by a null.
            value = ""
            For Each name As String In keys
                value = value & name & Chr(0)
            Next
        ElseIf i >= 0 Then
            value = Trim(Mid(lines(i), InStr(lines(i), "=") + 1))
        End If
        value = Left(value, nSize - 1)
        lpReturnedString = value & Chr(0)
        Return Len(value)
    End Function

    ''' <summary>
    ''' Reads the file into lines and returns the index of the key's line; else -1 where the section
    ''' is missing, or -(n + 2) where the key is missing and a new key line belongs at index n.
    ''' keys, where given, receives the names of the section's keys passed before that.
    ''' </summary>
    Private Shared Function FindKey(ByVal section As String, ByVal key As String, ByVal file As String, ByVal lines As List(Of String), Optional ByVal keys As List(Of String) = Nothing) As Integer
        Dim intRet As Integer = -1
        Dim inSection As Boolean = False
        Dim line As String
        If System.IO.File.Exists(file) Then
            lines.AddRange(System.IO.File.ReadAllLines(file, System.Text.Encoding.Default))
        End If
        For i As Integer = 0 To lines.Count - 1
            line = Trim(lines(i))
            If line.StartsWith("[") Then
                If inSection Then Return intRet
                inSection = (String.Compare(line, "[" & section & "]", True) = 0)
                If inSection Then intRet = -(i + 1) - 2
            ElseIf inSection And InStr(line, "=") > 0 Then
                If String.Compare(Trim(Left(line, InStr(line, "=") - 1)), key, True) = 0 Then Return i
                If Not keys Is Nothing Then keys.Add(Trim(Left(line, InStr(line, "=") - 1)))
                intRet = -(i + 1) - 2
            End If
        Next
        Return intRet
    End Function

    ''' <summary>
    ''' The API result is ignored, so True only means the call did not throw.
    ''' </summary>
    Public Shared Function SaveSettingIni(ByRef INIFILE As String, ByRef section As String, ByRef key As String, ByRef setting As String) As Boolean
        Try
            WritePrivateProfileString(section, key, setting, INIFILE)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub GetIniString(ByRef INIFILE As String, _
                                   ByRef section As String, _
                                   ByRef setting As String, _
                                   ByRef defval As String, _
                                   ByRef entry As String)
        Dim SectionBuff As String
        Dim hSection As Integer
        Try
            ' The API is told 1024 characters including the terminating null, so a value is cut to
            ' 1023 characters.
            SectionBuff = Space(1025)
            If setting <> "" Then
                GetPrivateProfileString(section, setting, _
                                        defval, SectionBuff, 1024, INIFILE)
                ' The found or default value is copied up to the first null. An empty value gives
                ' "".
                If Mid$(SectionBuff, 1, 1) <> Chr(0) Then
                    entry = Mid$(SectionBuff, 1, InStr(SectionBuff, Chr(0)) - 1)
                Else
                    entry = ""
                End If
            Else 'Alle Eintraege abfragen
                ' No key is sent, so entry receives the section's key names, each ended by a null.
                hSection = GetPrivateProfileString(section, vbNullString, defval, SectionBuff, 1024, INIFILE)
                entry = Left(SectionBuff, hSection)
            End If
        Catch ex As Exception
        End Try

    End Sub

    Public Shared Function GetSettingIni(ByRef file As String, ByRef section As String, _
                                         ByRef iniKey As String, ByRef defval As String) As String
        ' If the read throws, entry is never assigned and Nothing is returned.
        Dim entry As String
        Call GetIniString(file, section, iniKey, defval, entry)
        GetSettingIni = entry
    End Function

End Class
