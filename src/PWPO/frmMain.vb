''' <summary>
''' The main window and UI kernel. It starts the kernel, loads the add-ins listed in the registry,
''' hosts every view (as an MDI child window), dialog and progress window the parts ask for, and
''' terminates the kernel when it closes.
''' </summary>
Public Class frmMain
    Inherits Form
    Implements IPACTwareUIKernel
    Implements IPACTwareWindowCollection
    Implements IPACTwareAddinKernelEvents
    Implements IPACTwareUIKernelAction
    Implements IPACTwareProjectEvents
    Implements IPACTwareDescriptor

    ''' <summary>
    ''' Registry root under LocalMachine. Start appends "Addins" to it, enumerates the names there
    ''' and reads one value per name; that string is the type name handed to CreateObject.
    ''' </summary>
    Private Const CREGPATH As String = "Software\PACTware\PACTware 3.0\"
    ''' <summary>
    ''' Returned by the Language property. The project add-in copies it into its own Language setter
    ''' during Initialise.
    ''' </summary>
    Private Const CLANGUAGE As Integer = 1031

    ''' <summary>
    ''' A fresh GUID for each form instance, exposed as the descriptor id.
    ''' </summary>
    Private m_Id As String = clsGuid.GetGuid()
    ''' <summary>
    ''' Nothing until Start succeeds and again after OnFormClosing terminates the kernel;
    ''' OnFormClosing uses that to skip the shutdown steps.
    ''' </summary>
    Private m_Kernel As IPACTwareKernelInt
    ''' <summary>
    ''' Windows keyed by their window id. OpenWindow and ShowProgressWindow add entries,
    ''' RemoveWindow and a failed control Initialise remove them, and Item looks them up.
    ''' </summary>
    Private m_Windows As New clsCollection
    ''' <summary>
    ''' UI event sinks keyed by their descriptor id; OnShown walks them once.
    ''' </summary>
    Private m_Sinks As New clsCollection
    ''' <summary>
    ''' Loaded add-ins keyed by descriptor id, in registry enumeration order. They feed the view and
    ''' help menus and are replaced by an empty collection once they are unloaded on close.
    ''' </summary>
    Private m_Addins As New clsCollection
    ''' <summary>
    ''' Together with m_Changed, the only input of UpdateCaption; both are set from project events.
    ''' </summary>
    Private m_ProjectName As String = ""
    Private m_Changed As Boolean
    Private m_Menu As New MenuStrip
    Private m_FileMenu As New ToolStripMenuItem("&Datei")
    Private m_ViewMenu As New ToolStripMenuItem("&Ansicht")
    Private m_WindowMenu As New ToolStripMenuItem("&Fenster")
    Private m_HelpMenu As New ToolStripMenuItem("&Hilfe")

    ''' <summary>
    ''' The menu handlers read m_Kernel only when clicked, so they work once Start has created the
    ''' kernel in OnLoad.
    ''' </summary>
    Public Sub New()
        Me.Size = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.IsMdiContainer = True
        ' An empty name with interactive mode; OnFormClosing makes the same call to ask about a
        ' changed project.
        m_FileMenu.DropDownItems.Add("&Neu", Nothing, Sub() CType(m_Kernel, IPACTwareAction).NewProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE))
        m_FileMenu.DropDownItems.Add("Ö&ffnen...", Nothing, Sub() CType(m_Kernel, IPACTwareAction).OpenProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE))
        ' Speichern passes the current project name, Speichern unter an empty one.
        m_FileMenu.DropDownItems.Add("&Speichern", Nothing, Sub() CType(m_Kernel, IPACTwareAction).SaveProject(m_Kernel.Project.Name))
        m_FileMenu.DropDownItems.Add("Speichern &unter...", Nothing, Sub() CType(m_Kernel, IPACTwareAction).SaveProject(""))
        m_FileMenu.DropDownItems.Add(New ToolStripSeparator)
        m_FileMenu.DropDownItems.Add("&Beenden", Nothing, Sub() Me.Close())
        m_WindowMenu.DropDownItems.Add("&Nebeneinander", Nothing, Sub() Me.LayoutMdi(MdiLayout.TileVertical))
        ' Start later inserts Gerät at index 2 and, for an administrator, Extras at 3, giving
        ' Datei, Ansicht, Gerät, Extras, Fenster, Hilfe.
        m_Menu.Items.AddRange(New ToolStripItem() {m_FileMenu, m_ViewMenu, m_WindowMenu, m_HelpMenu})
        Me.Controls.Add(m_Menu)
        Me.MainMenuStrip = m_Menu
        ' With no project name yet, the caption reads "Neues Projekt".
        Call UpdateCaption()
    End Sub

    ''' <summary>
    ''' Starts the kernel (which asks for the login) and the add-ins. False when the kernel did not
    ''' start, a cancelled login among others.
    ''' </summary>
    Public Function Start() As Boolean
        Dim blnRet As Boolean = False
        Dim addin As IPACTwareAddinKernel
        Dim colNames As Collection
        Try
            TraceIn()
            ' A new kernel on each call; Initialise gets this form, so the kernel can call back
            ' into the UI methods below.
            m_Kernel = New PWBO.clsPWBO
            If m_Kernel.Initialise(Me) Then
                ' Registered so the caption follows the project; OnFormClosing removes it again
                ' before Terminate.
                m_Kernel.Project.AddEventSink(Me)
                ' Nothing when the key is absent, which leaves the add-in collection empty while
                ' the menus are still built.
                colNames = clsRegistry.EnumerateSections(Microsoft.Win32.Registry.LocalMachine, CREGPATH & "Addins")
                If Not colNames Is Nothing Then
                    For Each strName As String In colNames
                        ' LoadAddin returns Nothing for any add-in that fails to create or
                        ' initialise, and that add-in is skipped.
                        addin = LoadAddin(CStr(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, CREGPATH & "Addins", strName, "", "")))
                        If Not addin Is Nothing Then
                            ' The add-in must also implement the descriptor interface, or CType
                            ' throws and Start returns False.
                            m_Addins.Add(addin, CType(addin, IPACTwareDescriptor).id)
                        End If
                    Next
                End If
                ' Both menus are built after every add-in has loaded. Only the view menu is
                ' rebuilt later, through OnMenuChanged.
                Call BuildViewMenu()
                Call BuildHelpMenu()
                Dim mnuProject As New ToolStripMenuItem("&Gerät")
                ' An empty id with childs True makes the Gerät entries act on the whole project.
                Call AddOnlineItems(mnuProject.DropDownItems, "", True)
                m_Menu.Items.Insert(2, mnuProject)
                ' The role is read once here, so Extras appears only if the user was an
                ' administrator at start.
                If m_Kernel.UserRole = PACTwareEnumUserRole.pcrAdministrator Then
                    Dim mnuExtras As New ToolStripMenuItem("E&xtras")
                    ' The user administration opens modally through OpenWindow, with the kernel's
                    ' UserAuthentication object as the source, so that object must name its
                    ' control.
                    mnuExtras.DropDownItems.Add("&Benutzerverwaltung...", Nothing, Sub() ShowModalWindow(CType(m_Kernel.UserAuthentication, IPACTwareDescriptor), PACTwareEnumUserinterfaceType.puiForm, ""))
                    m_Menu.Items.Insert(3, mnuExtras)
                End If
                blnRet = True
            Else
                ' Cleared so that the Close in OnLoad does not run the shutdown steps in
                ' OnFormClosing.
                m_Kernel = Nothing
            End If
            TraceOut()
        Catch ex As Exception
            ' An exception leaves blnRet False, and OnLoad then closes the form.
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Private Function LoadAddin(ByVal typename As String) As IPACTwareAddinKernel
        Dim addin As IPACTwareAddinKernel = Nothing
        Try
            ' Late-bound creation by name. An object that lacks the add-in interface becomes
            ' Nothing through TryCast.
            addin = TryCast(CreateObject(typename), IPACTwareAddinKernel)
            If Not addin Is Nothing Then
                ' An add-in whose Initialise returns False is dropped and never added to m_Addins.
                If Not addin.Initialise(Me) Then addin = Nothing
            End If
        Catch ex As Exception
            ShowExeption(ex)
            addin = Nothing
        End Try
        Return addin
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Start runs here, after the base load. On failure Close triggers OnFormClosing, which
        ' returns early because m_Kernel is Nothing.
        If Not Start() Then
            Me.Close()
        End If
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Each registered sink hears OnInitialisedFinished once, after the form is first
        ' displayed.
        For Each sink As IPACTwareUIKernelEvents In m_Sinks
            sink.OnInitialisedFinished()
        Next
    End Sub

    ''' <summary>
    ''' A changed project is asked for as File → New asks (Abbrechen keeps the program open). Then
    ''' the add-ins unload, while their windows still exist, the windows close and the kernel
    ''' terminates.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' The base runs first, so handlers that set Cancel stop the shutdown before any step
        ' below.
        MyBase.OnFormClosing(e)
        If e.Cancel Or m_Kernel Is Nothing Then Exit Sub
        Try
            TraceIn()
            ' NewProject returns False when the user cancels the question, which keeps the program
            ' open; an unchanged project skips the question.
            If m_Kernel.Project.Changed Then e.Cancel = Not CType(m_Kernel, IPACTwareAction).NewProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE)
            If e.Cancel Then Exit Sub
            For Each addin As IPACTwareAddinKernel In m_Addins
                addin.Unload()
            Next
            ' A fresh collection, so no unloaded add-in is reached through m_Addins again.
            m_Addins = New clsCollection
            ' Each window is asked once, whether or not it goes.
            Dim colOpen As New List(Of IPACTwareWindow)
            ' The snapshot lets each Unload change m_Windows without disturbing this loop.
            For Each wnd As IPACTwareWindow In m_Windows
                colOpen.Add(wnd)
            Next
            For Each wnd As IPACTwareWindow In colOpen
                wnd.Unload()
            Next
            m_Kernel.Project.RemoveEventSink(Me)
            ' The project sink is removed before Terminate. Clearing m_Kernel afterwards makes a
            ' later closing attempt return early.
            m_Kernel.Terminate()
            m_Kernel = Nothing
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#Region "Menus"
    ''' <summary>
    ''' An entry whose add-in names a control for it opens that view; any other entry is the
    ''' add-in's own command.
    ''' </summary>
    Private Sub BuildViewMenu()
        Dim menu As IPACTwareMenu
        Dim mi As ToolStripMenuItem
        ' Cleared first, so a rebuild from OnMenuChanged replaces the entries instead of appending
        ' to them.
        m_ViewMenu.DropDownItems.Clear()
        For Each addin As IPACTwareAddinKernel In m_Addins
            ' Nothing means the add-in adds no view entries.
            menu = addin.GetMenu(PACTwareEnumMenuTyp.PMTViewMenu, Nothing)
            If Not menu Is Nothing Then
                ' Menu items are read from index 1 to Count.
                For i As Integer = 1 To CInt(menu.Count)
                    Dim item As IPACTwareMenuItem = menu.Item(i)
                    ' src and item are declared inside the loops, so each Click handler keeps its
                    ' own add-in and item.
                    Dim src As IPACTwareAddinKernel = addin
                    mi = New ToolStripMenuItem(item.Caption)
                    ' Checked and Enabled are copied only when the menu is built; later changes
                    ' show after the next rebuild.
                    mi.Checked = item.Checked
                    mi.Enabled = item.Enabled
                    AddHandler mi.Click, Sub() RunMenuItem(src, item)
                    m_ViewMenu.DropDownItems.Add(mi)
                Next
            End If
        Next
    End Sub

    Private Sub RunMenuItem(ByVal addin As IPACTwareAddinKernel, ByVal item As IPACTwareMenuItem)
        ' Example: the project add-in's view entry has UiTyp PUITView, for which it returns
        ' "ctrlProject", so ShowWindow opens that control; an empty progid falls to
        ' StartApplication.
        If CType(addin, IPACTwareControlInformation).GetUserInterfaceProgId(item.UiTyp, item.UiTypInfo) <> "" Then
            ShowWindow(CType(addin, IPACTwareDescriptor), item.UiTyp, item.UiTypInfo)
        Else
            addin.StartApplication(item.UiTyp, item.UiTypInfo)
        End If
    End Sub

    ''' <summary>
    ''' One About entry for each add-in that names a control for it.
    ''' </summary>
    Private Sub BuildHelpMenu()
        ' Entries are appended without clearing, and only Start calls this method.
        For Each addin As IPACTwareAddinKernel In m_Addins
            Dim src As IPACTwareDescriptor = CType(addin, IPACTwareDescriptor)
            ' The project add-in answers "ctrlAbout" for PUITAbout, so it gets an entry.
            If CType(addin, IPACTwareControlInformation).GetUserInterfaceProgId(PACTwareEnumUserinterfaceType.PUITAbout, "") <> "" Then
                m_HelpMenu.DropDownItems.Add("Info über " & CType(addin, IPACTwareInfomation).Name & "...", Nothing, Sub() ShowModalWindow(src, PACTwareEnumUserinterfaceType.PUITAbout, ""))
            End If
        Next
    End Sub

    Public Sub OnMenuChanged(ByVal addin As IPACTwareAddinKernel, ByVal typ As PACTwareEnumMenuTyp) Implements IPACTwareAddinKernelEvents.OnMenuChanged
        ' Only view menu changes are handled; other menu types are ignored.
        If typ = PACTwareEnumMenuTyp.PMTViewMenu Then
            Call BuildViewMenu()
        End If
    End Sub

    Private Sub UpdateCaption()
        ' Example: name "Demo" and changed gives "Demo *"; an empty name, unchanged, gives "Neues
        ' Projekt".
        Me.Text = IIf(m_ProjectName = "", "Neues Projekt", m_ProjectName) & IIf(m_Changed, " *", "")
    End Sub
#End Region

#Region "IPACTwareUIKernel"
    Public ReadOnly Property Language() As Integer Implements IPACTwareUIKernel.Language
        Get
            Return CLANGUAGE
        End Get
    End Property

    Public Function PACTwareKernel() As IPACTwareKernel Implements IPACTwareUIKernel.PACTwareKernel
        ' Nothing before Start succeeds and after the form has closed.
        Return m_Kernel
    End Function

    Public Function AddEventSink(ByVal sink As IPACTwareUIKernelEvents) As Boolean Implements IPACTwareUIKernel.AddEventSink
        ' The sink must also implement the descriptor interface; its id is the key, so
        ' RemoveEventSink finds it by the same id.
        Return m_Sinks.Add(sink, CType(sink, IPACTwareDescriptor).id)
    End Function

    Public Function RemoveEventSink(ByVal sink As IPACTwareUIKernelEvents) As Boolean Implements IPACTwareUIKernel.RemoveEventSink
        Return m_Sinks.Remove(CType(sink, IPACTwareDescriptor).id)
    End Function

    Public Function ShowWindow(ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareUIKernel.ShowWindow
        Return OpenWindow(srcobj, typ, typinfo, False)
    End Function

    Public Function ShowModalWindow(ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareUIKernel.ShowModalWindow
        Return OpenWindow(srcobj, typ, typinfo, True)
    End Function

    Public Overridable Function ShowProgressWindow(ByVal sink As IPACTwareWindowEvents, ByVal title As String) As String Implements IPACTwareUIKernel.ShowProgressWindow
        ' A progress window is built from the caller's sink and title instead of a control, and it
        ' is registered so Item finds it while it is shown.
        Dim wnd As New clsWindow(Me, sink, title)
        m_Windows.Add(wnd, wnd.id)
        ' ShowModal blocks until the window closes, so the id is returned only after that.
        Call ShowModal(wnd)
        Return wnd.id
    End Function

    Public Overridable Function ShowMessageBox(ByVal owner As Object, ByVal text As String, ByVal title As String, ByVal buttons As PACTwareEnumMessageTypes) As PACTwareEnumMessageReturn Implements IPACTwareUIKernel.ShowMessageBox
        ' The button and result values are cast straight between the enums and MsgBoxStyle, so
        ' both sides must share the same numbers.
        Return CType(MsgBox(text, CType(buttons, MsgBoxStyle), title), PACTwareEnumMessageReturn)
    End Function

    ''' <summary>
    ''' The node's online entries, then the windows its device object offers for it.
    ''' </summary>
    Public Sub ShowDeviceMenu(ByVal node As IPACTwareProjectNode) Implements IPACTwareUIKernel.ShowDeviceMenu
        ' A new context menu is built on each call and shown at the cursor.
        Dim mnuDevice As New ContextMenuStrip
        Dim device As IPACTwareDescriptor
        Dim menu As IPACTwareMenu
        Try
            TraceIn()
            If Not node Is Nothing Then
                ' childs False makes these entries act on this node alone.
                Call AddOnlineItems(mnuDevice.Items, CType(node, IPACTwareDescriptor).id, False)
                device = node.CatalogueObject.DeviceObject
                ' Late-bound call: the device object must expose a GetMenu that takes the node.
                menu = CObj(device).GetMenu(node)
                mnuDevice.Items.Add(New ToolStripSeparator)
                For i As Integer = 1 To CInt(menu.Count)
                    Dim item As IPACTwareMenuItem = menu.Item(i)
                    ' Each entry opens a window with the device object as its source, so the
                    ' control comes from the device's progid.
                    mnuDevice.Items.Add(item.Caption, Nothing, Sub() ShowWindow(device, item.UiTyp, item.UiTypInfo))
                Next
                mnuDevice.Show(Cursor.Position)
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Connect, disconnect, upload and download of one node (or, for id "", of the whole project)
    ''' through the kernel.
    ''' </summary>
    Private Sub AddOnlineItems(ByVal items As ToolStripItemCollection, ByVal id As String, ByVal childs As Boolean)
        ' The lambdas capture id and childs; disconnect takes the id only.
        items.Add("&Verbindung aufbauen", Nothing, Sub() m_Kernel.Project.ConnectNode(id, childs))
        items.Add("Verbindung &trennen", Nothing, Sub() m_Kernel.Project.DisconnectNode(id))
        items.Add("&Laden vom Gerät", Nothing, Sub() m_Kernel.Project.UploadNode(id, childs))
        items.Add("&Speichern ins Gerät", Nothing, Sub() m_Kernel.Project.DownloadNode(id, childs))
    End Sub

    ''' <summary>
    ''' Opens the node's window of typ, which its device object names.
    ''' </summary>
    Public Function DoProjectNodeAction(ByVal node As IPACTwareProjectNode, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean Implements IPACTwareUIKernelAction.DoProjectNodeAction
        ' True when a window was shown. The project tree calls this on a double-click with the
        ' Properties type.
        Return ShowWindow(node.CatalogueObject.DeviceObject, typ, typinfo) <> ""
    End Function

    ''' <summary>
    ''' srcobj names the control's class; it is looked for among the types of srcobj's own
    ''' assembly, else created by that name. Returns the window id, "" when nothing was shown.
    ''' </summary>
    Private Function OpenWindow(ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String, ByVal modal As Boolean) As String
        Dim strRet As String = ""
        Dim strProgId As String
        Dim ctrl As Control = Nothing
        Dim wnd As clsWindow
        Try
            TraceIn()
            ' An empty progid shows nothing and leaves the result "".
            strProgId = CType(srcobj, IPACTwareControlInformation).GetUserInterfaceProgId(typ, typinfo)
            ' Modal requests always create a new window; only non-modal views are reused.
            If strProgId <> "" And Not modal Then
                ' An add-in's view that is open already comes to the front.
                For Each wnd In m_Windows
                    ' Reuse needs an add-in source, the same source object, the same typinfo and
                    ' an MDI child container. Example: a second click on the project view entry
                    ' activates the open tree. Device windows open anew each time.
                    If TypeOf srcobj Is IPACTwareAddinKernel And wnd.Source Is srcobj And wnd.TypInfo = typinfo And CType(wnd.Container, Form).IsMdiChild Then
                        CType(wnd.Container, Form).Activate()
                        Return wnd.id
                    End If
                Next
            End If
            If strProgId <> "" Then
                ' The source's assembly chain is searched first; CreateObject by name is the
                ' fallback.
                ctrl = CreateControl(srcobj.GetType, strProgId)
                If ctrl Is Nothing Then ctrl = CType(CreateObject(strProgId), Control)
                wnd = New clsWindow(Me, ctrl, Not modal)
                wnd.Source = srcobj
                wnd.TypInfo = typinfo
                ' The window is registered before the control's Initialise and removed again if
                ' that returns False.
                m_Windows.Add(wnd, wnd.id)
                ' The control receives the window as its event sink and srcobj as its source. The
                ' project tree casts them to IPACTwareWindow and clsAddin.
                If wnd.Control.Initialise(wnd, srcobj, typ, typinfo) Then
                    strRet = wnd.id
                    ' When the control set no caption, the source's name is used.
                    If wnd.Caption = "" And TypeOf srcobj Is IPACTwareInfomation Then
                        wnd.Caption = CType(srcobj, IPACTwareInfomation).Name
                    End If
                    If modal Then
                        Call ShowModal(wnd)
                    Else
                        CType(wnd.Container, Form).Show()
                    End If
                Else
                    m_Windows.Remove(wnd.id)
                End If
            End If
            TraceOut()
        Catch ex As Exception
            ' The exception is reported, and whatever strRet holds at that point is returned.
            ShowExeption(ex)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' The control class named progid in the assembly of srcobj's class, else of its base classes
    ''' (so a part may name its own control, or PWUtil's).
    ''' </summary>
    Private Function CreateControl(ByVal srctype As Type, ByVal progid As String) As Control
        ' The loop runs once per class in the chain, up to Object, whose assembly is searched too;
        ' then BaseType is Nothing and the loop ends.
        While Not srctype Is Nothing
            For Each t As Type In srctype.Assembly.GetTypes
                ' Names compare without case and the type must derive from Control. Example:
                ' "ctrlproject" finds ctrlProject. The first match in GetTypes order wins.
                If String.Compare(t.Name, progid, True) = 0 And GetType(Control).IsAssignableFrom(t) Then
                    ' The matched class needs a public parameterless constructor.
                    Return CType(Activator.CreateInstance(t), Control)
                End If
            Next
            srctype = srctype.BaseType
        End While
        Return Nothing
    End Function

    Private Sub ShowModal(ByVal wnd As clsWindow)
        Dim frm As Form = CType(wnd.Container, Form)
        ' The form is the dialog's owner only while it is visible.
        If Me.Visible Then
            frm.ShowDialog(Me)
        Else
            frm.ShowDialog()
        End If
        ' Runs only after the dialog has closed.
        wnd.Closed()
    End Sub

    Friend Sub RemoveWindow(ByVal wnd As clsWindow)
        m_Windows.Remove(wnd.id)
    End Sub

    Public Function Item(ByVal id As String) As IPACTwareWindow Implements IPACTwareWindowCollection.Item
        ' Looks the id up among the keys that OpenWindow and ShowProgressWindow used.
        Return CType(m_Windows.Item(id, Nothing), IPACTwareWindow)
    End Function
#End Region

#Region "IPACTwareDescriptor"
    Public ReadOnly Property id() As String Implements IPACTwareDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public ReadOnly Property typ() As PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
        Get
            ' The form reports itself as a view object.
            Return PACTwareEnumObjectTyp.PW_VIEW
        End Get
    End Property
#End Region

#Region "IPACTwareProjectEvents"
    ' The caption follows the project's name and changed state; the other events are not shown here.
    Public Sub OnProjectNameChanged(ByVal name As String) Implements IPACTwareProjectEvents.OnProjectNameChanged
        ' The caption is rebuilt on each name change.
        m_ProjectName = name
        Call UpdateCaption()
    End Sub

    Public Sub OnChanged(ByVal changed As Boolean) Implements IPACTwareProjectEvents.OnChanged
        m_Changed = changed
        Call UpdateCaption()
    End Sub

    ''' <summary>
    ''' This form never vetoes an add, a disconnect or a remove; these checks return True.
    ''' </summary>
    Public Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean Implements IPACTwareProjectEvents.AddProjectNodeValid
        Return True
    End Function

    Public Function DisconnectNodeValid(ByVal id As String) As Boolean Implements IPACTwareProjectEvents.DisconnectNodeValid
        Return True
    End Function

    Public Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean Implements IPACTwareProjectEvents.RemoveProjectNodeValid
        Return True
    End Function

    Public Sub OnAddProjectNode(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnAddProjectNode
    End Sub

    Public Sub OnConnectNode(ByVal id As String) Implements IPACTwareProjectEvents.OnConnectNode
    End Sub

    Public Sub OnDisconnectNode(ByVal id As String) Implements IPACTwareProjectEvents.OnDisconnectNode
    End Sub

    Public Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnDownloadNode
    End Sub

    Public Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String) Implements IPACTwareProjectEvents.OnMoveProjectNode
    End Sub

    Public Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String) Implements IPACTwareProjectEvents.OnRemoveProjectNode
    End Sub

    Public Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnSaveProjectNode
    End Sub

    Public Sub OnUploadNode(ByVal id As String, ByVal success As Boolean) Implements IPACTwareProjectEvents.OnUploadNode
    End Sub
#End Region
End Class
