Imports PWUtil

Partial Class ctrlProject
    Inherits ctrlPWBase

#Region " Dispose "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            m_Disposed = True
            m_Language = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents imgTree As System.Windows.Forms.ImageList

    Friend WithEvents treeProject As ctrlTreeView

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ctrlProject))
        Me.imgTree = New System.Windows.Forms.ImageList(Me.components)
        Me.treeProject = New ctrlTreeView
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
        Me.treeProject.ShowRootLines = False
        Me.treeProject.Size = New System.Drawing.Size(136, 240)
        Me.treeProject.TabIndex = 0
        '
        'ctrlProject
        '
        Me.Controls.Add(Me.treeProject)
        Me.Name = "ctrlProject"
        Me.Size = New System.Drawing.Size(136, 240)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
