''' <summary>
''' The save-changes window that NewProject and OpenProject show modally for a changed project
''' (GetUserInterfaceProgId answers "ctrlChanged" for "######SAVEDIALOG#######"). Each button sets
''' the kernel's AskChangedState (2 = save, 1 = discard, 0 = cancel) and closes the window.
''' Closing the window otherwise leaves the 0 that the kernel set before asking.
''' </summary>
Public Class ctrlChanged
    Inherits PWUtil.ctrlPWBase

    ''' <summary>
    ''' Same host object as m_PWEvent, cast to its window interface in IPACTwareControl_Initialise.
    ''' Answer closes the dialog through it, so a click before Initialise only reaches ShowExeption.
    ''' </summary>
    Private m_PWWindow As PWID.IPACTwareWindow
    Private m_PWEvent As PWID.IPACTwareControlEvents
    Private lblText As New Label
    Private WithEvents btSave As New Button
    Private WithEvents btDiscard As New Button
    Private WithEvents btCancel As New Button

    Public Sub New()
        MyBase.New()
        Try
            TraceIn()
            ' The label spans the top. The three 96-pixel buttons sit at x 8, 112 and 216 with
            ' 8-pixel gaps, so the last one ends at 312, inside the 320-wide control.
            lblText.SetBounds(8, 8, 304, 40)
            btSave.SetBounds(8, 56, 96, 24)
            btDiscard.SetBounds(112, 56, 96, 24)
            btCancel.SetBounds(216, 56, 96, 24)
            Me.Controls.AddRange(New Control() {lblText, btSave, btDiscard, btCancel})
            Me.Size = New Size(320, 88)
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before any button is clicked. If eventsink does not also implement IPACTwareWindow,
    ''' the CType throws, the texts stay unset and False is returned. Each text is looked up under
    ''' the section TypeName(Me), with the German string as the default.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As PWID.IPACTwareControlEvents, ByVal srcobj As PWID.IPACTwareDescriptor, ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Dim blnRet As Boolean = False
        Dim strName As String = TypeName(Me)
        Try
            TraceIn()
            m_PWEvent = eventsink
            m_PWWindow = CType(eventsink, PWID.IPACTwareWindow)
            m_PWWindow.Caption = MainLanguage.GetString(strName, strName, "PACTware")
            lblText.Text = MainLanguage.GetString(strName, "lblText", "Das Projekt wurde geändert. Sollen die Änderungen gespeichert werden?")
            btSave.Text = MainLanguage.GetString(strName, "btSave", "Speichern")
            btDiscard.Text = MainLanguage.GetString(strName, "btDiscard", "Verwerfen")
            btCancel.Text = MainLanguage.GetString(strName, "btCancel", "Abbrechen")
            blnRet = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' The host is told first and then both references are dropped. If Initialise never
            ' ran, m_PWEvent is Nothing, the call throws and False is returned.
            m_PWEvent.OnUnload()
            m_PWEvent = Nothing
            m_PWWindow = Nothing
            blnRet = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Private Sub Answer(ByVal intState As Integer)
        Try
            TraceIn()
            ' Written before the window is unloaded, so the state is already in place when the
            ' window closes, and it stays set even if Unload throws.
            PWBOPriv.AskChangedState = intState
            m_PWWindow.Unload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub btSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btSave.Click
        Answer(2)
    End Sub

    Private Sub btDiscard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btDiscard.Click
        Answer(1)
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btCancel.Click
        Answer(0)
    End Sub

End Class
