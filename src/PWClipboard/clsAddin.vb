''' <summary>
''' Add-in of the clipboard view. The host calls it through IPACTwareAddinKernel and
''' IPACTwareControlInformation; Initialise must run first, because ctrlClipboard reads the UI
''' kernel and the language object set there.
''' </summary>
Public Class clsAddin
    Inherits clsPWBase
    Implements IPACTwareAddinKernel
    Implements IPACTwareControlInformation

    ''' <summary>
    ''' The commands passed as typinfo. GetMenu offers LOAD while no clipboard window id is held and
    ''' UNLOAD once one is; LOAD maps to the control, UNLOAD is acted on in StartApplication.
    ''' </summary>
    Private Const CUICLIPBOARDLOAD As String = "####CLIPBOARDLOAD####"
    Private Const CUICLIPBOARDUNLOAD As String = "####CLIPBOARDUNLOAD####"

    Private m_MenuViewClipboardStr As String
    Private m_NameStr As String

    ''' <summary>
    ''' TypeName(Me) is the section of the language lookups.
    ''' </summary>
    Private Sub SetLanguage()
        Try
            TraceIn()
            m_MenuViewClipboardStr = m_MainLanguage.GetString(TypeName(Me), "MenuViewClipboard", "&Clipboard")
            m_NameStr = m_MainLanguage.GetString(TypeName(Me), TypeName(Me), "Clipboard")
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' An empty id means no clipboard window is open. Each set asks the host to rebuild the view
    ''' menu, so the entry's check mark and its LOAD or UNLOAD command follow the new state.
    ''' </summary>
    Friend WriteOnly Property ClipboardWndId() As String
        Set(ByVal Value As String)
            m_ClipboardWndId = Value
            If TypeOf m_PWPOUiKernel Is IPACTwareAddinKernelEvents Then
                CType(m_PWPOUiKernel, IPACTwareAddinKernelEvents).OnMenuChanged(Me, PACTwareEnumMenuTyp.PMTViewMenu)
            End If
        End Set
    End Property
    Private m_ClipboardWndId As String = ""

    Friend ReadOnly Property MainLanguage() As clsLanguage
        Get
            MainLanguage = m_MainLanguage
        End Get
    End Property
    Private m_MainLanguage As clsLanguage

    Friend ReadOnly Property PWPOUiKernel() As IPACTwareUIKernel
        Get
            PWPOUiKernel = m_PWPOUiKernel
        End Get
    End Property
    Private m_PWPOUiKernel As IPACTwareUIKernel

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            IPACTwareInfomation_Name = m_NameStr
        End Get
    End Property

    ''' <summary>
    ''' LOAD gives ctrlClipboard, the about box ctrlAbout; anything else, UNLOAD included, gives "".
    ''' </summary>
    Public Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareControlInformation.GetUserInterfaceProgId
        Dim strRet As String = ""
        Try
            TraceIn()
            Select Case typ
                Case PACTwareEnumUserinterfaceType.PUITView
                    If typinfo = CUICLIPBOARDLOAD Then
                        strRet = "ctrlClipboard"
                    End If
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
    ''' The entry is checked while a window id is held, and clicking it then sends UNLOAD;
    ''' otherwise it sends LOAD.
    ''' </summary>
    Public Function GetMenu(ByVal typ As PACTwareEnumMenuTyp, ByVal node As IPACTwareProjectNode) As IPACTwareMenu Implements IPACTwareAddinKernel.GetMenu
        Dim pomenu As clsMenu = Nothing
        Try
            TraceIn()
            If typ = PACTwareEnumMenuTyp.PMTViewMenu Then
                pomenu = New clsMenu
                pomenu.Add(New clsMenuItem(m_MenuViewClipboardStr, m_ClipboardWndId <> "", True, Nothing, Nothing, PACTwareEnumUserinterfaceType.PUITView, CStr(IIf(m_ClipboardWndId <> "", CUICLIPBOARDUNLOAD, CUICLIPBOARDLOAD))))
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return pomenu
    End Function

    Public Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean Implements IPACTwareAddinKernel.Initialise
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            m_MainLanguage = New clsLanguage(New clsPACTware, "PWCLPLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)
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

    Public Function Unload() As Boolean Implements IPACTwareAddinKernel.Unload
        m_PWPOUiKernel = Nothing
        Return True
    End Function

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
    ''' Only UNLOAD acts here: it closes the clipboard window if the host still knows its id.
    ''' </summary>
    Public Function StartApplication(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareAddinKernel.StartApplication
        Dim poWindow As IPACTwareWindow
        Try
            TraceIn()
            If typ = PACTwareEnumUserinterfaceType.PUITView And typinfo = CUICLIPBOARDUNLOAD And m_ClipboardWndId <> "" Then
                poWindow = CType(m_PWPOUiKernel, IPACTwareWindowCollection).Item(m_ClipboardWndId)
                If Not poWindow Is Nothing Then
                    poWindow.Unload()
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return ""
    End Function

    Public Function TerminateApplication(ByVal refid As String) As Boolean Implements IPACTwareAddinKernel.TerminateApplication
        Return False
    End Function

    Public Shadows ReadOnly Property Typ() As PACTwareEnumAddinTyp Implements IPACTwareAddinKernel.Typ
        Get
            Typ = PACTwareEnumAddinTyp.TYP_NORMAL
        End Get
    End Property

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
