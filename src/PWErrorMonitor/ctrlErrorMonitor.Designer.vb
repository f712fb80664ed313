Partial Public Class ctrlErrorMonitor

    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)

    End Sub
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

    Friend WithEvents comdlgSave As System.Windows.Forms.SaveFileDialog

    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lsvData As PWUtil.ctrlListView
    Public WithEvents panelBottom As System.Windows.Forms.Panel
    Public WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents panelButtons As System.Windows.Forms.Panel
    Public WithEvents btClear As System.Windows.Forms.Button
    Public WithEvents btSave As System.Windows.Forms.Button
    Public WithEvents btAcknowledge As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip = New System.Windows.Forms.ToolTip(components)
        Me.comdlgSave = New System.Windows.Forms.SaveFileDialog

        Me.panelBottom = New System.Windows.Forms.Panel
        Me.lblError = New System.Windows.Forms.Label
        Me.panelButtons = New System.Windows.Forms.Panel
        Me.btClear = New System.Windows.Forms.Button
        Me.btSave = New System.Windows.Forms.Button
        Me.btAcknowledge = New System.Windows.Forms.Button

        Me.lsvData = New PWUtil.ctrlListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader

        Me.panelBottom.SuspendLayout()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'comdlgSave
        '
        Me.comdlgSave.DefaultExt = "LOG"
        Me.comdlgSave.Filter = "Log Files (*.LOG)|*.LOG"
        '
        'panelBottom
        '
        Me.panelBottom.BackColor = System.Drawing.SystemColors.Control
        Me.panelBottom.Controls.Add(Me.lblError)
        Me.panelBottom.Controls.Add(Me.panelButtons)
        Me.panelBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.panelBottom.Location = New System.Drawing.Point(0, 271)
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.panelBottom.Size = New System.Drawing.Size(656, 25)

        Me.panelBottom.TabIndex = 0
        Me.panelBottom.TabStop = True
        '
        'lblError
        '
        Me.lblError.BackColor = System.Drawing.Color.Transparent
        Me.lblError.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblError.ForeColor = System.Drawing.Color.Red
        Me.lblError.Location = New System.Drawing.Point(0, 0)
        Me.lblError.Name = "lblError"
        Me.lblError.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblError.Size = New System.Drawing.Size(376, 25)

        Me.lblError.TabIndex = 6
        Me.lblError.Tag = "NOLANG"
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.btClear)
        Me.panelButtons.Controls.Add(Me.btSave)
        Me.panelButtons.Controls.Add(Me.btAcknowledge)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelButtons.Location = New System.Drawing.Point(376, 0)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(280, 25)

        Me.panelButtons.TabIndex = 5
        '
        'btClear
        '
        Me.btClear.BackColor = System.Drawing.SystemColors.Control
        Me.btClear.Cursor = System.Windows.Forms.Cursors.Default
        Me.btClear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btClear.Location = New System.Drawing.Point(196, 4)
        Me.btClear.Name = "btClear"
        Me.btClear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btClear.Size = New System.Drawing.Size(85, 21)

        Me.btClear.TabIndex = 2
        Me.btClear.Text = "&Löschen"
        '
        'btSave
        '
        Me.btSave.BackColor = System.Drawing.SystemColors.Control
        Me.btSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.btSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSave.Location = New System.Drawing.Point(112, 4)
        Me.btSave.Name = "btSave"
        Me.btSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btSave.Size = New System.Drawing.Size(85, 21)

        Me.btSave.TabIndex = 3
        Me.btSave.Text = "&Speichern"
        '
        'btAcknowledge
        '
        Me.btAcknowledge.BackColor = System.Drawing.SystemColors.Control
        Me.btAcknowledge.Cursor = System.Windows.Forms.Cursors.Default
        Me.btAcknowledge.Enabled = False
        Me.btAcknowledge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btAcknowledge.Location = New System.Drawing.Point(28, 4)
        Me.btAcknowledge.Name = "btAcknowledge"
        Me.btAcknowledge.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btAcknowledge.Size = New System.Drawing.Size(85, 21)

        Me.btAcknowledge.TabIndex = 4
        Me.btAcknowledge.Text = "&Aktualisieren"
        '
        'lsvData
        '
        Me.lsvData.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.lsvData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvData.FullRowSelect = True
        Me.lsvData.GridLines = True
        Me.lsvData.HideSelection = False
        Me.lsvData.Location = New System.Drawing.Point(0, 0)
        Me.lsvData.MultiSelect = False
        Me.lsvData.Name = "lsvData"
        Me.lsvData.Size = New System.Drawing.Size(656, 271)

        Me.lsvData.TabIndex = 0
        Me.lsvData.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Lfd.Nr."
        Me.ColumnHeader1.Width = 53
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Datum"
        Me.ColumnHeader2.Width = 115
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Quelle"
        Me.ColumnHeader3.Width = 109
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Text"
        Me.ColumnHeader4.Width = 375
        '
        'ctrlErrorMonitor
        '
        Me.Controls.Add(Me.lsvData)
        Me.Controls.Add(Me.panelBottom)
        Me.Name = "ctrlErrorMonitor"
        Me.Size = New System.Drawing.Size(656, 296)
        Me.panelBottom.ResumeLayout(False)
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
