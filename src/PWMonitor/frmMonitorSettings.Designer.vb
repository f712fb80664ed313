<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMonitorSettings
#Region "Windows Form Designer generated code"
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If

            'Release Language Object
            m_Language = Nothing
		End If

		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents btCancel As System.Windows.Forms.Button
	Public WithEvents btOK As System.Windows.Forms.Button
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Public WithEvents chkData2 As System.Windows.Forms.CheckBox
    Public WithEvents chkData1 As System.Windows.Forms.CheckBox
    Public WithEvents chkData0 As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMonitorSettings))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.ToolTip1.Active = True
        Me.btCancel = New System.Windows.Forms.Button
        Me.btOK = New System.Windows.Forms.Button
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.chkData0 = New System.Windows.Forms.CheckBox
        Me.chkData1 = New System.Windows.Forms.CheckBox
        Me.chkData2 = New System.Windows.Forms.CheckBox
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "Einstellungen Monitor"
        Me.ClientSize = New System.Drawing.Size(161, 147)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmMonitorSettings"
        Me.btCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CancelButton = Me.btCancel
        Me.btCancel.Text = "Abbruch"
        Me.btCancel.Size = New System.Drawing.Size(65, 21)
        Me.btCancel.Location = New System.Drawing.Point(92, 120)
        Me.btCancel.TabIndex = 1
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.CausesValidation = True
        Me.btCancel.Enabled = True
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.TabStop = True
        Me.btCancel.Name = "btCancel"
        Me.btOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btOK.Text = "OK"
        Me.AcceptButton = Me.btOK
        Me.btOK.Size = New System.Drawing.Size(65, 21)
        Me.btOK.Location = New System.Drawing.Point(28, 120)
        Me.btOK.TabIndex = 2
        Me.btOK.BackColor = System.Drawing.SystemColors.Control
        Me.btOK.CausesValidation = True
        Me.btOK.Enabled = True
        Me.btOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btOK.TabStop = True
        Me.btOK.Name = "btOK"
        Me.Frame1.Size = New System.Drawing.Size(153, 109)
        Me.Frame1.Location = New System.Drawing.Point(4, 0)
        Me.Frame1.TabIndex = 0
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Enabled = True
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Visible = True
        Me.Frame1.Name = "Frame1"
        Me.chkData2.Text = "&Debug Ausgaben"
        Me.chkData2.Size = New System.Drawing.Size(121, 21)
        Me.chkData2.Location = New System.Drawing.Point(16, 72)
        Me.chkData2.TabIndex = 5
        Me.chkData2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkData2.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkData2.BackColor = System.Drawing.SystemColors.Control
        Me.chkData2.CausesValidation = True
        Me.chkData2.Enabled = True
        Me.chkData2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkData2.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkData2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkData2.Appearance = System.Windows.Forms.Appearance.Normal
        Me.chkData2.TabStop = True
        Me.chkData2.Visible = True
        Me.chkData2.Name = "chkData2"
        Me.chkData1.Text = "&Info Ausgaben"
        Me.chkData1.Size = New System.Drawing.Size(121, 21)
        Me.chkData1.Location = New System.Drawing.Point(16, 48)
        Me.chkData1.TabIndex = 4
        Me.chkData1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkData1.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkData1.BackColor = System.Drawing.SystemColors.Control
        Me.chkData1.CausesValidation = True
        Me.chkData1.Enabled = True
        Me.chkData1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkData1.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkData1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkData1.Appearance = System.Windows.Forms.Appearance.Normal
        Me.chkData1.TabStop = True
        Me.chkData1.Visible = True
        Me.chkData1.Name = "chkData1"
        Me.chkData0.Text = "&Kommunikation"
        Me.chkData0.Size = New System.Drawing.Size(121, 21)
        Me.chkData0.Location = New System.Drawing.Point(16, 24)
        Me.chkData0.TabIndex = 3
        Me.chkData0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkData0.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkData0.BackColor = System.Drawing.SystemColors.Control
        Me.chkData0.CausesValidation = True
        Me.chkData0.Enabled = True
        Me.chkData0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkData0.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkData0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkData0.Appearance = System.Windows.Forms.Appearance.Normal
        Me.chkData0.TabStop = True
        Me.chkData0.Visible = True
        Me.chkData0.Name = "chkData0"
        Me.Controls.Add(btCancel)
        Me.Controls.Add(btOK)
        Me.Controls.Add(Frame1)
        Me.Frame1.Controls.Add(chkData2)
        Me.Frame1.Controls.Add(chkData1)
        Me.Frame1.Controls.Add(chkData0)
    End Sub
#End Region 
End Class
