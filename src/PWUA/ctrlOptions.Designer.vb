<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ctrlOptions
#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If

            Me.m_Language = Nothing
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.picButtons = New System.Windows.Forms.Panel
        Me.btCancel = New System.Windows.Forms.Button
        Me.btOK = New System.Windows.Forms.Button
        Me.btPassword4 = New System.Windows.Forms.Button
        Me.btPassword3 = New System.Windows.Forms.Button
        Me.btPassword2 = New System.Windows.Forms.Button
        Me.btPassword1 = New System.Windows.Forms.Button
        Me.btPassword0 = New System.Windows.Forms.Button
        Me.lblUser4 = New System.Windows.Forms.Label
        Me.lblUser3 = New System.Windows.Forms.Label
        Me.lblUser1 = New System.Windows.Forms.Label
        Me.lblUser2 = New System.Windows.Forms.Label
        Me.lblUser0 = New System.Windows.Forms.Label
        Me.chkUser0 = New System.Windows.Forms.CheckBox
        Me.chkUser1 = New System.Windows.Forms.CheckBox
        Me.chkUser2 = New System.Windows.Forms.CheckBox
        Me.chkUser3 = New System.Windows.Forms.CheckBox
        Me.picButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'picButtons
        '
        Me.picButtons.BackColor = System.Drawing.SystemColors.Control
        Me.picButtons.Controls.Add(Me.btCancel)
        Me.picButtons.Controls.Add(Me.btOK)
        Me.picButtons.Cursor = System.Windows.Forms.Cursors.Default
        Me.picButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.picButtons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picButtons.Location = New System.Drawing.Point(0, 108)
        Me.picButtons.Name = "picButtons"
        Me.picButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picButtons.Size = New System.Drawing.Size(320, 28)
        Me.picButtons.TabIndex = 12
        '
        'btCancel
        '
        Me.btCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btCancel.Location = New System.Drawing.Point(240, 4)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btCancel.Size = New System.Drawing.Size(73, 21)
        Me.btCancel.TabIndex = 9
        Me.btCancel.Text = "&Abbruch"
        '
        'btOK
        '
        Me.btOK.BackColor = System.Drawing.SystemColors.Control
        Me.btOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.btOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btOK.Location = New System.Drawing.Point(168, 4)
        Me.btOK.Name = "btOK"
        Me.btOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btOK.Size = New System.Drawing.Size(73, 21)
        Me.btOK.TabIndex = 10
        Me.btOK.Text = "&OK"
        '
        'btPassword4
        '
        Me.btPassword4.BackColor = System.Drawing.SystemColors.Control
        Me.btPassword4.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPassword4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPassword4.Location = New System.Drawing.Point(206, 84)
        Me.btPassword4.Name = "btPassword4"
        Me.btPassword4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPassword4.Size = New System.Drawing.Size(109, 21)
        Me.btPassword4.TabIndex = 25
        Me.btPassword4.Text = "Passwort &ändern"
        '
        'btPassword3
        '
        Me.btPassword3.BackColor = System.Drawing.SystemColors.Control
        Me.btPassword3.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPassword3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPassword3.Location = New System.Drawing.Point(206, 64)
        Me.btPassword3.Name = "btPassword3"
        Me.btPassword3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPassword3.Size = New System.Drawing.Size(109, 21)
        Me.btPassword3.TabIndex = 24
        Me.btPassword3.Text = "Passwort &ändern"
        '
        'btPassword2
        '
        Me.btPassword2.BackColor = System.Drawing.SystemColors.Control
        Me.btPassword2.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPassword2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPassword2.Location = New System.Drawing.Point(206, 44)
        Me.btPassword2.Name = "btPassword2"
        Me.btPassword2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPassword2.Size = New System.Drawing.Size(109, 21)
        Me.btPassword2.TabIndex = 22
        Me.btPassword2.Text = "Passwort &ändern"
        '
        'btPassword1
        '
        Me.btPassword1.BackColor = System.Drawing.SystemColors.Control
        Me.btPassword1.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPassword1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPassword1.Location = New System.Drawing.Point(206, 24)
        Me.btPassword1.Name = "btPassword1"
        Me.btPassword1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPassword1.Size = New System.Drawing.Size(109, 21)
        Me.btPassword1.TabIndex = 20
        Me.btPassword1.Text = "Passwort &ändern"
        '
        'btPassword0
        '
        Me.btPassword0.BackColor = System.Drawing.SystemColors.Control
        Me.btPassword0.Cursor = System.Windows.Forms.Cursors.Default
        Me.btPassword0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btPassword0.Location = New System.Drawing.Point(206, 4)
        Me.btPassword0.Name = "btPassword0"
        Me.btPassword0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btPassword0.Size = New System.Drawing.Size(109, 21)
        Me.btPassword0.TabIndex = 18
        Me.btPassword0.Text = "Passwort &ändern"
        '
        'lblUser4
        '
        Me.lblUser4.Location = New System.Drawing.Point(8, 88)
        Me.lblUser4.Name = "lblUser4"
        Me.lblUser4.Size = New System.Drawing.Size(162, 16)
        Me.lblUser4.TabIndex = 35
        Me.lblUser4.Text = "Administrator"
        '
        'lblUser3
        '
        Me.lblUser3.Location = New System.Drawing.Point(8, 68)
        Me.lblUser3.Name = "lblUser3"
        Me.lblUser3.Size = New System.Drawing.Size(162, 16)
        Me.lblUser3.TabIndex = 34
        Me.lblUser3.Text = "Planungs Ingenieur"
        '
        'lblUser1
        '
        Me.lblUser1.Location = New System.Drawing.Point(8, 28)
        Me.lblUser1.Name = "lblUser1"
        Me.lblUser1.Size = New System.Drawing.Size(162, 16)
        Me.lblUser1.TabIndex = 33
        Me.lblUser1.Text = "Bediener"
        '
        'lblUser2
        '
        Me.lblUser2.Location = New System.Drawing.Point(8, 48)
        Me.lblUser2.Name = "lblUser2"
        Me.lblUser2.Size = New System.Drawing.Size(162, 16)
        Me.lblUser2.TabIndex = 32
        Me.lblUser2.Text = "Wartungs-Personal"
        '
        'lblUser0
        '
        Me.lblUser0.Location = New System.Drawing.Point(8, 8)
        Me.lblUser0.Name = "lblUser0"
        Me.lblUser0.Size = New System.Drawing.Size(162, 16)
        Me.lblUser0.TabIndex = 31
        Me.lblUser0.Text = "Beobachter"
        '
        'chkUser0
        '
        Me.chkUser0.Location = New System.Drawing.Point(176, 4)
        Me.chkUser0.Name = "chkUser0"
        Me.chkUser0.Size = New System.Drawing.Size(20, 24)
        Me.chkUser0.TabIndex = 36
        Me.chkUser0.Tag = "NOLANG"
        '
        'chkUser1
        '
        Me.chkUser1.Location = New System.Drawing.Point(176, 24)
        Me.chkUser1.Name = "chkUser1"
        Me.chkUser1.Size = New System.Drawing.Size(20, 24)
        Me.chkUser1.TabIndex = 37
        Me.chkUser1.Tag = "NOLANG"
        '
        'chkUser2
        '
        Me.chkUser2.Location = New System.Drawing.Point(176, 44)
        Me.chkUser2.Name = "chkUser2"
        Me.chkUser2.Size = New System.Drawing.Size(20, 24)
        Me.chkUser2.TabIndex = 38
        Me.chkUser2.Tag = "NOLANG"
        '
        'chkUser3
        '
        Me.chkUser3.Location = New System.Drawing.Point(176, 64)
        Me.chkUser3.Name = "chkUser3"
        Me.chkUser3.Size = New System.Drawing.Size(20, 24)
        Me.chkUser3.TabIndex = 39
        Me.chkUser3.Tag = "NOLANG"
        '
        'ctrlOptions
        '
        Me.Controls.Add(Me.chkUser3)
        Me.Controls.Add(Me.chkUser2)
        Me.Controls.Add(Me.chkUser1)
        Me.Controls.Add(Me.chkUser0)
        Me.Controls.Add(Me.lblUser4)
        Me.Controls.Add(Me.lblUser3)
        Me.Controls.Add(Me.lblUser1)
        Me.Controls.Add(Me.lblUser2)
        Me.Controls.Add(Me.lblUser0)
        Me.Controls.Add(Me.btPassword4)
        Me.Controls.Add(Me.btPassword3)
        Me.Controls.Add(Me.btPassword2)
        Me.Controls.Add(Me.btPassword1)
        Me.Controls.Add(Me.btPassword0)
        Me.Controls.Add(Me.picButtons)
        Me.Name = "ctrlOptions"
        Me.Size = New System.Drawing.Size(320, 136)
        Me.picButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
	Public WithEvents picButtons As System.Windows.Forms.Panel
	Public WithEvents btOK As System.Windows.Forms.Button
	Friend WithEvents lblUser4 As System.Windows.Forms.Label
	Friend WithEvents lblUser3 As System.Windows.Forms.Label
	Friend WithEvents lblUser0 As System.Windows.Forms.Label
	Public WithEvents btPassword4 As System.Windows.Forms.Button
	Public WithEvents btPassword3 As System.Windows.Forms.Button
	Public WithEvents btPassword2 As System.Windows.Forms.Button
	Public WithEvents btPassword1 As System.Windows.Forms.Button
	Public WithEvents btPassword0 As System.Windows.Forms.Button
	Friend WithEvents chkUser0 As System.Windows.Forms.CheckBox
	Friend WithEvents chkUser1 As System.Windows.Forms.CheckBox
	Friend WithEvents chkUser2 As System.Windows.Forms.CheckBox
	Friend WithEvents chkUser3 As System.Windows.Forms.CheckBox
	Public WithEvents btCancel As System.Windows.Forms.Button
	Friend WithEvents lblUser1 As System.Windows.Forms.Label
	Friend WithEvents lblUser2 As System.Windows.Forms.Label
#End Region
End Class
