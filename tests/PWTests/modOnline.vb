''' <summary>
''' What the online and import tests share: a sensor under a channel of the stand-in communication
''' driver, nodes found by caption or in the project tree, and the user's Abbrechen on a progress
''' window at a chosen moment.
''' </summary>
Public Module modOnline

    ''' <summary>
    ''' Adds the communication driver (which brings its two channels) at the root and a sensor under
    ''' its first channel; returns the sensor's node.
    ''' </summary>
    Public Function AddSensor(ByVal main As TestMain) As IPACTwareProjectNode
        main.Kernel.Project.AddProjectNode("", "", CatalogueId(main, "pw-comm"), "")
        main.Kernel.Project.AddProjectNode(Id(Node(main, "pw-channel")), "", CatalogueId(main, "pw-sensor"), "")
        Return Node(main, "pw-sensor")
    End Function

    Public Function CatalogueId(ByVal main As TestMain, ByVal name As String) As String
        For i As Integer = 1 To main.Kernel.Catalogue.Count
            If main.Kernel.Catalogue.Item(i).Name = name Then Return Id(main.Kernel.Catalogue.Item(i))
        Next
        Return ""
    End Function

    ''' <summary>The first project node with this caption.</summary>
    Public Function Node(ByVal main As TestMain, ByVal caption As String) As IPACTwareProjectNode
        Return NodesOf(main, caption).FirstOrDefault
    End Function

    Public Function Id(ByVal obj As Object) As String
        Return CType(obj, IPACTwareDescriptor).id
    End Function

    ''' <summary>
    ''' The project tree's entry for node, once the tree has taken in what it was told (it updates
    ''' through the message queue).
    ''' </summary>
    Public Function ProjectTreeNode(ByVal main As TestMain, ByVal node As IPACTwareProjectNode) As TreeNode
        Pump()
        Return TreeNodeOf(Find(Of TreeView)(main, "treeProject"), Id(node))
    End Function

    ''' <summary>
    ''' Clicks Abbrechen of the progress window once the kernel's log receives text (a driver's
    ''' report). The click waits in the message queue until the job's next progress step.
    ''' </summary>
    Public Sub CancelWhenLogged(ByVal text As String)
        PWBOLog.AddEventSink(New clsCancelWhenLogged With {.Text = text})
    End Sub

    Private Class clsCancelWhenLogged
        Inherits clsPWBase
        Implements IPACTwareLogEvents
        Public Text As String

        Public Sub OnAdd(ByVal id As String) Implements IPACTwareLogEvents.OnAdd
            If PWBOLog.LogItem(id).Description = Text Then
                Text = Nothing
                Dim frm As Form = Application.OpenForms.Cast(Of Form).Last(Function(f) f.Controls.OfType(Of ProgressBar).Any)
                frm.BeginInvoke(New MethodInvoker(AddressOf frm.Controls.OfType(Of Button).First.PerformClick))
            End If
        End Sub

        Public Sub OnClear() Implements IPACTwareLogEvents.OnClear
        End Sub
    End Class
End Module

''' <summary>
''' A listener of the project and of a node that notes what it is told: "Add refid id",
''' "Upload id", "Download id", "Start id" and "End id" (a project download started and ended).
''' </summary>
Public Class clsEventLog
    Inherits clsPWBase
    Implements IPACTwareProjectEvents, IPACTwareProjectNodeIntEvents
    Public Events As New List(Of String)

    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnAddProjectNode
        Events.Add("Add " & refid & " " & id)
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnUploadNode
        Events.Add("Upload " & id)
    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnDownloadNode
        Events.Add("Download " & id)
    End Sub

    Public Sub OnStartProjectDownload(ByVal nodeid As String) Implements IPACTwareProjectNodeIntEvents.OnStartProjectDownload
        Events.Add("Start " & nodeid)
    End Sub

    Public Sub OnEndProjectDownload(ByVal nodeid As String) Implements IPACTwareProjectNodeIntEvents.OnEndProjectDownload
        Events.Add("End " & nodeid)
    End Sub

    Public Function Valid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements IPACTwareProjectEvents.AddProjectNodeValid
        Return True
    End Function

    Public Function Valid(ByVal refid As String, ByVal id As String) As Boolean Implements IPACTwareProjectEvents.RemoveProjectNodeValid
        Return True
    End Function

    Public Function Valid(ByVal id As String) As Boolean Implements IPACTwareProjectEvents.DisconnectNodeValid
        Return True
    End Function

    Public Sub Other(ByVal id As String) Implements IPACTwareProjectEvents.OnConnectNode, IPACTwareProjectEvents.OnDisconnectNode, IPACTwareProjectEvents.OnProjectNameChanged,
        IPACTwareProjectNodeIntEvents.OnConnect, IPACTwareProjectNodeIntEvents.OnDisConnect, IPACTwareProjectNodeIntEvents.OnDownload, IPACTwareProjectNodeIntEvents.OnUpload, IPACTwareProjectNodeIntEvents.OnTerminateApplication
    End Sub

    Public Sub Other(ByVal id As String, ByVal value As Boolean) Implements IPACTwareProjectEvents.OnSaveProjectNode
    End Sub

    Public Sub Other(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnRemoveProjectNode
    End Sub

    Public Sub Other(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements IPACTwareProjectEvents.OnMoveProjectNode
    End Sub

    Public Sub Other(ByVal changed As Boolean) Implements IPACTwareProjectEvents.OnChanged
    End Sub
End Class
