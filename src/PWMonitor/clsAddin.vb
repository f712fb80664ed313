' Adds a trace-monitor view to a host UI kernel. Initialise stores the kernel, builds the language
' object and registers this object for kernel events. GetMenu offers a View-menu item, and
' GetUserInterfaceProgId maps that item's load tag to the monitor control. The monitor window id
' held in MonitorWndId decides whether the item loads or unloads the view. Whether the monitor was
' open and not minimized is written to the registry in Unload and read back in
' OnInitialisedFinished to reopen it. Initialise must run first, since the other members use the
' kernel, window collection and language fields it fills.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports PWUtil

Public Class clsAddin
    Inherits clsPWBase
    Implements PWID.IPACTwareAddinKernel
    Implements PWID.IPACTwareControlInformation
    Implements PWID.IPACTwareUIKernelEvents
    ''' <summary>
    ''' These tags travel as typinfo between the menu item, StartApplication, OnInitialisedFinished
    ''' and GetUserInterfaceProgId, telling a load request from an unload request.
    ''' </summary>
    Private Const CUIMONITORLOAD As String = "####MONITORLOAD####"
    Private Const CUIMONITORUNLOAD As String = "####MONITORUNLOAD####"

    Private m_PACTware As clsPACTware
    Private m_PWPOUiKernel As PWID.IPACTwareUIKernel
    Private m_PWPOWindowCol As PWID.IPACTwareWindowCollection

    Private m_MenuViewMonitorStr As String

    ''' <summary>
    ''' Both strings come from the section named after this object's type name and fall back to the
    ''' given defaults. Initialise and the Language setter call this, so the menu text and add-in
    ''' name follow a language change.
    ''' </summary>
    Private Sub SetLanguage()
        Dim strAddinName As String
        strAddinName = TypeName(Me)
        m_MenuViewMonitorStr = m_MainLanguage.GetString(strAddinName, "MenuViewMonitor", "&Tracemonitor")
        m_NameStr = m_MainLanguage.GetString(strAddinName, strAddinName, "Trace-Monitor")
    End Sub

    ''' <summary>
    ''' An empty id means no monitor window is open. After storing the id, the kernel is told the
    ''' View menu changed, but only if it also implements the add-in events interface. This lets
    ''' GetMenu be asked again for the new item state.
    ''' </summary>
    Friend WriteOnly Property MonitorWndId() As String
        Set(ByVal Value As String)
            m_MonitorWndId = Value
            If TypeOf m_PWPOUiKernel Is PWID.IPACTwareAddinKernelEvents Then
                CType(m_PWPOUiKernel, PWID.IPACTwareAddinKernelEvents).OnMenuChanged(Me, PWID.PACTwareEnumMenuTyp.PMTViewMenu)
            End If
        End Set
    End Property
    Private m_MonitorWndId As String

    Friend ReadOnly Property MainLanguage() As clsLanguage
        Get
            MainLanguage = m_MainLanguage
        End Get
    End Property
    Private m_MainLanguage As clsLanguage

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            IPACTwareInfomation_Name = m_NameStr
        End Get
    End Property
    Private m_NameStr As String

    ''' <summary>
    ''' Only PUITView with the load tag yields "ctrlMonitor", and any about request yields
    ''' "ctrlAbout". The unload tag, other typinfo values and other types return an empty string, as
    ''' does any exception after it is shown.
    ''' </summary>
    Public Function GetUserInterfaceProgId(ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareControlInformation.GetUserInterfaceProgId
        Dim strRet As String

        strRet = ""
        Try
            Call TraceIn()
            Select Case typ
                Case PWID.PACTwareEnumUserinterfaceType.PUITView
                    Select Case typinfo
                        Case CUIMONITORLOAD
                            strRet = "ctrlMonitor"
                    End Select
                Case PWID.PACTwareEnumUserinterfaceType.PUITAbout
                    strRet = "ctrlAbout"
            End Select
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        GetUserInterfaceProgId = strRet
    End Function

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            IPACTwareDescriptor_id = "{F6B6122F-C519-435b-97BB-0A88F5E0FC44}"
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            IPACTwareDescriptor_typ = PWID.PACTwareEnumObjectTyp.PW_VIEW
        End Get
    End Property

    ''' <summary>
    ''' Only the View menu gets an item; other menu types return Nothing. For example, with
    ''' m_MonitorWndId empty, the item's second argument is False and it carries the load tag. Once
    ''' an id is held, that argument is True and the tag becomes the unload tag, so choosing the
    ''' item toggles the view.
    ''' </summary>
    Public Function GetMenu(ByVal typ As PWID.PACTwareEnumMenuTyp, ByVal node As PWID.IPACTwareProjectNode) As PWID.IPACTwareMenu Implements PWID.IPACTwareAddinKernel.GetMenu
        Dim pomenu As clsMenu

        GetMenu = Nothing
        Try
            Call TraceIn()
            pomenu = Nothing  'Noch kein Menu eingerichtet
            Select Case typ
                Case PWID.PACTwareEnumMenuTyp.PMTViewMenu 'Viewmenü
                    pomenu = New clsMenu
                    pomenu.Add(New clsMenuItem(m_MenuViewMonitorStr, m_MonitorWndId <> "", True, Nothing, Nothing, PWID.PACTwareEnumUserinterfaceType.PUITView, CStr(IIf(m_MonitorWndId <> "", CUIMONITORUNLOAD, CUIMONITORLOAD))))
            End Select
            GetMenu = pomenu
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' The order matters because the Language setter at the next step calls into m_MainLanguage, so
    ''' that object must be created first. If the kernel cannot be converted to the window
    ''' collection, the exception is shown and False is returned.
    ''' </summary>
    Public Function Initialise(ByVal kernel As PWID.IPACTwareUIKernel) As Boolean Implements PWID.IPACTwareAddinKernel.Initialise
        Dim blnRet As Boolean

        blnRet = False
        Try
            Call TraceIn()
            m_PACTware = New clsPACTware
            m_MainLanguage = New clsLanguage(m_PACTware, "PWMONLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)

            CType(Me, PWID.IPACTwareAddinKernel).Language = kernel.Language
            m_PWPOUiKernel = kernel
            m_PWPOWindowCol = kernel
            PWBOError = kernel.PACTwareKernel()
            PWBOLog = kernel.PACTwareKernel()
            ' This registration is undone by RemoveEventSink in Unload.
            m_PWPOUiKernel.AddEventSink(CType(Me, PWID.IPACTwareUIKernelEvents))
            Call SetLanguage()

            blnRet = True
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Initialise = blnRet
    End Function

    Public Function Unload() As Boolean Implements PWID.IPACTwareAddinKernel.Unload
        Dim blnRet As Boolean
        Dim strRet As String
        Dim poWindow As PWID.IPACTwareWindow

        blnRet = False
        Try
            Call TraceIn()
            ' The result is "1" only when an id is held, the collection still returns that window,
            ' and the window is not a minimized Form. Example: a window that was open but
            ' minimized is saved as "0", so it is not reopened at next start.
            strRet = "0"
            If m_MonitorWndId <> "" Then
                ' Item may throw for an id that is no longer in the collection; that case is
                ' treated the same as having no window.
                Try
                    poWindow = m_PWPOWindowCol.Item(m_MonitorWndId)
                Catch
                    poWindow = Nothing
                End Try
                If Not poWindow Is Nothing Then
                    strRet = "1"
                    If TypeOf poWindow Is Form Then
                        If CType(poWindow, Form).WindowState = FormWindowState.Minimized Then
                            strRet = "0"
                        End If
                    End If
                End If
            End If
            ' OnInitialisedFinished reads this value back, using "0" when it is missing.
            Call clsRegistry.SaveSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "frmMonitor", strRet)
            If Not m_PWPOUiKernel Is Nothing Then
                ' A failure to remove the sink is ignored so the references below are still
                ' cleared and Unload still returns True.
                Try
                    m_PWPOUiKernel.RemoveEventSink(Me)
                Catch
                End Try
            End If
            m_PWPOUiKernel = Nothing
            PWBOError = Nothing
            PWBOLog = Nothing
            m_PWPOWindowCol = Nothing
            m_PACTware = Nothing
            blnRet = True
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Unload = blnRet
    End Function
