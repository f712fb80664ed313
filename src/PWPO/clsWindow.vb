''' <summary>
''' A window of the main window: a view in an MDI child form, a modal dialog holding a control, or
''' a progress dialog for a window-events object. Closing it, from its control, the user or the
''' host, unloads the control (which answers with OnUnload) and removes the window from the
''' collection.
''' </summary>
Public Class clsWindow
    Implements IPACTwareWindow
    Implements IPACTwareControlEvents

    ''' <summary>The object that named the control, and the typinfo it was asked with.</summary>
    Friend Source As IPACTwareDescriptor
    Friend TypInfo As String

    Private m_Id As String = clsGuid.GetGuid()
    Private m_Host As frmMain
    Private m_Container As Control
    Private m_Control As IPACTwareControl
    Private m_Events As IPACTwareWindowEvents
    Private m_Bar As ProgressBar
    Private m_Status As Label
    Private m_Cancelled As Boolean
    Private m_Unloading As Boolean
    Private m_Closed As Boolean

    ''' <summary>
    ''' A form sized to ctrl: a child window of the host when asView, else a dialog.
    ''' </summary>
    Friend Sub New(ByVal host As frmMain, ByVal ctrl As Control, ByVal asView As Boolean)
        Dim frm As New Form
        m_Host = host
        m_Control = CType(ctrl, IPACTwareControl)
        frm.ClientSize = ctrl.Size
        frm.ShowInTaskbar = False
        If asView Then
            frm.MdiParent = host
        Else
            frm.StartPosition = FormStartPosition.CenterParent
        End If
        ' A child window closed by its close box unloads as its Unload does.
        AddHandler frm.FormClosed, AddressOf Container_FormClosed
        m_Container = frm
        ctrl.Dock = DockStyle.Fill
        m_Container.Controls.Add(ctrl)
    End Sub

    ''' <summary>
    ''' A progress dialog. events.OnLoad runs once the dialog shows; it reports through OnProgress
    ''' and ends with Unload.
    ''' </summary>
    Friend Sub New(ByVal host As frmMain, ByVal events As IPACTwareWindowEvents, ByVal title As String)
        Dim frm As New Form
        Dim btCancel As New Button

        m_Host = host
        m_Events = events
        frm.Text = title
        frm.ClientSize = New Size(360, 100)
        frm.FormBorderStyle = FormBorderStyle.FixedDialog
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ControlBox = False
        frm.ShowInTaskbar = False
        m_Status = New Label With {.Location = New Point(12, 10), .Size = New Size(336, 20)}
        m_Bar = New ProgressBar With {.Location = New Point(12, 34), .Size = New Size(336, 20)}
        btCancel.Text = "Abbrechen"
        btCancel.Location = New Point(273, 64)
        ' Abbrechen asks the events object whether the work may stop, and closes only then.
        AddHandler btCancel.Click, Sub() m_Cancelled = Unload()
        frm.Controls.AddRange(New Control() {m_Status, m_Bar, btCancel})
        AddHandler frm.Shown, Sub() m_Events.OnLoad(Me)
        AddHandler frm.FormClosing, AddressOf Progress_FormClosing
        AddHandler frm.FormClosed, AddressOf Container_FormClosed
        m_Container = frm
    End Sub

    Friend ReadOnly Property Container() As Control
        Get
            Return m_Container
        End Get
    End Property

    Friend ReadOnly Property Control() As IPACTwareControl
        Get
            Return m_Control
        End Get
    End Property

    Public ReadOnly Property id() As String Implements IPACTwareDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
        Get
            Return PACTwareEnumObjectTyp.PW_VIEW
        End Get
    End Property

    Public Property Caption() As String Implements IPACTwareWindow.Caption
        Get
            Return m_Container.Text
        End Get
        Set(ByVal Value As String)
            m_Container.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False once the user has cancelled.
    ''' </summary>
    Public Function OnProgress(ByVal percent As Single, ByVal status As String) As Boolean Implements IPACTwareWindow.OnProgress
        If Not m_Bar Is Nothing Then
            m_Bar.Value = CInt(Math.Max(0, Math.Min(100, percent)))
            m_Status.Text = status
        End If
        Application.DoEvents()
        Return Not m_Cancelled
    End Function

    ''' <summary>
    ''' A progress window closes only when its events object allows it.
    ''' </summary>
    Public Function Unload() As Boolean Implements IPACTwareWindow.Unload
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            If Not m_Closed Then
                If Not m_Events Is Nothing Then
                    If Not m_Events.UnloadValid(Me) Then
                        Return False
                    End If
                End If
                m_Unloading = True
                If TypeOf m_Container Is Form Then
                    CType(m_Container, Form).Close()
                Else
                    Call Closed()
                End If
            End If
            blnRet = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Sub OnUnload() Implements IPACTwareControlEvents.OnUnload
        If Not m_Closed Then
            Call Unload()
        End If
    End Sub

    ''' <summary>
    ''' Closing the progress dialog by hand counts as a cancel while the work still runs.
    ''' </summary>
    Private Sub Progress_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If Not m_Unloading Then
            m_Cancelled = True
            e.Cancel = Not m_Events.UnloadValid(Me)
        End If
    End Sub

    ''' <summary>
    ''' A modal dialog finishes when ShowDialog returns: a button with a DialogResult may close it
    ''' before its own Click handler has run.
    ''' </summary>
    Private Sub Container_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If Not CType(m_Container, Form).Modal Then Call Closed()
    End Sub

    Friend Sub Closed()
        If m_Closed Then Exit Sub
        Try
            TraceIn()
            m_Closed = True
            If Not m_Control Is Nothing Then
                m_Control.Unload()
            End If
            If Not m_Events Is Nothing Then
                m_Events.OnUnload(Me)
            End If
            m_Host.RemoveWindow(Me)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
