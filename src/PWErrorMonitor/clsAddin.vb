''' <summary>
''' Add-in of the error list view, built like the trace monitor's: its view menu entry opens
''' ctrlErrorMonitor (LOAD) or, while the view is open, closes it (UNLOAD).
''' </summary>
Public Class clsAddin
    Inherits clsPWBase
    Implements IPACTwareAddinKernel
    Implements IPACTwareControlInformation
    Implements IPACTwareUIKernelEvents

    ''' <summary>
    ''' Tag of the view menu item that opens the monitor: GetUserInterfaceProgId maps it to
    ''' ctrlErrorMonitor, while the UNLOAD tag below is handled by StartApplication, which closes
    ''' the open view instead.
    ''' </summary>
    Private Const CUIMONITORLOAD As String = "####ERRORMONITORLOAD####"
    Private Const CUIMONITORUNLOAD As String = "####ERRORMONITORUNLOAD####"

    Private m_PWPOUiKernel As IPACTwareUIKernel
    Private m_MainLanguage As clsLanguage
    ''' <summary>
    ''' Holds the open view's window id, which ctrlErrorMonitor sets on initialise and resets to ""
    ''' on unload; GetMenu and StartApplication both test it against "".
    ''' </summary>
    Private m_MonitorWndId As String = ""
    Private m_MenuStr As String
    Private m_NameStr As String

    ''' <summary>
    ''' Refreshes the menu and display texts from the current language; the German strings apply
    ''' only where the language file has no entry.
    ''' </summary>
    Private Sub SetLanguage()
        Dim strName As String = TypeName(Me)
        m_MenuStr = m_MainLanguage.GetString(strName, "MenuViewErrorMonitor", "&Fehler-Monitor")
        m_NameStr = m_MainLanguage.GetString(strName, strName, "Fehler-Monitor")
    End Sub

    ''' <summary>
    ''' ctrlErrorMonitor reads its texts through this object and sets its language on it, so the
    ''' control and the add-in share one selected language.
    ''' </summary>
    Friend ReadOnly Property MainLanguage() As clsLanguage
        Get
            Return m_MainLanguage
        End Get
    End Property

    ''' <summary>
    ''' "" while no view is open; each change lets the host rebuild the view menu.
    ''' </summary>
    Friend WriteOnly Property MonitorWndId() As String
        Set(ByVal Value As String)
            m_MonitorWndId = Value
            ' The cast is checked first, so a kernel without IPACTwareAddinKernelEvents gets no
            ' menu-change notice; the same holds after Unload has cleared the kernel reference.
            If TypeOf m_PWPOUiKernel Is IPACTwareAddinKernelEvents Then
                CType(m_PWPOUiKernel, IPACTwareAddinKernelEvents).OnMenuChanged(Me, PACTwareEnumMenuTyp.PMTViewMenu)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return m_NameStr
        End Get
    End Property

    Public Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareControlInformation.GetUserInterfaceProgId
        Dim strRet As String = ""
        Try
            Call TraceIn()
            ' An UNLOAD tag yields "" here, so no control is created for it; the About case
            ' ignores typinfo.
            If typ = PACTwareEnumUserinterfaceType.PUITView And typinfo = CUIMONITORLOAD Then
                strRet = "ctrlErrorMonitor"
            ElseIf typ = PACTwareEnumUserinterfaceType.PUITAbout Then
                strRet = "ctrlAbout"
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return strRet
    End Function

    Public Function GetMenu(ByVal typ As PACTwareEnumMenuTyp, ByVal node As IPACTwareProjectNode) As IPACTwareMenu Implements IPACTwareAddinKernel.GetMenu
        Dim pomenu As clsMenu = Nothing
        Try
            Call TraceIn()
            ' Only the view menu gets an item; every other menu type returns Nothing.
            If typ = PACTwareEnumMenuTyp.PMTViewMenu Then
                pomenu = New clsMenu
                ' While a view is open, for example with id "W1", the second argument is True and
                ' the item carries the UNLOAD tag; with "" it is False and the item carries LOAD.
                pomenu.Add(New clsMenuItem(m_MenuStr, m_MonitorWndId <> "", True, Nothing, Nothing, PACTwareEnumUserinterfaceType.PUITView, CStr(IIf(m_MonitorWndId <> "", CUIMONITORUNLOAD, CUIMONITORLOAD))))
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return pomenu
    End Function

    Public Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean Implements IPACTwareAddinKernel.Initialise
        Dim blnRet As Boolean = False
        Try
            Call TraceIn()
            ' The language object must exist before the next line, because the Language setter
            ' calls into it.
            m_MainLanguage = New clsLanguage(New clsPACTware, "PWERRMONLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)
            ' Goes through the Language setter, so the menu text and name are filled before the
            ' kernel is stored.
            Language = kernel.Language
            m_PWPOUiKernel = kernel
            blnRet = True
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Function Unload() As Boolean Implements IPACTwareAddinKernel.Unload
        Try
            Call TraceIn()
            m_PWPOUiKernel = Nothing
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return True
    End Function

    Public Property Language() As Integer Implements IPACTwareAddinKernel.Language
        Get
            ' Valid only after Initialise has created m_MainLanguage.
            Return m_MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                Call TraceIn()
                m_MainLanguage.SetLanguageLcid(Value, False)
                Call SetLanguage()
                Call TraceOut()
            Catch ex As Exception
                Call ShowExeption(ex)
            End Try
        End Set
    End Property

    Public Shadows ReadOnly Property Typ() As PACTwareEnumAddinTyp Implements IPACTwareAddinKernel.Typ
        Get
            Return PACTwareEnumAddinTyp.TYP_NORMAL
        End Get
    End Property

    ''' <summary>
    ''' UNLOAD closes the open view.
    ''' </summary>
    Public Function StartApplication(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareAddinKernel.StartApplication
        Try
            Call TraceIn()
            ' The id check makes an UNLOAD with no open view do nothing; unloading the window runs
            ' the control's unload, which resets MonitorWndId to "" and so rebuilds the menu.
            If typ = PACTwareEnumUserinterfaceType.PUITView And typinfo = CUIMONITORUNLOAD And m_MonitorWndId <> "" Then
                Call CType(m_PWPOUiKernel, IPACTwareWindowCollection).Item(m_MonitorWndId).Unload()
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        ' No reference id is ever handed back.
        Return ""
    End Function

    ''' <summary>
    ''' Nothing is started under a reference id, so there is nothing to end and False is returned.
    ''' </summary>
    Public Function TerminateApplication(ByVal refid As String) As Boolean Implements IPACTwareAddinKernel.TerminateApplication
        Try
            Call TraceIn()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' This hook and the two handlers below only trace.
    ''' </summary>
    Public Sub OnInitialisedFinished() Implements IPACTwareAddinKernel.OnInitialisedFinished
        Try
            Call TraceIn()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnShowDeviceMenu(ByVal seqid As String, ByVal item As IPACTwareMenuItem) Implements IPACTwareAddinKernel.OnShowDeviceMenu
        Try
            Call TraceIn()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves the normal, modal and progress window notices.
    ''' </summary>
    Public Sub OnShowWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow) Implements IPACTwareAddinKernel.OnShowWindow, IPACTwareAddinKernel.OnShowModalWindow, IPACTwareAddinKernel.OnShowProgressWindow
        Try
            Call TraceIn()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
End Class