#Region "Language"
    ''' <summary>
    ''' Both the getter and the setter depend on m_MainLanguage, which exists only after Initialise
    ''' has created it.
    ''' </summary>
    Public Property Language() As Integer Implements PWID.IPACTwareAddinKernel.Language
        Get
            Language = m_MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            m_MainLanguage.SetLanguageLcid(Value, False)
            Call SetLanguage()
        End Set
    End Property
#End Region
#Region "Start and Terminate Application"
    ''' <summary>
    ''' Only the unload tag acts here, by unloading the monitor window found through its stored id.
    ''' The load tag and every other request fall through, and the returned string is empty on every
    ''' path.
    ''' </summary>
    Public Function StartApplication(ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareAddinKernel.StartApplication
        Dim strRet As String
        Dim poWindow As PWID.IPACTwareWindow

        strRet = ""
        Try
            Call TraceIn()
            Select Case typ
                Case PWID.PACTwareEnumUserinterfaceType.PUITView
                    'Ansicht
                    Select Case typinfo
                        Case CUIMONITORUNLOAD
                            If m_MonitorWndId <> "" Then
                                Try
                                    poWindow = m_PWPOWindowCol.Item(m_MonitorWndId)
                                Catch
                                    poWindow = Nothing
                                End Try
                                If Not poWindow Is Nothing Then
                                    Call poWindow.Unload()
                                End If
                            End If
                    End Select
            End Select
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        StartApplication = strRet
    End Function

    ''' <summary>
    ''' Nothing is done besides tracing, and False is returned on every path.
    ''' </summary>
    Public Function TerminateApplication(ByVal refid As String) As Boolean Implements PWID.IPACTwareAddinKernel.TerminateApplication
        Dim blnRet As Boolean

        blnRet = False
        Try
            Call TraceIn()
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        TerminateApplication = blnRet
    End Function

