Imports Microsoft.Win32
Imports PWUtil

''' <summary>
''' Stand-in for the program's installer: writes the registry values the program reads on a fresh
''' machine. Run it with the program's folder as argument (default: the current folder).
''' </summary>
Public Module modSetup

    Private Const CREGPATH As String = "Software\PACTware\PACTware 3.0"
    Private Const CCOMPONENTS As String = "Software\PACTware Edition 2\Components"

    ''' <summary>The users: roles 1 to 4 (Observer to Planning) with no password, Administrator with "admin".</summary>
    Public Const CADMINPASSWORD As String = "admin"

    Public Sub Main(ByVal args() As String)
        Install(If(args.Length > 0, args(0), Environment.CurrentDirectory))
    End Sub

    Public Sub Install(ByVal programpath As String)
        SetValue(CREGPATH, "PATH", System.IO.Path.GetFullPath(programpath).TrimEnd("/"c) & "/")
        SetValue(CREGPATH & "\PWDB", "", "PWDB.clsPWDB")
        SetValue(CREGPATH & "\PWUA", "", "PWUA.clsPWUA")
        SetValue(CREGPATH & "\PWDO\PWIDL", "", "PWDO_PWIDL.clsPWDO")
        For Each addin As String In New String() {"PWPROJECT", "PWCATALOGUE", "PWClipboard", "PWMonitor", "PWErrorMonitor", "PWErrorMsg", "PWHARTScan"}
            SetValue(CREGPATH & "\Addins\" & addin, "", addin & ".clsAddin")
        Next

        ' Slots 0 to 3 are switched on by UserAvail; slot 4 by a non-empty Password4.
        SetValue(CREGPATH & "\Users", "UserAvail", "1111")
        For i As Integer = 0 To 3
            SetValue(CREGPATH & "\Users", "Password" & i, Encrypt(Space(8)))
        Next
        SetValue(CREGPATH & "\Users", "Password4", Encrypt(CADMINPASSWORD))

        ' The stand-in drivers (stubs/PWDrivers): a communication driver whose channels carry
        ' field devices. Interfaces are the protocol ids of PWIDL.INI.
        AddDriver("pw-comm", "PWDrivers.CommDTM", "Kommunikation", 65, 0, &H100)
        AddDriver("pw-channel", "PWDrivers.ChannelDTM", "Kommunikation", 1, &H100, &H200)
        AddDriver("pw-sensor", "PWDrivers.SensorDTM", "Sensor", 83, &H200, -1)
        AddDriver("pw-valve", "PWDrivers.ValveDTM", "Stellglied", 225, &H200, -1)
        SetValue("Software\PACTware Edition 2", "REGISTRYCHANGED", 1)
    End Sub

    Private Sub AddDriver(ByVal name As String, ByVal progid As String, ByVal group As String, ByVal dtmtype As Integer, ByVal parentinterface As Integer, ByVal childinterface As Integer)
        Dim strKey As String = CCOMPONENTS & "\" & name
        SetValue(strKey, "", progid)
        SetValue(strKey, "Vendor", "PW Stand-in")
        SetValue(strKey, "Group", group)
        SetValue(strKey, "Category", 1)
        SetValue(strKey, "DTMFeature", -1)
        SetValue(strKey, "DTMType", dtmtype)
        SetValue(strKey, "ParentInterface", parentinterface)
        If childinterface <> -1 Then SetValue(strKey, "ChildInterface", childinterface)
    End Sub

    ''' <summary>
    ''' Each key is closed after writing, so that Mono stores the value.
    ''' </summary>
    Private Sub SetValue(ByVal keyname As String, ByVal name As String, ByVal value As Object)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(keyname)
            key.SetValue(name, value)
        End Using
    End Sub

End Module
