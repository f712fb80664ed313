' Holds kernel-wide interface references shared across this assembly; the catalogue code reads
' PWBOInt, PWBO, PWPOUiKernel and PACTware from here, so these must be set before a catalogue is
' loaded or saved.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil

Friend Module modGlobalVariables
    Public PWPOUiKernel As IPACTwareUIKernel
    Public PWPOWindowCol As IPACTwareWindowCollection
    Public PWBO As IPACTwareKernel
    Public PWBOLog As IPACTwareLog
    Public PWBOError As IPACTwareErrorHandler
    Public PWBOInt As IPACTwareKernelInt
    Public PWBOAction As IPACTwareAction
    Public PWBOPriv As clsPWBO
    Public PWUA As IPACTwareUserAuthentication
    Public PWDB As IPACTwareDatabase
    Public PWDBInt As IPACTwareDatabaseInt

    Public PACTware As clsPACTware
    Public MainLanguage As clsLanguage

End Module