#End Region
#Region "IPACTwareAddinScripting"
    Public ReadOnly Property Typ() As PWID.PACTwareEnumAddinTyp Implements PWID.IPACTwareAddinKernel.Typ
        Get
            Typ = PWID.PACTwareEnumAddinTyp.TYP_NORMAL
        End Get
    End Property
#End Region
#Region "Events"
    ''' <summary>
    ''' Val turns the stored setting into a number, so "1" reopens the monitor and "0" or a missing
    ''' value does not. The view is requested with the same load tag that GetUserInterfaceProgId
    ''' maps to the monitor control.
    ''' </summary>
    Public Sub OnInitialisedFinished() Implements PWID.IPACTwareAddinKernel.OnInitialisedFinished
        Try
            Call TraceIn()
            If Val(clsRegistry.GetSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "frmMonitor", "0")) <> 0 Then
                'Monitor laden
                Call m_PWPOUiKernel.ShowWindow(Me, PWID.PACTwareEnumUserinterfaceType.PUITView, CUIMONITORLOAD)
            End If
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
    ''' <summary>
    ''' This handler and the three that follow only trace entry and exit; any exception is shown
    ''' rather than passed back to the kernel.
    ''' </summary>
    Public Sub OnShowDeviceMenu(ByVal seqid As String, ByVal item As PWID.IPACTwareMenuItem) Implements PWID.IPACTwareAddinKernel.OnShowDeviceMenu
        Try
            Call TraceIn()
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
    Public Sub OnShowModalWindow(ByVal seqid As String, ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareAddinKernel.OnShowModalWindow
        Try
            Call TraceIn()
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnShowProgressWindow(ByVal seqid As String, ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareAddinKernel.OnShowProgressWindow
        Try
            Call TraceIn()
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnShowWindow(ByVal seqid As String, ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareAddinKernel.OnShowWindow
        Try
            Call TraceIn()
            Call TraceOut(Nothing)
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
#End Region
End Class
