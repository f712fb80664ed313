Imports Microsoft.Win32
Imports PWUtil

''' <summary>
''' Stand-in for the program's installer: writes the registry values the program reads on a fresh
''' machine. Run it with the program's folder as argument (default: the current folder).
''' </summary>
Public Module modSetup

    Private Const CREGPATH As String = "Software\PACTware\PACTware 3.0\"

    ''' <summary>The users: roles 1 to 4 (Observer to Planning) with no password, Administrator with "admin".</summary>
    Public Const CADMINPASSWORD As String = "admin"

    Public Sub Main(ByVal args() As String)
        Install(If(args.Length > 0, args(0), Environment.CurrentDirectory))
    End Sub

    Public Sub Install(ByVal programpath As String)
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(CREGPATH)
        key.SetValue("PATH", System.IO.Path.GetFullPath(programpath).TrimEnd("/"c) & "/")
        SetDefault(key, "PWDB", "PWDB.clsPWDB")
        SetDefault(key, "PWUA", "PWUA.clsPWUA")
        key.DeleteSubKeyTree("Addins", False)
        For Each addin As String In New String() {"PWPROJECT", "PWCATALOGUE", "PWClipboard", "PWMonitor", "PWErrorMonitor", "PWErrorMsg"}
            SetDefault(key, "Addins\" & addin, addin & ".clsAddin")
        Next

        ' Slots 0 to 3 are switched on by UserAvail; slot 4 by a non-empty Password4.
        Dim users As RegistryKey = key.CreateSubKey("Users")
        users.SetValue("UserAvail", "1111")
        For i As Integer = 0 To 3
            users.SetValue("Password" & i, Encrypt(Space(8)))
        Next
        users.SetValue("Password4", Encrypt(CADMINPASSWORD))
    End Sub

    Private Sub SetDefault(ByVal key As RegistryKey, ByVal subkey As String, ByVal value As String)
        key.CreateSubKey(subkey).SetValue("", value)
    End Sub

End Module
