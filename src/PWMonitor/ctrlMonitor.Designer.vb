Partial Class ctrlMonitor

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents rtfComm As System.Windows.Forms.RichTextBox
    Public WithEvents panelBottom As System.Windows.Forms.Panel
    Friend WithEvents panelButtos As System.Windows.Forms.Panel
    Public WithEvents btClear As System.Windows.Forms.Button
    Public WithEvents btSave As System.Windows.Forms.Button
    Public WithEvents btSettings As System.Windows.Forms.Button
    Friend WithEvents comdlgSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents timUpdate As System.Windows.Forms.Timer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip = New System.Windows.Forms.ToolTip(components)
        Me.rtfComm = New System.Windows.Forms.RichTextBox()
        Me.panelBottom = New System.Windows.Forms.Panel()
        Me.panelButtos = New System.Windows.Forms.Panel()
        Me.btClear = New System.Windows.Forms.Button()
        Me.btSave = New System.Windows.Forms.Button()
        Me.btSettings = New System.Windows.Forms.Button()
        Me.comdlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.timUpdate = New System.Windows.Forms.Timer(components)
        Me.panelBottom.SuspendLayout()
        Me.panelButtos.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtfComm
        '
        Me.rtfComm.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtfComm.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtfComm.Location = New System.Drawing.Point(0, 0)
        Me.rtfComm.Name = "rtfComm"
        Me.rtfComm.RightMargin = 10000000
        Me.rtfComm.Size = New System.Drawing.Size(760, 271)
        Me.rtfComm.TabIndex = 4
        Me.rtfComm.Text = ""
        '
        'panelBottom
        '
        Me.panelBottom.BackColor = System.Drawing.SystemColors.Control
        Me.panelBottom.Controls.Add(Me.panelButtos)
        Me.panelBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panelBottom.Location = New System.Drawing.Point(0, 271)
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.panelBottom.Size = New System.Drawing.Size(760, 25)
        Me.panelBottom.TabIndex = 3
        Me.panelBottom.TabStop = True
        '
        'panelButtos
        '
        Me.panelButtos.Controls.Add(Me.btClear)
        Me.panelButtos.Controls.Add(Me.btSave)
        Me.panelButtos.Controls.Add(Me.btSettings)
        Me.panelButtos.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelButtos.Location = New System.Drawing.Point(488, 0)
        Me.panelButtos.Name = "panelButtos"
        Me.panelButtos.Size = New System.Drawing.Size(272, 25)
        Me.panelButtos.TabIndex = 11
        '
        'btClear
        '
        Me.btClear.BackColor = System.Drawing.SystemColors.Control
        Me.btClear.Cursor = System.Windows.Forms.Cursors.Default
        Me.btClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btClear.Location = New System.Drawing.Point(186, 4)
        Me.btClear.Name = "btClear"
        Me.btClear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btClear.Size = New System.Drawing.Size(85, 21)
        Me.btClear.TabIndex = 9
        Me.btClear.Text = "&Löschen"
        '
        'btSave
        '
        Me.btSave.BackColor = System.Drawing.SystemColors.Control
        Me.btSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSave.Location = New System.Drawing.Point(102, 4)
        Me.btSave.Name = "btSave"
        Me.btSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btSave.Size = New System.Drawing.Size(85, 21)
        Me.btSave.TabIndex = 10
        Me.btSave.Text = "&Speichern"
        '
        'btSettings
        '
        Me.btSettings.BackColor = System.Drawing.SystemColors.Control
        Me.btSettings.Cursor = System.Windows.Forms.Cursors.Default
        Me.btSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSettings.Location = New System.Drawing.Point(18, 4)
        Me.btSettings.Name = "btSettings"
        Me.btSettings.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btSettings.Size = New System.Drawing.Size(85, 21)
        Me.btSettings.TabIndex = 11
        Me.btSettings.Text = "&Einstellungen"
        '
        'comdlgSave
        '
        Me.comdlgSave.DefaultExt = "LOG"
        Me.comdlgSave.Filter = "Log Files (*.LOG)|*.LOG"
        '
        'timUpdate
        '
        Me.timUpdate.Enabled = True
        Me.timUpdate.Interval = 1
        '
        'ctrlMonitor
        '
        Me.Controls.Add(Me.rtfComm)
        Me.Controls.Add(Me.panelBottom)
        Me.Name = "ctrlMonitor"
        Me.Size = New System.Drawing.Size(760, 296)
        Me.panelBottom.ResumeLayout(False)
        Me.panelButtos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
