Option Strict On
Option Explicit On

Public Class clsInifile
    ''' <summary>
    ''' ANSI entry points, so strings are marshalled as ANSI.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
                    ByVal lpApplicationName As String, ByVal lpKeyName As String, _
                    ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
                    ByVal lpApplicationName As String, ByVal lpKeyName As String, _
                    ByVal lpDefault As String, ByVal lpReturnedString As String, _
                    ByVal nSize As Integer, ByVal lpFileName As String) As Integer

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
                ' The key sent is the text "0", and entry receives the whole buffer unparsed,
                ' including the null and the space padding.
                hSection = 0
                GetPrivateProfileString(section, CStr(hSection), defval, SectionBuff, 1024, INIFILE)
                entry = SectionBuff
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
