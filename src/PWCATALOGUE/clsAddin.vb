''' <summary>
''' Add-in of the device catalogue. The host calls it through IPACTwareAddinKernel and
''' IPACTwareControlInformation; Initialise must run first, because ctrlDeviceCatalogue reads the
''' UI kernel, the install path and the language object set there.
''' </summary>
Public Class clsAddin
    Inherits clsPWBase
    Implements IPACTwareAddinKernel
    Implements IPACTwareControlInformation

    ''' <summary>
    ''' Both are Nothing until the Language setter, first called from Initialise, runs SetLanguage.
    ''' </summary>
    Private m_MenuViewCatalogueStr As String
    Private m_NameStr As String

    ''' <summary>
    ''' TypeName(Me) is the section of the language lookups.
    ''' </summary>
    Private Sub SetLanguage()
        Try
            TraceIn()
            m_MenuViewCatalogueStr = m_MainLanguage.GetString(TypeName(Me), "MenuViewCatalogue", "&Gerätekatalog")
            m_NameStr = m_MainLanguage.GetString(TypeName(Me), TypeName(Me), "Gerätekatalog")
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend ReadOnly Property MainLanguage() As clsLanguage
        Get
            MainLanguage = m_MainLanguage
        End Get
    End Property
    ''' <summary>
    ''' Created in Initialise. The Language getter and setter dereference it, so both throw when
    ''' called before then.
    ''' </summary>
    Private m_MainLanguage As clsLanguage

    Friend ReadOnly Property PWPOUiKernel() As IPACTwareUIKernel
        Get
            PWPOUiKernel = m_PWPOUiKernel
        End Get
    End Property
    ''' <summary>
    ''' Set at the end of Initialise and cleared by Unload, so controls that read PWPOUiKernel get
    ''' Nothing outside that span.
    ''' </summary>
    Private m_PWPOUiKernel As IPACTwareUIKernel

    ''' <summary>
    ''' The install path; the vendor icons are read below it.
    ''' </summary>
    Friend ReadOnly Property PACTware() As clsPACTware
        Get
            ' Nothing until Initialise has created it, so anything reading the install path from
            ' here depends on that call having run.
            PACTware = m_PACTware
        End Get
    End Property
    Private m_PACTware As clsPACTware

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            ' Returns m_NameStr, which stays Nothing until Initialise has set the language.
            IPACTwareInfomation_Name = m_NameStr
        End Get
    End Property

    ''' <summary>
    ''' The view is ctrlDeviceCatalogue, the about box ctrlAbout; anything else gives "".
    ''' </summary>
    Public Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareControlInformation.GetUserInterfaceProgId
        ' typinfo is not looked at, so every view request maps to the catalogue control, whatever
        ' its typinfo.
        Dim strRet As String = ""
        Try
            TraceIn()
            Select Case typ
                Case PACTwareEnumUserinterfaceType.PUITView
                    strRet = "ctrlDeviceCatalogue"
                Case PACTwareEnumUserinterfaceType.PUITAbout
                    strRet = "ctrlAbout"
            End Select
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' The view menu holds one entry that opens the device catalogue.
    ''' </summary>
    Public Function GetMenu(ByVal typ As PACTwareEnumMenuTyp, ByVal node As IPACTwareProjectNode) As IPACTwareMenu Implements IPACTwareAddinKernel.GetMenu
        ' Any other menu type gets Nothing, which is also what is returned when building the menu
        ' throws.
        Dim pomenu As clsMenu = Nothing
        Try
            TraceIn()
            If typ = PACTwareEnumMenuTyp.PMTViewMenu Then
                pomenu = New clsMenu
                ' The item carries an empty typinfo, so its click comes back as a PUITView request
                ' that GetUserInterfaceProgId maps to ctrlDeviceCatalogue.
                pomenu.Add(New clsMenuItem(m_MenuViewCatalogueStr, False, True, Nothing, Nothing, PACTwareEnumUserinterfaceType.PUITView, ""))
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return pomenu
    End Function

    ''' <summary>
    ''' Order matters here. clsLanguage takes the clsPACTware object, and the Language setter needs
    ''' m_MainLanguage already built. If the setter throws, m_PWPOUiKernel stays Nothing and False
    ''' is returned.
    ''' </summary>
    Public Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean Implements IPACTwareAddinKernel.Initialise
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            m_PACTware = New clsPACTware
            m_MainLanguage = New clsLanguage(m_PACTware, "PWCATLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)
            ' The setter also fetches the menu and name strings.
            Language = kernel.Language
            m_PWPOUiKernel = kernel
            blnRet = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Only the kernel reference is cleared. The language object and install path stay, so the name
    ''' and the Language property keep working afterwards.
    ''' </summary>
    Public Function Unload() As Boolean Implements IPACTwareAddinKernel.Unload
        m_PWPOUiKernel = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Setting a new LCID re-reads the menu and name strings, so the next GetMenu call shows the
    ''' entry in that language.
    ''' </summary>
    Public Property Language() As Integer Implements IPACTwareAddinKernel.Language
        Get
            Language = m_MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            m_MainLanguage.SetLanguageLcid(Value, False)
            Call SetLanguage()
        End Set
    End Property

    ''' <summary>
    ''' The add-in has no commands of its own.
    ''' </summary>
    Public Function StartApplication(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareAddinKernel.StartApplication
        Return ""
    End Function

    ''' <summary>
    ''' False for every refid, since StartApplication never hands out an id to terminate.
    ''' </summary>
    Public Function TerminateApplication(ByVal refid As String) As Boolean Implements IPACTwareAddinKernel.TerminateApplication
        Return False
    End Function

    Public Shadows ReadOnly Property Typ() As PACTwareEnumAddinTyp Implements IPACTwareAddinKernel.Typ
        Get
            Typ = PACTwareEnumAddinTyp.TYP_NORMAL
        End Get
    End Property

    ''' <summary>
    ''' The host's notifications here and below are accepted and ignored; the add-in keeps no state
    ''' about windows or device menus.
    ''' </summary>
    Public Sub OnInitialisedFinished() Implements IPACTwareAddinKernel.OnInitialisedFinished
    End Sub

    Public Sub OnShowDeviceMenu(ByVal seqid As String, ByVal item As IPACTwareMenuItem) Implements IPACTwareAddinKernel.OnShowDeviceMenu
    End Sub

    Public Sub OnShowModalWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow) Implements IPACTwareAddinKernel.OnShowModalWindow
    End Sub

    Public Sub OnShowProgressWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow) Implements IPACTwareAddinKernel.OnShowProgressWindow
    End Sub

    Public Sub OnShowWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow) Implements IPACTwareAddinKernel.OnShowWindow
    End Sub
End Class
