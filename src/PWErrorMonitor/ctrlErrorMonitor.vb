' Shows the error entries held by PWBOError in a list view and lets the user acknowledge, clear,
' inspect or save them. Initialise stores the host window and add-in, registers the control as an
' event sink with PWBOError and fills the list, while Unload undoes this. The event handlers never
' touch controls directly: they queue Acknowledge or Add with BeginInvoke so that work runs on the
' control's thread. Acknowledge resets the button and rebuilds the list, while Add only turns the
' button red and shows the error count.
Option Strict On
Option Explicit On 
Imports System.windows.forms

Partial Public Class ctrlErrorMonitor

    Inherits PWUtil.ctrlPWBase
    Implements PWID.IPACTwareErrorhandlerEvents

    Private m_PWWindow As PWID.IPACTwareWindow
    Private m_PWEvent As PWID.IPACTwareControlEvents
    Private m_Source As clsAddin

    Private m_AcknowledgeDelegate As AcknowledgeDelegate
    Private m_AddDelegate As AddDelegate

    ''' <summary>
    ''' Localised word that Add appends to the error count; SetLanguage sets it.
    ''' </summary>
    Private m_ErrorStr As String

    ''' <summary>
    ''' Shared between DoRefresh and FillListview: FillListview uses its current value as the row
    ''' number, so it must be set before each call.
    ''' </summary>
    Private m_Counter As Integer

    Private m_Language As PWUtil.clsControlLanguageHelper

    Private Sub SetLanguage()
        m_Language.Update()
        m_ErrorStr = m_Source.MainLanguage.GetString(Me.Name, "Error", "Gerätefehler")

        ' Needs m_PWWindow, so SetLanguage only works after Initialise has stored the host window.
        Me.m_PWWindow.Caption = m_Source.MainLanguage.GetString(Me.Name, Me.Name, "Fehler-Monitor")
    End Sub
    
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            IPACTwareDescriptor_id = "{FA269863-DD14-42b5-BE1D-2EE1B9D00742}"
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareInfomation_Icon() As System.Drawing.Icon
        Get
            IPACTwareInfomation_Icon = New Icon(Me.GetType(), "ERRORMONITOR.ICO")
        End Get
    End Property

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As PWID.IPACTwareControlEvents, ByVal srcobj As PWID.IPACTwareDescriptor, ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        m_PWEvent = eventsink
        m_PWWindow = CType(eventsink, PWID.IPACTwareWindow)

        m_Source = CType(srcobj, clsAddin)
        ' m_Source must be assigned first because the helper is built from its MainLanguage.
        m_Language = New PWUtil.clsControlLanguageHelper(m_Source.MainLanguage, Me, Nothing)

        m_Source.MonitorWndId = m_PWWindow.id
        ' Runs before AddEventSink, so this control is not yet registered when the acknowledge
        ' happens.
        PWBOError.Acknowledge()
        PWBOError.AddEventSink(Me)

        DoRefresh()
        ':: Set the language:
        SetLanguage()

        Return True
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        ' The host is notified while the references are still set; they are cleared afterwards.
        m_PWEvent.OnUnload()
        m_PWEvent = Nothing
        m_PWWindow = Nothing
        m_Source.MonitorWndId = ""
        m_Source = Nothing
        PWBOError.RemoveEventSink(Me)
        Return True
    End Function

    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            Return m_Source.MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                TraceIn()
                ' Changes the add-in's shared MainLanguage, not just this control, then reapplies
                ' the texts here.
                m_Source.MainLanguage.SetLanguageLcid(Value, False)
                SetLanguage()
                TraceOut(Nothing)
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property

    Public Sub OnAcknowledge() Implements PWID.IPACTwareErrorhandlerEvents.OnAcknowledge
        Try
            TraceIn()

            Me.BeginInvoke(m_AcknowledgeDelegate)

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnAdd(ByVal id As String) Implements PWID.IPACTwareErrorhandlerEvents.OnAdd
        Try
            TraceIn()
            Me.BeginInvoke(m_AddDelegate)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clear uses the acknowledge path as well, so the button is reset and the list is rebuilt.
    ''' </summary>
    Public Sub OnClear() Implements PWID.IPACTwareErrorhandlerEvents.OnClear
        Try
            TraceIn()
            Me.BeginInvoke(m_AcknowledgeDelegate)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub Acknowledge()
        With btAcknowledge
            .Enabled = False
            .BackColor = System.Drawing.SystemColors.Control
        End With
        Me.lblError.Text = ""

        DoRefresh()

    End Sub

    Private Sub Add()
        With btAcknowledge
            .Enabled = True
            .BackColor = System.Drawing.ColorTranslator.FromOle(RGB(255, 0, 0))
        End With
        ' Str puts a leading space before a positive number and Trim removes it, so with
        ' ErrorCount 3 the label reads "3", a space, then m_ErrorStr.
        Me.lblError.Text = Trim(Str(PWBOError.ErrorCount)) + " " + m_ErrorStr

    End Sub

    ''' <summary>
    ''' Counts down from ErrorCount to 1, so for 3 errors the rows are added as "0003", "0002",
    ''' "0001". ErrorItem is indexed from 1 here. With no errors the list is simply left empty.
    ''' </summary>
    Private Sub DoRefresh()
        Me.lsvData.Items.Clear()
        m_Counter = PWBOError.ErrorCount

        While m_Counter > 0
            FillListview(PWBOError.ErrorItem(m_Counter))
            m_Counter = m_Counter - 1
        End While
    End Sub

    Private Sub FillListview(ByVal ErrDesc As PWID.IPACTwareErrorDescriptor)
        Dim name As String

        Dim a_item As System.Windows.forms.ListViewItem

        ' Pads the current m_Counter to four digits, e.g. 7 becomes "0007".
        a_item = lsvData.Items.Add(Format(Me.m_Counter, "0000"))

        a_item.SubItems.Add(CStr(ErrDesc.TimeStamp))



        ' A source that doesn't implement IPACTwareInfomation makes the cast fail, and its type
        ' name is shown instead.
        Try
            name = CType(ErrDesc.Source, PWID.IPACTwareInfomation).Name
        Catch ex As Exception
            name = TypeName(ErrDesc.Source)
        End Try

        a_item.SubItems.Add(name)
        a_item.SubItems.Add(ErrDesc.Description)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_AcknowledgeDelegate = New AcknowledgeDelegate(AddressOf Acknowledge)
        m_AddDelegate = New AddDelegate(AddressOf Add)

    End Sub

    Private Sub lsvData_doubleclick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvData.doubleclick
        ' The dialog receives the list view itself rather than a single entry.
        Dim frmProperties As New frmErrorProperties(Me.lsvData, m_Source.MainLanguage)
        frmProperties.ShowDialog()
        frmProperties.Dispose()
        frmProperties = Nothing

    End Sub

    Private Sub btAcknowledge_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btAcknowledge.Click
        ' The list is refreshed here directly, and any event raised by the call queues another
        ' refresh.
        PWBOError.Acknowledge()
        DoRefresh()
    End Sub

    Private Sub btClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btClear.Click
        PWBOError.Clear()
        DoRefresh()
    End Sub

    Private Sub btSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btSave.Click
        Dim i As Integer
        Dim mh As Short
        Dim fileName As String
        Dim litem As System.Windows.forms.ListViewItem
        Dim memo As String

        With comdlgSave
            .OverwritePrompt = True
            If .ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            fileName = .FileName
        End With

        ' FreeFile returns an unused file number for FileOpen and FileClose.
        mh = CType(FreeFile(), Short)

        On Error GoTo checkerror
        FileOpen(CInt(mh), fileName, OpenMode.Output)

        For i = 0 To lsvData.Items.Count - 1
            litem = lsvData.Items(i)

            ' Writes a heading line with the number, timestamp and source. The next line holds the
            ' description, and each of its CRLF-separated lines is indented by four spaces.
            PrintLine(CInt(mh), litem.Text + " " + litem.SubItems(1).Text + " " + litem.SubItems(2).Text)
            memo = litem.SubItems(3).Text

            PrintLine(CInt(mh), "    " + Replace(memo, vbCrLf, vbCrLf + "    "))

        Next i

' Reached after a normal loop too; Err.Number is then 0 and nothing is shown.
checkerror:
        ' A failure while opening or writing is reported. Closing may fail if the open itself
        ' failed; that error is ignored.
        If Err.Number <> 0 Then ShowExeption(Err.GetException())
        On Error Resume Next

        FileClose(mh)
    End Sub

    Public Delegate Sub AcknowledgeDelegate()
    Public Delegate Sub AddDelegate()
End Class
