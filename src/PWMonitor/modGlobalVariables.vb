Option Strict Off
Option Explicit On
''' <summary>
''' These are filled in clsAddin.Initialise and set to Nothing in Unload.
''' </summary>
Module modGlobalVariables
    'In den Tabellen verständliche Fehlermeldungen
    Public PWBOError As PWID.IPACTwareErrorHandler
    'Zum Protokollieren von Programmläufen
    Public PWBOLog As PWID.IPACTwareLog


End Module
