''' <summary>
''' The program's start: shows the main window, which starts the kernel.
''' </summary>
Module modMain
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New frmMain)
    End Sub
End Module
