' Holds shared state for the whole module: host kernel, UI, window, log, error-handler, database
' and device interface references, plus caption strings. Nothing here assigns them, so each stays
' Nothing until other code sets it.
Imports PWID
Imports PWUtil.modUtil


Module modGlobalVariables
    Public PACTware As PWUtil.clsPACTware
    Public MainLanguage As PWUtil.clsLanguage

    Public PWPOUiKernel As IPACTwareUIKernel
    Public PWPOWindowCol As IPACTwareWindowCollection

    Public PWBO As IPACTwareKernel
    Public PWBOLog As IPACTwareLog
    Public PWBOError As IPACTwareErrorHandler

    ' Global Event class
    Public PWIDLEvent As clsPACTwareEvent
    Public PWDB As PWID.IPACTwareDatabase
    Public PWDO As PWID.IPACTwareDevice

    ''' <summary>
    ''' These captions start as Nothing, not empty strings, so any reader that runs before they are
    ''' assigned gets Nothing.
    ''' </summary>
    Public MenuParameterStr As String
    Public MenuOfflineStr As String
    Public MenuOnlineStr As String
    Public MenuMeasurementStr As String
    Public MenuDiagnosisStr As String
    Public MenuTrendStr As String
    Public MenuSimulateStr As String
    Public MenuSetValueStr As String
    Public MenuServiceStr As String
    Public MenuAnalyseStr As String
    Public DownloadStr As String
    Public UploadStr As String

End Module
