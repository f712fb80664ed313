''' <summary>
''' Modal dialog that lets the caller edit three monitor flags (debug, trace and communication)
''' through checkboxes and writes them back only when OK is pressed. ShowDialog copies the ByRef
''' flags into fields and Load puts them into the checkboxes. The OK handler reads the checkboxes
''' back into the fields, and ShowDialog then copies the fields out to the caller's variables.
''' </summary>
Friend Class frmMonitorSettings
    Inherits System.Windows.Forms.Form

    Private m_Cancel As Boolean
    Private m_MonitorDebug As Boolean
    Private m_MonitorTrace As Boolean
    Private m_MonitorCom As Boolean

    Private m_Language As PWUtil.clsControlLanguageHelper

    Public Function ShowDialog(ByVal mlanguage As PWUtil.clsLanguage, ByRef debug As Boolean, ByRef trace As Boolean, ByRef com As Boolean)

        ' Cancel is assumed until OK runs, so closing through Cancel or the window frame leaves
        ' the caller's flags unchanged and makes the result False.
        m_Cancel = True

        m_MonitorDebug = debug
        m_MonitorCom = com
        m_MonitorTrace = trace

        ' The helper is built for this form on every call and must exist before SetLanguage, which
        ' calls its Update.
        m_Language = New PWUtil.clsControlLanguageHelper(mlanguage, Me, Nothing)
        Call SetLanguage()

        '--- dialog anzeigen()
        MyBase.ShowDialog()

        If Not m_Cancel Then
            debug = m_MonitorDebug
            com = m_MonitorCom
            trace = m_MonitorTrace
        End If

        ShowDialog = Not m_Cancel

    End Function

    Public Sub SetLanguage()
        '--- sprache aktualisieren
        m_Language.Update()
    End Sub

    Private Sub btCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub btOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btOK.Click

        ' The checkbox mapping is chkData0 for communication, chkData1 for trace and chkData2 for
        ' debug, the same order used in Load.
        Me.m_MonitorCom = PWUtil.clsCheckbox.GetCheckbox(Me.chkData0, True, False)
        Me.m_MonitorTrace = PWUtil.clsCheckbox.GetCheckbox(Me.chkData1, True, False)
        Me.m_MonitorDebug = PWUtil.clsCheckbox.GetCheckbox(Me.chkData2, True, False)

        Me.m_Cancel = False

        Me.Close()
    End Sub

    Private Sub frmMonitorSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' CShort(True) is -1, so multiplying by -1 gives 1 for True and 0 for False; for example,
        ' m_MonitorCom True sets chkData0 with 1.
        PWUtil.clsCheckbox.SetCheckbox(Me.chkData0, CShort(CShort(Me.m_MonitorCom) * -1))
        PWUtil.clsCheckbox.SetCheckbox(Me.chkData1, CShort(CShort(Me.m_MonitorTrace) * -1))
        PWUtil.clsCheckbox.SetCheckbox(Me.chkData2, CShort(CShort(Me.m_MonitorDebug) * -1))
    End Sub

End Class
