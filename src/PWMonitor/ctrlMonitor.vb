' Displays log entries in a rich text box, colored by kind and filtered by three flags read from
' the registry. Initialise registers the control as a log event sink and replays the existing
' entries. After that, new entries arrive through OnAdd and clear requests through OnClear; calls
' from another thread are queued to the control's own thread with BeginInvoke. Each entry is
' written line by line behind a fixed-width source column, indented by a depth that lines starting
' with "+" and "-" raise and lower. The text is trimmed from the front once it grows past a limit,
' and it can be saved to a file.
Option Strict Off
Option Explicit On

Imports PWID
Imports PWUtil

Public Class ctrlMonitor
    Inherits PWUtil.ctrlPWBase
    Implements PWID.IPACTwareLogEvents

    ''' <summary>
    ''' Once the text box holds more than this many characters, the oldest 10000 are cut after an
    ''' append.
    ''' </summary>
    Const BUFSIZE As Integer = 160000
    ''' <summary>
    ''' Width of the source column; OutputData pads or truncates every prefix to exactly this many
    ''' characters.
    ''' </summary>
    Const CPREFIXLEN As Integer = 12

    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents
    Private m_Source As clsAddin

    Private m_MonitorDebug As Boolean
    Private m_MonitorTrace As Boolean
    Private m_MonitorCom As Boolean

    ''' <summary>
    ''' Current indentation for output lines; OutputData never lets it drop below zero.
    ''' </summary>
    Private m_StackDepth As Long

    Delegate Sub AddToOutputDelegate(ByVal desc As IPACTwareLogDescriptor)
    Delegate Sub ClearOutputDelegate()
    Private m_AddToOutputDelegate As AddToOutputDelegate
    Private m_ClearOutputDelegate As ClearOutputDelegate

    Private m_Language As clsControlLanguageHelper

    ''' <summary>
    ''' Set while the control is being constructed, so it holds the creating thread; OnAdd and
    ''' OnClear compare the calling thread with it to decide whether to marshal.
    ''' </summary>
    Private m_Thread As System.Threading.Thread = System.Threading.Thread.CurrentThread

    Private Sub SetLanguage()
        Dim section As String
        section = TypeName(Me)
        m_Language.Update()
        ' The language section and key are both the runtime type name, with "Trace-Monitor" as the
        ' fallback caption.
        m_PWWindow.Caption = m_Source.MainLanguage.GetString(section, section, "Trace-Monitor")
    End Sub

    Private Sub ClearOutput()
        rtfComm.Text = ""
    End Sub

    Private Sub AddToOutput(ByVal desc As IPACTwareLogDescriptor)
        Dim rest As String
        Dim lineLen As Short
        Dim prefix As String
        Dim l As Integer
        Dim src As String
        Dim obj As IPACTwareInfomation
        Dim line As String
        Dim prevline As String
        Dim res As String
        Dim first As Boolean
        Dim lineColor As Color

        ' Debug entries are dropped unless debug monitoring is on, and are drawn green; errors are
        ' drawn red; every other kind uses the window text color. Trace and message entries are
        ' filtered further below.
        Select Case desc.Typ
            Case PACTwareEnumLogTyp.PACTwareLogTypDebug
                If Not m_MonitorDebug Then
                    Exit Sub
                End If
                lineColor = Color.Green
            Case PACTwareEnumLogTyp.PACTwareLogTypError
                lineColor = Color.Red
            Case Else
                lineColor = SystemColors.WindowText
        End Select

        If desc.Typ = PACTwareEnumLogTyp.PACTwareLogTypTrace Then
            If Not m_MonitorTrace Then
                Exit Sub
            End If
        End If
        If desc.Typ = PACTwareEnumLogTyp.PACTwareLogTypMessage Then
            If Not m_MonitorCom Then
                Exit Sub
            End If
        End If
        ' If the source has no readable Name (the conversion or the call throws), the source's
        ' type name is used instead.
        Try
            obj = desc.Source
            src = (obj.Name) & ": "
        Catch ex As Exception
            src = TypeName(desc.Source) & ": "
        End Try

        l = Len(desc.Description)
        rest = desc.Description

        prevline = ""
        lineLen = 0

        prevline = ""
        lineLen = 0
        first = False
        While True
            line = clsStringUtil.NextString(rest, vbCrLf, "", False)
            ' An empty line ends the loop only at the end of the description; a blank line inside
            ' it is shown.
            If (line = "") And (rest = "") Then Exit While

            Call OutputData(src, line, lineColor)

            first = False
            lineLen = 0
            prevline = ""
            ' Later lines of the same entry get blanks of equal width, so only the first line
            ' shows the source name.
            src = Space(Len(src))
        End While
        If (lineLen > 0) Then
            Call OutputData(src, prevline, lineColor)
        End If
    End Sub
    Private Sub OutputData(ByVal prefix As String, ByVal data As String, ByVal color As Color)
        Dim txt As String

        ' Output is dropped once the text box is disposed, for example when a queued call arrives
        ' after the window has closed.
        If rtfComm.IsDisposed Then
            Exit Sub
        End If
        ' A "-" line lowers the depth before it is printed, and a "+" line raises it only after
        ' printing. As a result, "+Enter", "x", "-Leave" print at depths 0, 1 and 0, and only the
        ' lines between the pair are indented.
        txt = Mid(data, 1, 1)
        If txt = "-" Then
            m_StackDepth = m_StackDepth - 1
            If m_StackDepth < 0 Then
                m_StackDepth = 0
            End If
        End If
        If m_StackDepth > 0 Then
            data = Space(m_StackDepth) & data
        End If

        ' select text end
        rtfComm.Select(rtfComm.TextLength, 0)
        rtfComm.SelectionColor = color
        ' Example: the prefix "Dev: " padded with spaces and cut to 12 characters becomes "Dev: "
        ' plus seven spaces; a longer prefix is truncated.
        rtfComm.SelectedText = Mid(prefix & Space(CPREFIXLEN), 1, CPREFIXLEN) & data & vbCrLf
        rtfComm.ScrollToCaret()
        If (rtfComm.TextLength > BUFSIZE) Then
            ' The cut may fall in the middle of a line.
            rtfComm.Select(0, 10000)
            rtfComm.SelectedText = ""
        End If

        If txt = "+" Then
            m_StackDepth = m_StackDepth + 1
        End If
    End Sub

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return "{9D188F36-B1E5-410b-A9A1-FA683F5B9236}"
        End Get
    End Property
    Public Overrides ReadOnly Property IPACTwareInfomation_Icon() As System.Drawing.Icon
        Get
            Return New System.Drawing.Icon(Me.GetType(), "MONITOR.ICO")
        End Get
    End Property
    ''' <summary>
    ''' The event sink serves as both event sink and window, and the source object is used as the
    ''' add-in. The add-in records this window's id. The control registers for log events before
    ''' replaying the existing items, which are indexed from 1 to LogCount.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        m_PWEvent = eventsink
        m_PWWindow = eventsink
        m_Source = srcobj
        m_Source.MonitorWndId = CType(m_PWWindow, IPACTwareDescriptor).id

        m_Language = New clsControlLanguageHelper(m_Source.MainLanguage, Me, Nothing)

        PWBOLog.AddEventSink(Me) ' receive events
        Dim i As Integer
        For i = 1 To PWBOLog.LogCount
            Call AddToOutput(PWBOLog.LogItem(i))
        Next
        SetLanguage()
        Return True
    End Function

    ''' <summary>
    ''' Notifies the host and drops all references. It also clears the add-in's monitor window id,
    ''' and unregisters from the log only if the log object still exists.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Unload() As Boolean
        m_PWEvent.OnUnload()
        m_PWEvent = Nothing
        m_PWWindow = Nothing
        m_Source.MonitorWndId = ""
        m_Source = Nothing

        If Not PWBOLog Is Nothing Then
            PWBOLog.RemoveEventSink(Me)
        End If
        Return True
    End Function


    ''' <summary>
    ''' The language is stored on the add-in's shared language object. Setting it re-applies the
    ''' caption, and any error is shown rather than rethrown.
    ''' </summary>
    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            Return m_Source.MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                TraceIn()

                m_Source.MainLanguage.SetLanguageLcid(Value, False)
                SetLanguage()
                TraceOut(Nothing)
            Catch ex As System.Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' An unknown id is ignored. Trace and message entries are filtered here as well, so that
    ''' filtered entries are never queued to the control's thread. BeginInvoke does not wait for the
    ''' output to be written.
    ''' </summary>
    Sub OnAdd(ByVal id As String) Implements PWID.IPACTwareLogEvents.OnAdd
        Dim desc As IPACTwareLogDescriptor
        desc = PWBOLog.LogItem(id)
        If desc Is Nothing Then
            Return
        End If
        If desc.Typ = PACTwareEnumLogTyp.PACTwareLogTypTrace Then
            If Not m_MonitorTrace Then
                Exit Sub
            End If
        End If
        If desc.Typ = PACTwareEnumLogTyp.PACTwareLogTypMessage Then
            If Not m_MonitorCom Then
                Exit Sub
            End If
        End If

        If m_Thread Is System.Threading.Thread.CurrentThread Then
            AddToOutput(desc)
            Return
        End If
        BeginInvoke(m_AddToOutputDelegate, New Object() {desc})
    End Sub

    ''' <summary>
    ''' Empties the text box directly on the control's thread; calls from other threads are queued.
    ''' </summary>
    Sub OnClear() Implements PWID.IPACTwareLogEvents.OnClear
        If m_Thread Is System.Threading.Thread.CurrentThread Then
            ClearOutput()
            Return
        End If

        BeginInvoke(m_ClearOutputDelegate)
    End Sub

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Each flag is on when its registry value is missing. Val turns the stored string into a
        ' number, and any non-zero value converts to True.
        m_MonitorDebug = Val(clsRegistry.GetSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorDebug", "1"))
        m_MonitorTrace = Val(clsRegistry.GetSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorTrace", "1"))
        m_MonitorCom = Val(clsRegistry.GetSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorCom", "1"))

        ' These delegates let BeginInvoke run AddToOutput and ClearOutput on the control's thread.
        m_AddToOutputDelegate = AddressOf Me.AddToOutput
        m_ClearOutputDelegate = AddressOf Me.ClearOutput
    End Sub

    Private Sub btClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btClear.Click
        ' Clears the shared log rather than the text box; the text box is emptied when OnClear
        ' runs.
        Call PWBOLog.Clear()
    End Sub


    Private Sub btSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btSave.Click
        Dim fileName As String
        Dim ftarget As Short
        Dim content As String
        If (comdlgSave.ShowDialog() <> DialogResult.OK) Then
            Return
        End If
        fileName = comdlgSave.FileName

        ' From here on, any error closes the file and is reported.
        On Error GoTo Err_Cleanup

        ftarget = FreeFile()
        FileOpen(ftarget, fileName, OpenMode.Output)
        ' Turns every CRLF into LF and then every LF into CRLF, so lone LFs also end up as CRLF.
        ' For example, "a" CRLF "b" LF "c" becomes "a" CRLF "b" CRLF "c".
        content = Replace(rtfComm.Text, vbCrLf, vbLf)
        content = Replace(content, vbLf, vbCrLf)
        PrintLine(ftarget, content)

        FileClose(ftarget)
        Exit Sub
' Reports the error, then closes the file while ignoring any error from the close.
Err_Cleanup:
        ShowExeption(Err.GetException())
        On Error Resume Next

        FileClose(ftarget)
        On Error GoTo 0
    End Sub

    Private Sub btSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btSettings.Click
        Dim dlg As frmMonitorSettings

        dlg = New frmMonitorSettings()
        ' If the dialog returns True, the flags are saved. A True Boolean times -1 is 1 and False
        ' is 0, so Str stores " 1" or " 0", which Val in New reads back.
        If CType(dlg.ShowDialog(m_Source.MainLanguage, m_MonitorDebug, m_MonitorTrace, m_MonitorCom), Boolean) Then
            clsRegistry.SaveSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorDebug", Str(m_MonitorDebug * -1))
            clsRegistry.SaveSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorTrace", Str(m_MonitorTrace * -1))
            clsRegistry.SaveSettingExt("Software\PACTware\PACTware 3.0\", "Settings", "MonitorCom", Str(m_MonitorCom * -1))
        End If
        dlg = Nothing
    End Sub

End Class
