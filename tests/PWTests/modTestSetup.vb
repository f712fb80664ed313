<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the installer stand-in run once for the test folder, and a scratch folder.
''' </summary>
Public Module modTestSetup
    Public ReadOnly ProgramPath As String = AppDomain.CurrentDomain.BaseDirectory

    Sub New()
        PWSetup.modSetup.Install(ProgramPath)
    End Sub

    Public Function NewTempFolder() As String
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath, "pwtest-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(strPath)
        Return strPath
    End Function
End Module
