''' <summary>
''' Add-in of the error message view. As error handler sink it shows each new error entry in a
''' modal ctrlErrorMsg, unless the user chose to ignore that entry's source; the view menu entry
''' shows the newest entry again.
''' </summary>
Public Class clsAddin
    Inherits clsPWBase
    Implements IPACTwareAddinKernel
    Implements IPACTwareControlInformation
    Implements IPACTwareUIKernelEvents
    Implements IPACTwareErrorhandlerEvents

    ''' <summary>
    ''' Host kept from Initialise and cleared in Unload; ShowError opens the message window through
    ''' it.
    ''' </summary>
    Private m_PWPOUiKernel As IPACTwareUIKernel
    ''' <summary>
    ''' Nothing until Initialise creates it; the Language property and SetLanguage both use it, so
    ''' it must exist before Language is read or set.
    ''' </summary>
    Private m_MainLanguage As clsLanguage
    ''' <summary>
    ''' Caption of the view menu entry that GetMenu builds; SetLanguage refreshes it after each
    ''' language switch.
    ''' </summary>
    Private m_MenuStr As String
    Private m_NameStr As String
    'Sources whose error messages are no longer shown
    Private m_IgnoreCol As New Collection
    'Only one message window at a time
    Private m_Showing As Boolean

    ''' <summary>
    ''' Reads both texts under this class's type name, so GetMenu and the Name property use the
    ''' current language.
    ''' </summary>
    Private Sub SetLanguage()
        Dim strName As String = TypeName(Me)
        m_MenuStr = m_MainLanguage.GetString(strName, "MenuViewErrorMsg", "&Fehlermeldung")
        m_NameStr = m_MainLanguage.GetString(strName, strName, "Fehlermeldung")
    End Sub

    ''' <summary>
    ''' Friend, so only code in this assembly reaches it; it is Nothing until Initialise has run.
    ''' </summary>
    Friend ReadOnly Property MainLanguage() As clsLanguage
        Get
            Return m_MainLanguage
        End Get
    End Property

    ''' <summary>
    ''' The id is both key and value; OnAdd then skips every later entry whose source id is in the
    ''' collection.
    ''' </summary>
    Friend Sub AddIgnoreSource(ByVal srcId As String)
        Try
            Call TraceIn()
            ' The Contains check avoids the exception Collection.Add raises for a duplicate key,
            ' so ignoring a source twice is harmless.
            If Not m_IgnoreCol.Contains(srcId) Then m_IgnoreCol.Add(srcId, srcId)
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return CCLASSID_ADDIN
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return m_NameStr
        End Get
    End Property

    ''' <summary>
    ''' Maps a request to a control name: a view whose typinfo starts with CUIERRORMESSAGE followed
    ''' by "|" (as ShowError builds it) gives ctrlErrorMsg, any about request gives ctrlAbout, and
    ''' everything else an empty string; the bare CUIERRORMESSAGE of the menu entry has no "|" and
    ''' so gets no control.
    ''' </summary>
    Public Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareControlInformation.GetUserInterfaceProgId
        Dim strRet As String = ""
        Try
            Call TraceIn()
            If typ = PACTwareEnumUserinterfaceType.PUITView And InStr(typinfo, CUIERRORMESSAGE & "|") = 1 Then
                strRet = "ctrlErrorMsg"
            ElseIf typ = PACTwareEnumUserinterfaceType.PUITAbout Then
                strRet = "ctrlAbout"
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Only the view menu gets an entry; node is ignored, and every other menu type returns
    ''' Nothing.
    ''' </summary>
    Public Function GetMenu(ByVal typ As PACTwareEnumMenuTyp, ByVal node As IPACTwareProjectNode) As IPACTwareMenu Implements IPACTwareAddinKernel.GetMenu
        Dim pomenu As clsMenu = Nothing
        Try
            Call TraceIn()
            If typ = PACTwareEnumMenuTyp.PMTViewMenu Then
                ' Without a ProgId the host hands this entry to StartApplication.
                pomenu = New clsMenu
                pomenu.Add(New clsMenuItem(m_MenuStr, False, True, Nothing, Nothing, PACTwareEnumUserinterfaceType.PUITView, CUIERRORMESSAGE))
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return pomenu
    End Function

    ''' <summary>
    ''' Order matters: the language object must exist before Language is set, because the setter
    ''' uses it. The result is that of AddEventSink, so False also when anything before it throws.
    ''' </summary>
    Public Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean Implements IPACTwareAddinKernel.Initialise
        Dim blnRet As Boolean = False
        Try
            Call TraceIn()
            m_MainLanguage = New clsLanguage(New clsPACTware, "PWERRMSGLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)
            Language = kernel.Language
            m_PWPOUiKernel = kernel
            ' PWBOError is set by the kernel; as a sink the add-in hears of every new error.
            blnRet = PWBOError.AddEventSink(Me)
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Function Unload() As Boolean Implements IPACTwareAddinKernel.Unload
        Dim blnRet As Boolean = False
        Try
            Call TraceIn()
            ' The result of RemoveEventSink is ignored; Unload reports True whenever nothing
            ' throws.
            If PWBOError IsNot Nothing Then PWBOError.RemoveEventSink(Me)
            m_PWPOUiKernel = Nothing
            blnRet = True
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Property Language() As Integer Implements IPACTwareAddinKernel.Language
        Get
            Return m_MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                Call TraceIn()
                m_MainLanguage.SetLanguageLcid(Value, False)
                ' Refreshes the cached captions after the switch.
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
    ''' The view menu entry shows the newest error entry.
    ''' </summary>
    Public Function StartApplication(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareAddinKernel.StartApplication
        Try
            Call TraceIn()
            ' ErrorCount is passed as the index, e.g. with 3 entries ErrorItem(3) is read; with
            ' none nothing is shown. The And evaluates all three conditions, so PWBOError is read
            ' for every request.
            If typ = PACTwareEnumUserinterfaceType.PUITView And typinfo = CUIERRORMESSAGE And PWBOError.ErrorCount > 0 Then
                ' The kernel keys its entries by their descriptor id, not by the entry's Id.
                Call ShowError(CType(PWBOError.ErrorItem(PWBOError.ErrorCount), IPACTwareDescriptor).id)
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        ' No window id is returned for any request.
        Return ""
    End Function

    ''' <summary>
    ''' Nothing is started, so there is nothing to close; always reports False.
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
    ''' m_Showing stays set for the whole modal call. ShowModalWindow returns only when the control
    ''' has closed, so OnAdd calls arriving meanwhile see the flag and do not stack windows.
    ''' </summary>
    Private Sub ShowError(ByVal id As String)
        Try
            Call TraceIn()
            m_Showing = True
            ' Builds typinfo as CUIERRORMESSAGE, "|" and the id, the form GetUserInterfaceProgId
            ' maps to ctrlErrorMsg.
            Call m_PWPOUiKernel.ShowModalWindow(Me, PACTwareEnumUserinterfaceType.PUITView, CUIERRORMESSAGE & "|" & id)
            m_Showing = False
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
            ' Reset in the Catch too, so a failed show does not block later messages.
            m_Showing = False
        End Try
    End Sub

    ''' <summary>
    ''' Errors of ignored sources, and errors raised while a message is open, go to the list only.
    ''' </summary>
    Public Sub OnAdd(ByVal id As String) Implements IPACTwareErrorhandlerEvents.OnAdd
        Try
            Call TraceIn()
            ' AndAlso skips the lookup while a window is open. The lookup reads the entry's
            ' Source.id, so ignoring works per source, not per entry.
            If Not m_Showing AndAlso Not m_IgnoreCol.Contains(PWBOError.ErrorItem(id).Source.id) Then
                Call ShowError(id)
            End If
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One empty handler serves both OnAcknowledge and OnClear; the add-in keeps no state that they
    ''' would change.
    ''' </summary>
    Public Sub OnAcknowledge() Implements IPACTwareErrorhandlerEvents.OnAcknowledge, IPACTwareErrorhandlerEvents.OnClear
        Try
            Call TraceIn()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' None of the UI kernel events needs an action here; only tracing runs.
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
    ''' One handler covers the normal, modal and progress window events.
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
