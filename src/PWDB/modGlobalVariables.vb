' Module-wide references to the application object, language strings and kernel, UI, window, log
' and error interfaces, which the project loader reads directly.
Imports PWUtil

Friend Module modGlobalVariables
    Public PACTware As clsPACTware
    Public MainLanguage As clsLanguage

    Public PWPOUiKernel As PWID.IPACTwareUIKernel
    Public PWPOWindowCol As PWID.IPACTwareWindowCollection
    Public PWBO As PWID.IPACTwareKernel
    Public PWBOInt As PWID.IPACTwareKernelInt
    Public PWBOLog As PWID.IPACTwareLog
    Public PWBOError As PWID.IPACTwareErrorHandler
End Module
