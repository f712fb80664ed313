''' <summary>
''' Shared constants: the project format version written on save, registry paths, setting names and
''' class identifiers.
''' </summary>
Module modGlobalConsts

    ''' <summary>
    ''' Written as the Version attribute of every saved project file.
    ''' </summary>
    Public Const CPROJECTVERSION As String = "2" 'PacTware Applikation (project) Version

    Public Const REG_PACTWARE As String = "Software\PACTware\PACTware 3.0\"

    Public Const CREGPATH As String = "Software\PACTware\PACTware 3.0\"
    Public Const CWINDOWDEFAULT As String = "PACTWAREWNDPOS.DEF"
    Public Const CSETTINGS As String = "Settings"
    Public Const CCREATECATALOGUE As String = "##CREATECATALOGUE##"

    Public Const CCLASSID_PWDB As String = "{6F92D6C2-94CF-4fd9-A51C-2C99219CE706}"

    Public Const CCLASSID_DEBUG As String = "{9E402FEB-906A-4daa-9B6A-7443E99730A0}"

End Module
