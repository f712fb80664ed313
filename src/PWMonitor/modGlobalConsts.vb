''' <summary>
''' Shared constants: two identical registry key paths, a default window-position file name, a
''' settings section name, and fixed class identifiers marked as not to be changed.
''' </summary>
Module modGlobalConsts
    Public Const REG_PACTWARE = "Software\PACTware\PACTware 3.0\"
    Public Const CREGPATH$ = "Software\PACTware\PACTware 3.0\"

    Public Const CWINDOWDEFAULT = "PACTWAREWNDPOS.DEF"
    Public Const CSETTINGS = "Settings"

    Public Const CCLASSID_DEBUG = "{BB6F4B39-B911-4bfa-9C1E-2ED259490283}"           'DO NOT CHANGE
    Public Const CCLASSID_ADDIN = "{F6B6122F-C519-435b-97BB-0A88F5E0FC44}"           'DO NOT CHANGE
    Public Const CCLASSID_CTRL_MONITOR = "{9D188F36-B1E5-410b-A9A1-FA683F5B9236}"   'DO NOT CHANGE
End Module
