''' <summary>
''' Creates the kernel's sub-objects (database, user authentication, device objects) by name from
''' the registry.
''' </summary>
Friend Module modLoadObject

    ''' <summary>
    ''' The default value of HKLM\Software\PACTware\PACTware 3.0\&lt;key&gt; names the class, e.g. key
    ''' "PWDB" holds "PWDB.clsPWDB". Returns Nothing when the class cannot be created or does not
    ''' implement interfaceName (full name, e.g. "PWID.IPACTwareDatabase").
    ''' </summary>
    Friend Function LoadObject(ByVal key As String, ByVal interfaceName As String) As Object
        Dim objRet As Object = Nothing
        Dim strClass As String
        Try
            TraceIn()
            strClass = CStr(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware\PACTware 3.0", key, "", ""))
            If strClass <> "" Then
                objRet = CreateObject(strClass)
                If objRet.GetType.GetInterface(interfaceName) Is Nothing Then
                    objRet = Nothing
                End If
            End If
            TraceOut()
        Catch ex As Exception
            objRet = Nothing
            ShowExeption(ex)
        End Try
        Return objRet
    End Function

End Module
