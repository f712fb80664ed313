' Wraps Microsoft.Win32 registry access behind string paths cleaned by KeyPath. Reads fall back to
' a default, and writes report success as a Boolean instead of throwing. GetSettingExt and
' SaveSettingExt fix the hive to the current user. Where a main section and subsection are given,
' they are joined with "\".
Imports Microsoft.Win32

Public Class clsRegistry
    Public Const REG_READ_ALLOWED As Short = 0
    Public Const REG_WRITE_ALLOWED As Short = 1
    Public Shared Function EnumerateSections(ByVal hKey As RegistryKey, ByRef Section As String) As Microsoft.VisualBasic.Collection
        Dim phKey As RegistryKey
        Dim ex As Exception
        Dim col As Microsoft.VisualBasic.Collection = Nothing
        Dim arr As String()
        Dim x As Integer
        Try
            ' A missing key makes phKey Nothing, so GetSubKeyNames throws and an empty collection
            ' is returned. If hKey itself is Nothing, the throw comes before col is created and
            ' Nothing is returned.
            phKey = hKey.OpenSubKey(KeyPath(Section), False)
            col = New Microsoft.VisualBasic.Collection
            arr = phKey.GetSubKeyNames()
            For x = 0 To UBound(arr)
                col.Add(arr(x))
            Next x
        Catch ex
        End Try

        Return col
    End Function

    Public Shared Function GetSettingExt(ByRef regpath As String, ByRef Section As String, _
                                          ByRef Key As String, ByRef defval As String) _
                                          As String
        '   liest einen Eintrag
        GetSettingExt = GetRegValue(Registry.CurrentUser, regpath, Section, Key, defval)

    End Function
    Public Shared Function SaveSettingExt(ByRef regpath As String, _
                                          ByRef Section As String, _
                                          ByRef Key As String, ByRef setting As String) _
                                          As Boolean
        '   schreibt einen Eintrag
        Return SetRegValue(Registry.CurrentUser, regpath, Section, Key, setting)
    End Function

    Public Shared Function GetRegValue(ByVal hKey As RegistryKey, ByVal mainsection As String, _
                                       ByVal subsection As String, ByVal Key As String, _
                                       ByVal defval As Object) As Object
        Dim ky As RegistryKey
        Dim ex As Exception
        Try
            ' For example, "Software\A\" and "B" join to "Software\A\\B", which KeyPath turns into
            ' "Software\A\B".
            If subsection <> "" Then mainsection = mainsection & "\" & subsection
            ' A missing key leaves ky Nothing. The resulting exception gives defval, as does a
            ' missing value through GetValue.
            ky = hKey.OpenSubKey(KeyPath(mainsection), False)
            GetRegValue = ky.GetValue(Key, defval)
            Exit Function
        Catch ex
            GetRegValue = defval 'Dies ist also der Rückgabewert, wenn ein Fehler aufgetreten ist
        End Try

    End Function
    Public Shared Function SetRegValue(ByVal hKey As RegistryKey, _
                                       ByVal mainsection As String, _
                                       ByVal subsection As String, ByVal Key As String, _
                                       ByVal value As Object) As Boolean
        Dim ky As RegistryKey
        Dim ex As Exception
        Dim ret As Boolean
        Try
            ret = False
            If subsection <> "" Then mainsection = mainsection & "\" & subsection
            ' Opened writable. When missing, the key is created; any failure, such as no write
            ' access, gives False.
            ky = hKey.OpenSubKey(KeyPath(mainsection), True)
            If ky Is Nothing Then
                ky = hKey.CreateSubKey(KeyPath(mainsection))
            End If
            ky.SetValue(Key, value)
            ret = True
        Catch ex
            ret = False
        End Try
        SetRegValue = ret
    End Function
    Public Shared Function GetRegSubKeyNames(ByVal hKey As RegistryKey, _
                                             ByVal key As String) As String()
        Dim regkey As RegistryKey

        regkey = hKey.OpenSubKey(KeyPath(key), False)
        ' A missing key shows a message and returns Nothing.
        If Not IsNothing(regkey) Then
            Return regkey.GetSubKeyNames
        Else
            MsgBox("Registry-Eintrag nicht gefunden")
        End If

    End Function
    Public Shared Function RegActionAllowed(ByVal hKey As RegistryKey, _
                                            ByVal lpszSubKey As String, _
                                            ByVal action As Short) As Boolean
        Dim ky As RegistryKey
        Dim ret As Boolean = False
        Dim ex As Exception

        Try
            ' The result is True whenever OpenSubKey does not throw, including when the key is
            ' missing and Nothing comes back.
            ky = hKey.OpenSubKey(KeyPath(lpszSubKey), action = REG_WRITE_ALLOWED)
            ret = True
        Catch ex
            'nix tun
        End Try


        RegActionAllowed = ret


    End Function
    ''' <summary>
    ''' The registry on this platform does not join key names as Windows does: a doubled or
    ''' trailing separator names another key. Both are dropped here.
    ''' </summary>
    Private Shared Function KeyPath(ByVal section As String) As String
        ' One Replace pass turns "\\\" into "\\", so the loop repeats until no doubled separator
        ' is left: "a\\\b" becomes "a\b".
        While InStr(section, "\\") > 0
            section = Replace(section, "\\", "\")
        End While
        Return section.TrimEnd("\"c)
    End Function
End Class
