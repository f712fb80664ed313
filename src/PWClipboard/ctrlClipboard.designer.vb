Partial Class ctrlClipboard
    Inherits PWUtil.ctrlPWBase

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_Disposed = True
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub


    Friend WithEvents imgTree As System.Windows.Forms.ImageList
    Friend WithEvents treeProject As PWUtil.ctrlTreeView
    Friend WithEvents panelBottom As System.Windows.Forms.Panel
    Friend WithEvents panelLeft As System.Windows.Forms.Panel
    Friend WithEvents btPaste As System.Windows.Forms.Button
    Friend WithEvents btDelete As System.Windows.Forms.Button

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctrlClipboard))
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.treeProject = New PWUtil.ctrlTreeView
        Me.panelBottom = New System.Windows.Forms.Panel
        Me.panelLeft = New System.Windows.Forms.Panel
        Me.btPaste = New System.Windows.Forms.Button
        Me.btDelete = New System.Windows.Forms.Button
        Me.panelBottom.SuspendLayout()
        Me.panelLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgTree
        '
        Me.imgTree.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgTree.ImageStream = CType(resources.GetObject("imgTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTree.TransparentColor = System.Drawing.Color.Transparent
        '
        'treeProject
        '
        Me.treeProject.AllowDrop = True
        Me.treeProject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeProject.HideSelection = False
        Me.treeProject.ImageList = Me.imgTree
        Me.treeProject.Location = New System.Drawing.Point(0, 0)
        Me.treeProject.Name = "treeProject"
        Me.treeProject.Size = New System.Drawing.Size(220, 240)
        Me.treeProject.TabIndex = 0
        '
        'panelBottom
        '
        Me.panelBottom.Controls.Add(Me.panelLeft)
        Me.panelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelBottom.Location = New System.Drawing.Point(0, 217)
        Me.panelBottom.Name = "panelBottom"
        Me.panelBottom.Size = New System.Drawing.Size(220, 23)
        Me.panelBottom.TabIndex = 1
        '
        'panelLeft
        '
        Me.panelLeft.Controls.Add(Me.btPaste)
        Me.panelLeft.Controls.Add(Me.btDelete)
        Me.panelLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.panelLeft.Location = New System.Drawing.Point(44, 0)
        Me.panelLeft.Name = "panelLeft"
        Me.panelLeft.Size = New System.Drawing.Size(176, 23)
        Me.panelLeft.TabIndex = 0
        '
        'btPaste
        '
        Me.btPaste.Enabled = False
        Me.btPaste.Location = New System.Drawing.Point(100, 2)
        Me.btPaste.Name = "btPaste"
        Me.btPaste.Size = New System.Drawing.Size(76, 21)
        Me.btPaste.TabIndex = 0
        Me.btPaste.Text = "&Einfügen"
        '
        'btDelete
        '
        Me.btDelete.Enabled = False
        Me.btDelete.Location = New System.Drawing.Point(25, 2)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.Size = New System.Drawing.Size(76, 21)
        Me.btDelete.TabIndex = 1
        Me.btDelete.Text = "&Löschen"
        Me.btDelete.Visible = False
        '
        'ctrlClipboard
        '
        Me.Controls.Add(Me.panelBottom)
        Me.Controls.Add(Me.treeProject)
        Me.Name = "ctrlClipboard"
        Me.Size = New System.Drawing.Size(220, 240)
        Me.panelBottom.ResumeLayout(False)
        Me.panelLeft.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
