Imports PWUtil
Imports PWID

Partial Class ctrlDeviceCatalogue
    Inherits PWUtil.ctrlPWBase

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents picTree As System.Windows.Forms.Panel
    Public WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents picDetails As System.Windows.Forms.Panel
    Public WithEvents lblPath As System.Windows.Forms.Label
    Public WithEvents lblModule As System.Windows.Forms.Label
    Friend WithEvents splitVertical As System.Windows.Forms.Splitter
    Friend WithEvents imgTree As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lsvModule As PWUtil.ctrlListView
    Friend WithEvents cmnModule As System.Windows.Forms.ContextMenu
    Friend WithEvents mnModuleInfo As System.Windows.Forms.MenuItem
    Friend WithEvents mnModuleAdd As System.Windows.Forms.MenuItem
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents pnlShowHidden As System.Windows.Forms.Panel
    Friend WithEvents pnlTab As System.Windows.Forms.Panel
    Friend WithEvents tabSort As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCompany As System.Windows.Forms.TabPage
    Public WithEvents treeCompany As System.Windows.Forms.TreeView
    Friend WithEvents TabPageTyp As System.Windows.Forms.TabPage
    Public WithEvents treeTyp As System.Windows.Forms.TreeView
    Friend WithEvents TabPageGroup As System.Windows.Forms.TabPage
    Public WithEvents treeGroup As System.Windows.Forms.TreeView
    Friend WithEvents TabPageProtocol As System.Windows.Forms.TabPage
    Public WithEvents treeProtocoll As System.Windows.Forms.TreeView
    Friend WithEvents chkShowHidden As System.Windows.Forms.CheckBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctrlDeviceCatalogue))
        Me.picTree = New System.Windows.Forms.Panel
        Me.pnlTab = New System.Windows.Forms.Panel
        Me.tabSort = New System.Windows.Forms.TabControl
        Me.TabPageCompany = New System.Windows.Forms.TabPage
        Me.treeCompany = New System.Windows.Forms.TreeView
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.TabPageTyp = New System.Windows.Forms.TabPage
        Me.treeTyp = New System.Windows.Forms.TreeView
        Me.TabPageGroup = New System.Windows.Forms.TabPage
        Me.treeGroup = New System.Windows.Forms.TreeView
        Me.TabPageProtocol = New System.Windows.Forms.TabPage
        Me.treeProtocoll = New System.Windows.Forms.TreeView
        Me.pnlShowHidden = New System.Windows.Forms.Panel
        Me.chkShowHidden = New System.Windows.Forms.CheckBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.splitVertical = New System.Windows.Forms.Splitter
        Me.picDetails = New System.Windows.Forms.Panel
        Me.lsvModule = New PWUtil.ctrlListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.cmnModule = New System.Windows.Forms.ContextMenu
        Me.mnModuleInfo = New System.Windows.Forms.MenuItem
        Me.mnModuleAdd = New System.Windows.Forms.MenuItem
        Me.lblPath = New System.Windows.Forms.Label
        Me.lblModule = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.picTree.SuspendLayout()
        Me.pnlTab.SuspendLayout()
        Me.tabSort.SuspendLayout()
        Me.TabPageCompany.SuspendLayout()
        Me.TabPageTyp.SuspendLayout()
        Me.TabPageGroup.SuspendLayout()
        Me.TabPageProtocol.SuspendLayout()
        Me.pnlShowHidden.SuspendLayout()
        Me.picDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'picTree
        '
        Me.picTree.Controls.Add(Me.pnlTab)
        Me.picTree.Controls.Add(Me.pnlShowHidden)
        Me.picTree.Controls.Add(Me.lblDesc)
        Me.picTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.picTree.Location = New System.Drawing.Point(0, 0)
        Me.picTree.Name = "picTree"
        Me.picTree.Size = New System.Drawing.Size(216, 304)
        Me.picTree.TabIndex = 11
        '
        'pnlTab
        '
        Me.pnlTab.Controls.Add(Me.tabSort)
        Me.pnlTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTab.Location = New System.Drawing.Point(0, 0)
        Me.pnlTab.Name = "pnlTab"
        Me.pnlTab.Size = New System.Drawing.Size(216, 224)
        Me.pnlTab.TabIndex = 16
        '
        'tabSort
        '
        Me.tabSort.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tabSort.Controls.Add(Me.TabPageCompany)
        Me.tabSort.Controls.Add(Me.TabPageTyp)
        Me.tabSort.Controls.Add(Me.TabPageGroup)
        Me.tabSort.Controls.Add(Me.TabPageProtocol)
        Me.tabSort.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabSort.Location = New System.Drawing.Point(0, 0)
        Me.tabSort.Name = "tabSort"
        Me.tabSort.SelectedIndex = 0
        Me.tabSort.Size = New System.Drawing.Size(216, 224)
        Me.tabSort.TabIndex = 15
        '
        'TabPageCompany
        '
        Me.TabPageCompany.Controls.Add(Me.treeCompany)
        Me.TabPageCompany.Location = New System.Drawing.Point(4, 4)
        Me.TabPageCompany.Name = "TabPageCompany"
        Me.TabPageCompany.Size = New System.Drawing.Size(208, 198)
        Me.TabPageCompany.TabIndex = 0
        Me.TabPageCompany.Text = "Hersteller"
        '
        'treeCompany
        '
        Me.treeCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeCompany.HideSelection = False
        Me.treeCompany.ImageList = Me.imgTree
        Me.treeCompany.Location = New System.Drawing.Point(0, 0)
        Me.treeCompany.Name = "treeCompany"
        Me.treeCompany.Size = New System.Drawing.Size(208, 198)
        Me.treeCompany.TabIndex = 10
        '
        'imgTree
        '
        Me.imgTree.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgTree.ImageStream = CType(resources.GetObject("imgTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgTree.TransparentColor = System.Drawing.Color.Transparent
        '
        'TabPageTyp
        '
        Me.TabPageTyp.Controls.Add(Me.treeTyp)
        Me.TabPageTyp.Location = New System.Drawing.Point(4, 4)
        Me.TabPageTyp.Name = "TabPageTyp"
        Me.TabPageTyp.Size = New System.Drawing.Size(208, 198)
        Me.TabPageTyp.TabIndex = 1
        Me.TabPageTyp.Text = "Typ"
        Me.TabPageTyp.Visible = False
        '
        'treeTyp
        '
        Me.treeTyp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeTyp.FullRowSelect = True
        Me.treeTyp.HideSelection = False
        Me.treeTyp.ImageList = Me.imgTree
        Me.treeTyp.Location = New System.Drawing.Point(0, 0)
        Me.treeTyp.Name = "treeTyp"
        Me.treeTyp.Size = New System.Drawing.Size(208, 198)
        Me.treeTyp.TabIndex = 11
        '
        'TabPageGroup
        '
        Me.TabPageGroup.Controls.Add(Me.treeGroup)
        Me.TabPageGroup.Location = New System.Drawing.Point(4, 4)
        Me.TabPageGroup.Name = "TabPageGroup"
        Me.TabPageGroup.Size = New System.Drawing.Size(208, 198)
        Me.TabPageGroup.TabIndex = 2
        Me.TabPageGroup.Text = "Gruppe"
        Me.TabPageGroup.Visible = False
        '
        'treeGroup
        '
        Me.treeGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeGroup.HideSelection = False
        Me.treeGroup.ImageList = Me.imgTree
        Me.treeGroup.Location = New System.Drawing.Point(0, 0)
        Me.treeGroup.Name = "treeGroup"
        Me.treeGroup.Size = New System.Drawing.Size(208, 198)
        Me.treeGroup.TabIndex = 11
        '
        'TabPageProtocol
        '
        Me.TabPageProtocol.Controls.Add(Me.treeProtocoll)
        Me.TabPageProtocol.Location = New System.Drawing.Point(4, 4)
        Me.TabPageProtocol.Name = "TabPageProtocol"
        Me.TabPageProtocol.Size = New System.Drawing.Size(208, 198)
        Me.TabPageProtocol.TabIndex = 3
        Me.TabPageProtocol.Text = "Protokoll"
        Me.TabPageProtocol.Visible = False
        '
        'treeProtocoll
        '
        Me.treeProtocoll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeProtocoll.HideSelection = False
        Me.treeProtocoll.ImageList = Me.imgTree
        Me.treeProtocoll.Location = New System.Drawing.Point(0, 0)
        Me.treeProtocoll.Name = "treeProtocoll"
        Me.treeProtocoll.Size = New System.Drawing.Size(208, 198)
        Me.treeProtocoll.TabIndex = 11
        '
        'pnlShowHidden
        '
        Me.pnlShowHidden.Controls.Add(Me.chkShowHidden)
        Me.pnlShowHidden.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlShowHidden.Location = New System.Drawing.Point(0, 224)
        Me.pnlShowHidden.Name = "pnlShowHidden"
        Me.pnlShowHidden.Size = New System.Drawing.Size(216, 24)
        Me.pnlShowHidden.TabIndex = 15
        '
        'chkShowHidden
        '
        Me.chkShowHidden.Location = New System.Drawing.Point(8, 4)
        Me.chkShowHidden.Name = "chkShowHidden"
        Me.chkShowHidden.Size = New System.Drawing.Size(174, 16)
        Me.chkShowHidden.TabIndex = 5
        Me.chkShowHidden.Text = "&Gesperrte Geräte anzeigen"
        '
        'lblDesc
        '
        Me.lblDesc.BackColor = System.Drawing.SystemColors.Info
        Me.lblDesc.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDesc.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDesc.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblDesc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDesc.Location = New System.Drawing.Point(0, 248)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDesc.Size = New System.Drawing.Size(216, 56)
        Me.lblDesc.TabIndex = 2
        Me.lblDesc.Tag = "NOLANG"
        Me.lblDesc.UseMnemonic = False
        '
        'splitVertical
        '
        Me.splitVertical.Location = New System.Drawing.Point(216, 0)
        Me.splitVertical.Name = "splitVertical"
        Me.splitVertical.Size = New System.Drawing.Size(4, 304)
        Me.splitVertical.TabIndex = 12
        Me.splitVertical.TabStop = False
        '
        'picDetails
        '
        Me.picDetails.Controls.Add(Me.lsvModule)
        Me.picDetails.Controls.Add(Me.lblPath)
        Me.picDetails.Controls.Add(Me.lblModule)
        Me.picDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picDetails.Location = New System.Drawing.Point(220, 0)
        Me.picDetails.Name = "picDetails"
        Me.picDetails.Size = New System.Drawing.Size(508, 304)
        Me.picDetails.TabIndex = 13
        '
        'lsvModule
        '
        Me.lsvModule.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader4, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lsvModule.ContextMenu = Me.cmnModule
        Me.lsvModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvModule.FullRowSelect = True
        Me.lsvModule.GridLines = True
        Me.lsvModule.HideSelection = False
        Me.lsvModule.LargeImageList = Me.imgTree
        Me.lsvModule.Location = New System.Drawing.Point(0, 19)
        Me.lsvModule.MultiSelect = False
        Me.lsvModule.Name = "lsvModule"
        Me.lsvModule.Size = New System.Drawing.Size(508, 229)
        Me.lsvModule.SmallImageList = Me.imgTree
        Me.lsvModule.TabIndex = 11
        Me.lsvModule.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Gerät"
        Me.ColumnHeader1.Width = 211
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Protokoll"
        Me.ColumnHeader4.Width = 100
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Hersteller"
        Me.ColumnHeader2.Width = 182
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Gruppe"
        Me.ColumnHeader3.Width = 47
        '
        'cmnModule
        '
        Me.cmnModule.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnModuleInfo, Me.mnModuleAdd})
        '
        'mnModuleInfo
        '
        Me.mnModuleInfo.Index = 0
        Me.mnModuleInfo.Text = "&Info"
        '
        'mnModuleAdd
        '
        Me.mnModuleAdd.Index = 1
        Me.mnModuleAdd.Text = "&Hinzufügen"
        '
        'lblPath
        '
        Me.lblPath.BackColor = System.Drawing.SystemColors.Control
        Me.lblPath.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPath.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPath.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPath.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPath.Location = New System.Drawing.Point(0, 0)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPath.Size = New System.Drawing.Size(508, 19)
        Me.lblPath.TabIndex = 9
        Me.lblPath.Tag = "NOLANG"
        Me.lblPath.UseMnemonic = False
        '
        'lblModule
        '
        Me.lblModule.BackColor = System.Drawing.SystemColors.Info
        Me.lblModule.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblModule.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblModule.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblModule.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblModule.Location = New System.Drawing.Point(0, 248)
        Me.lblModule.Name = "lblModule"
        Me.lblModule.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblModule.Size = New System.Drawing.Size(508, 56)
        Me.lblModule.TabIndex = 3
        Me.lblModule.Tag = "NOLANG"
        Me.lblModule.UseMnemonic = False
        '
        'ctrlDeviceCatalogue
        '
        Me.Controls.Add(Me.picDetails)
        Me.Controls.Add(Me.splitVertical)
        Me.Controls.Add(Me.picTree)
        Me.Name = "ctrlDeviceCatalogue"
        Me.Size = New System.Drawing.Size(728, 304)
        Me.picTree.ResumeLayout(False)
        Me.pnlTab.ResumeLayout(False)
        Me.tabSort.ResumeLayout(False)
        Me.TabPageCompany.ResumeLayout(False)
        Me.TabPageTyp.ResumeLayout(False)
        Me.TabPageGroup.ResumeLayout(False)
        Me.TabPageProtocol.ResumeLayout(False)
        Me.pnlShowHidden.ResumeLayout(False)
        Me.picDetails.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
