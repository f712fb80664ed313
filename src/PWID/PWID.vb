Imports System.Drawing

' The interfaces through which the parts meet. Members are those the parts implement or call.

#Region "Descriptor and information"
''' <summary>
''' StartApplication in clsAddin casts an error item to this interface to read its id, so that cast
''' fails with an InvalidCastException for an item that does not also implement it.
''' </summary>
Public Interface IPACTwareDescriptor
    ''' <summary>
    ''' Used as a lookup key: clsAddin passes such an id to ErrorItem and compares a source's id
    ''' with its ignore list.
    ''' </summary>
    ReadOnly Property id() As String
    ReadOnly Property typ() As PACTwareEnumObjectTyp
End Interface

''' <summary>
''' clsAddin overrides only Name from this set, with the text SetLanguage reads in the current
''' language.
''' </summary>
Public Interface IPACTwareInfomation
    ReadOnly Property version() As String
    ReadOnly Property Company() As String
    ReadOnly Property CompanyIcon() As Icon
    ReadOnly Property Description() As String
    ReadOnly Property Icon() As Icon
    ReadOnly Property Name() As String
End Interface
#End Region

#Region "User interface"
''' <summary>
''' The host: the main window. It is also the IPACTwareWindowCollection of its windows.
''' </summary>
Public Interface IPACTwareUIKernel
    ''' <summary>
    ''' clsAddin.Initialise copies this LCID into its own Language, so the add-in starts in the
    ''' host's language.
    ''' </summary>
    ReadOnly Property Language() As Integer
    Function PACTwareKernel() As IPACTwareKernel
    ''' <summary>
    ''' Add-ins are sinks of this kind through IPACTwareAddinKernel, which inherits
    ''' IPACTwareUIKernelEvents.
    ''' </summary>
    Function AddEventSink(ByVal sink As IPACTwareUIKernelEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareUIKernelEvents) As Boolean
    ''' <summary>Asks srcobj for the control of typ and typinfo and shows it; returns the window id.</summary>
    Function ShowWindow(ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String
    ''' <summary>As ShowWindow, but returns only when the control has closed.</summary>
    Function ShowModalWindow(ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String
    ''' <summary>Calls sink.OnLoad and stays modal until the window is unloaded; returns the window id.</summary>
    Function ShowProgressWindow(ByVal sink As IPACTwareWindowEvents, ByVal title As String) As String
    Function ShowMessageBox(ByVal owner As Object, ByVal text As String, ByVal title As String, ByVal buttons As PACTwareEnumMessageTypes) As PACTwareEnumMessageReturn
    Sub ShowDeviceMenu(ByVal node As IPACTwareProjectNode)
End Interface

Public Interface IPACTwareUIKernelAction
    Function DoProjectNodeAction(ByVal node As IPACTwareProjectNode, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
End Interface

''' <summary>
''' Every add-in must implement all five handlers, because IPACTwareAddinKernel inherits them;
''' clsAddin only traces in each.
''' </summary>
Public Interface IPACTwareUIKernelEvents
    Sub OnInitialisedFinished()
    Sub OnShowDeviceMenu(ByVal seqid As String, ByVal item As IPACTwareMenuItem)
    Sub OnShowModalWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow)
    Sub OnShowProgressWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow)
    Sub OnShowWindow(ByVal seqid As String, ByVal wnd As IPACTwareWindow)
End Interface

''' <summary>
''' Item takes the window id that ShowWindow, ShowModalWindow and ShowProgressWindow return.
''' </summary>
Public Interface IPACTwareWindowCollection
    Function Item(ByVal id As String) As IPACTwareWindow
End Interface

Public Interface IPACTwareWindow
    Inherits IPACTwareDescriptor
    Property Caption() As String
    ''' <summary>Returns False when the user cancels.</summary>
    Function OnProgress(ByVal percent As Single, ByVal status As String) As Boolean
    ''' <summary>
    ''' For a progress window this ends the modal state in which ShowProgressWindow waits.
    ''' </summary>
    Function Unload() As Boolean
End Interface

''' <summary>
''' ShowProgressWindow calls OnLoad and waits until the window is unloaded, so the work started from
''' OnLoad has to end with wnd.Unload, or the caller keeps waiting.
''' </summary>
Public Interface IPACTwareWindowEvents
    Sub OnLoad(ByVal wnd As IPACTwareWindow)
    Sub OnUnload(ByVal wnd As IPACTwareWindow)
    Function UnloadValid(ByVal wnd As IPACTwareWindow) As Boolean
End Interface

''' <summary>
''' Initialise gets the same typ and typinfo pair that GetUserInterfaceProgId and ShowWindow take,
''' together with the source descriptor and the sink that is told of OnUnload.
''' </summary>
Public Interface IPACTwareControl
    Function Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
    Property Language() As Integer
    Function Unload() As Boolean
End Interface

Public Interface IPACTwareControlEvents
    Sub OnUnload()
End Interface

''' <summary>
''' Resolves a typ and typinfo pair to a control name; clsAddin answers an empty string where it has
''' no control. IPACTwareCatalogueNode inherits it, so catalogue nodes name their controls the same
''' way.
''' </summary>
Public Interface IPACTwareControlInformation
    Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String
End Interface

''' <summary>
''' Inherits IPACTwareUIKernelEvents, so an add-in is also a UI kernel event sink. In clsAddin,
''' Initialise must run before Language or GetMenu, since both rely on the language object it
''' creates.
''' </summary>
Public Interface IPACTwareAddinKernel
    Inherits IPACTwareUIKernelEvents
    Property Language() As Integer
    ReadOnly Property Typ() As PACTwareEnumAddinTyp
    Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean
    Function Unload() As Boolean
    ''' <summary>
    ''' May return Nothing; clsAddin does so for every menu type other than PMTViewMenu.
    ''' </summary>
    Function GetMenu(ByVal typ As PACTwareEnumMenuTyp, ByVal node As IPACTwareProjectNode) As IPACTwareMenu
    ''' <summary>
    ''' Gets the UiTyp and UiTypInfo pair of a menu item that has no control; clsAddin always
    ''' answers an empty string.
    ''' </summary>
    Function StartApplication(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String
    Function TerminateApplication(ByVal refid As String) As Boolean
End Interface

Public Interface IPACTwareAddinKernelEvents
    Sub OnMenuChanged(ByVal addin As IPACTwareAddinKernel, ByVal typ As PACTwareEnumMenuTyp)
End Interface

Public Interface IPACTwareMenu
    Sub Add(ByVal menuitem As IPACTwareMenuItem)
    ''' <summary>
    ''' Overloaded: an entry can be removed by position or by the item itself.
    ''' </summary>
    Sub Remove(ByVal index As Integer)
    Sub Remove(ByVal menuitem As IPACTwareMenuItem)
    ''' <summary>
    ''' Long here, while the other collections in this file count with Integer.
    ''' </summary>
    ReadOnly Property Count() As Long
    ''' <summary>
    ''' The index is an Object, so a number or another key type can be passed.
    ''' </summary>
    Function Item(ByVal index As Object) As IPACTwareMenuItem
End Interface

''' <summary>
''' clsAddin builds one with UiTyp PUITView and UiTypInfo CUIERRORMESSAGE; that pair goes back to
''' the add-in through StartApplication.
''' </summary>
Public Interface IPACTwareMenuItem
    ReadOnly Property Caption() As String
    ReadOnly Property Checked() As Boolean
    ReadOnly Property Enabled() As Boolean
    ReadOnly Property Icon() As Icon
    ReadOnly Property Parent() As IPACTwareMenuItem
    ReadOnly Property UiTyp() As PACTwareEnumUserinterfaceType
    ReadOnly Property UiTypInfo() As String
End Interface
#End Region

#Region "Kernel"
''' <summary>
''' Reached from the UI kernel through PACTwareKernel, and leads back to it through UserInterface.
''' </summary>
Public Interface IPACTwareKernel
    Function AddEventSink(ByVal sink As IPACTwareKernelEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareKernelEvents) As Boolean
    Property SelectedCatalogueNode() As IPACTwareCatalogueNode
    Property SelectedProjectNode() As IPACTwareProjectNode
    Property SelectedClipboardNode() As IPACTwareProjectNode
    Function Catalogue() As IPACTwareCatalogueNodeCollection
    Function Clipboard() As IPACTwareProject
    Function Database() As IPACTwareDatabase
    ''' <summary>
    ''' Both ByRef arguments are filled by the callee, so pass variables: an expression passed ByRef
    ''' gets a temporary copy and the result is lost.
    ''' </summary>
    Function GetLastError(ByRef errornum As Integer, ByRef errordesc As String) As Boolean
    Function Project() As IPACTwareProject
    Function UserInterface() As IPACTwareUIKernel
    Function UserAuthentication() As IPACTwareUserAuthentication
    ''' <summary>
    ''' UserName and UserRole also appear on IPACTwareUserAuthentication.
    ''' </summary>
    ReadOnly Property UserName() As String
    ReadOnly Property UserRole() As PACTwareEnumUserRole
    ReadOnly Property Language() As Integer
    Function DeviceObjects() As IPACTwareDeviceCollection
End Interface

''' <summary>
''' The kernel as its host and its own parts see it.
''' </summary>
Public Interface IPACTwareKernelInt
    Inherits IPACTwareKernel
    Function Initialise(ByVal kernel As IPACTwareUIKernel) As Boolean
    Sub Terminate()
    ''' <summary>
    ''' Shadows hides the read-only Language of IPACTwareKernel, so through this interface Language
    ''' can only be set; to read it, use an IPACTwareKernel reference.
    ''' </summary>
    Shadows WriteOnly Property Language() As Integer
    Function SaveDeviceCatalogue() As Boolean
End Interface

''' <summary>
''' IPACTwareKernelEvents inherits these, so every kernel event sink must implement the action
''' events as well.
''' </summary>
Public Interface IPACTwareActionEvents
    Sub OnChangeState(ByVal id As String, ByVal state As Boolean)
    Sub OnNewProject(ByVal success As Boolean)
    Sub OnOpenProject(ByVal success As Boolean)
    Sub OnSaveProject()
    Sub OnScanDeviceCatalgue(ByVal success As Boolean)
    Function ScanDeviceCatalogueValid() As Boolean
End Interface

Public Interface IPACTwareKernelEvents
    Inherits IPACTwareActionEvents
    Sub OnSelectCatalogueNode(ByVal node As IPACTwareCatalogueNode)
    Sub OnSelectProjectNode(ByVal node As IPACTwareProjectNode)
    Sub OnSelectClipboardNode(ByVal node As IPACTwareProjectNode)
End Interface

Public Interface IPACTwareAction
    ''' <summary>
    ''' Its sinks are IPACTwareActionEvents only, a narrower set than the sinks IPACTwareKernel
    ''' takes.
    ''' </summary>
    Function AddEventSink(ByVal sink As IPACTwareActionEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareActionEvents) As Boolean
    Function NewProject(ByVal name As String, ByVal mode As PACTwareEnumSaveMode) As Boolean
    Function OpenProject(ByVal name As String, ByVal mode As PACTwareEnumSaveMode) As Boolean
    Function SaveProject(ByVal name As String) As Boolean
    Function ScanDeviceCatalogue() As Boolean
End Interface

''' <summary>
''' modDebug.ShowData writes here through PWBOLog, with its debug object as source, mapping its
''' error and trace levels onto PACTwareEnumLogTyp and every other level to Info.
''' </summary>
Public Interface IPACTwareLog
    Sub Add(ByVal src As IPACTwareDescriptor, ByVal typ As PACTwareEnumLogTyp, ByVal desc As String)
    Function AddEventSink(ByVal sink As IPACTwareLogEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareLogEvents) As Boolean
    Sub Clear()
    ReadOnly Property LogCount() As Integer
    ''' <summary>
    ''' Takes an Object index, as ErrorItem does.
    ''' </summary>
    ReadOnly Property LogItem(ByVal id As Object) As IPACTwareLogDescriptor
End Interface

''' <summary>
''' Like the error sink, but with no acknowledge event.
''' </summary>
Public Interface IPACTwareLogEvents
    Sub OnAdd(ByVal id As String)
    Sub OnClear()
End Interface

''' <summary>
''' The same fields as IPACTwareErrorDescriptor, plus the level in Typ.
''' </summary>
Public Interface IPACTwareLogDescriptor
    ReadOnly Property Description() As String
    ReadOnly Property Id() As String
    ReadOnly Property Source() As IPACTwareDescriptor
    ReadOnly Property TimeStamp() As Date
    ReadOnly Property Typ() As PACTwareEnumLogTyp
End Interface

''' <summary>
''' clsAddin reaches it through PWBOError: it registers itself in Initialise, removes itself in
''' Unload, and reads entries through ErrorCount and ErrorItem. modDebug.ShowExeption calls Add with
''' the exception text.
''' </summary>
Public Interface IPACTwareErrorHandler
    Sub Acknowledge()
    ''' <summary>
    ''' modDebug passes its debug object as src; clsAddin reads an entry's Source.id to decide
    ''' whether the entry is shown.
    ''' </summary>
    Sub Add(ByVal src As IPACTwareDescriptor, ByVal desc As String)
    Function AddEventSink(ByVal sink As IPACTwareErrorhandlerEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareErrorhandlerEvents) As Boolean
    Sub Clear()
    ReadOnly Property ErrorCount() As Integer
    ''' <summary>
    ''' The Object index takes both forms clsAddin uses: the Integer ErrorCount, and the String id
    ''' that OnAdd receives.
    ''' </summary>
    ReadOnly Property ErrorItem(ByVal id As Object) As IPACTwareErrorDescriptor
    ReadOnly Property NewErrorPending() As Boolean
End Interface

''' <summary>
''' clsAddin acts only on OnAdd, which it resolves with ErrorItem(id); OnAcknowledge and OnClear
''' share one empty handler there.
''' </summary>
Public Interface IPACTwareErrorhandlerEvents
    Sub OnAcknowledge()
    Sub OnAdd(ByVal id As String)
    Sub OnClear()
End Interface

''' <summary>
''' Source is the part clsAddin checks against its ignore list; an item must also implement
''' IPACTwareDescriptor for the cast in StartApplication.
''' </summary>
Public Interface IPACTwareErrorDescriptor
    ReadOnly Property Description() As String
    ReadOnly Property Id() As String
    ReadOnly Property Source() As IPACTwareDescriptor
    ReadOnly Property TimeStamp() As Date
End Interface

Public Interface IPACTwareUserAuthentication
    ReadOnly Property ExtendedSettings() As String
    ReadOnly Property UserRole() As PACTwareEnumUserRole
    Function Initialise(ByVal kernel As IPACTwareKernel) As Boolean
    Sub Terminate()
    Property Language() As Integer
    ''' <summary>Returns pcrNone when the login was cancelled.</summary>
    Function Login(ByRef name As String, ByVal password As String, ByVal connect As String) As PACTwareEnumUserRole
    ReadOnly Property UserName() As String
End Interface
#End Region

#Region "Catalogue and devices"
''' <summary>
''' Inherits IPACTwareControlInformation, so each catalogue node names its own controls through
''' GetUserInterfaceProgId.
''' </summary>
Public Interface IPACTwareCatalogueNode
    Inherits IPACTwareDescriptor, IPACTwareControlInformation
    Function AddEventSink(ByVal sink As IPACTwareCatalogueNodeEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareCatalogueNodeEvents) As Boolean
    ReadOnly Property Description() As String
    ''' <summary>
    ''' The device object that creates project nodes for this catalogue node.
    ''' </summary>
    ReadOnly Property DeviceObject() As IPACTwareDevice
    ReadOnly Property DeviceTypeid() As String
    ReadOnly Property Group() As String
    ReadOnly Property Icon() As Icon
    Property Language() As Integer
    ReadOnly Property Name() As String
    ReadOnly Property PrivateNode() As Boolean
    ReadOnly Property RequiredProtocols() As IPACTwareProtocolCollection
    ReadOnly Property SupportedProtocols() As IPACTwareProtocolCollection
    Function UseCaseSupported(ByVal usecase As PACTwareEnumDeviceUseCase) As Boolean
    ReadOnly Property Vendor() As String
    Property Visible() As Boolean
End Interface

Public Interface IPACTwareCatalogueNodeEvents
    Sub OnChange(ByVal descriptor As IPACTwareDescriptor)
    Sub OnVisible(ByVal descriptor As IPACTwareDescriptor, ByVal flag As Boolean)
End Interface

Public Interface IPACTwareCatalogueNodeCollection
    ReadOnly Property Count() As Integer
    Function Item(ByVal index As Object) As IPACTwareCatalogueNode
End Interface

Public Interface IPACTwareProtocol
    ReadOnly Property Id() As String
    ReadOnly Property Name() As String
End Interface

Public Interface IPACTwareProtocolCollection
    Sub Add(ByVal item As IPACTwareProtocol)
    Sub Remove(ByVal item As IPACTwareProtocol)
    ReadOnly Property Count() As Integer
    Function Item(ByVal index As Object) As IPACTwareProtocol
End Interface

''' <summary>
''' A device object: it creates, moves and deletes the project nodes of its devices.
''' </summary>
Public Interface IPACTwareDevice
    Inherits IPACTwareDescriptor
    ''' <summary>
    ''' Takes the kernel, not the UI kernel that an add-in's Initialise gets.
    ''' </summary>
    Function Initialise(ByVal kernel As IPACTwareKernel) As Boolean
    Sub Terminate()
    Function AddEventSink(ByVal sink As IPACTwareDeviceEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareDeviceEvents) As Boolean
    Property Language() As Integer
    Function GetCatalogueNodes() As Boolean
    ''' <summary>
    ''' Takes a clipboard node and a catalogue node beside the parent, and returns only success.
    ''' </summary>
    Function CreateNode(ByVal parent As IPACTwareProjectNode, ByVal clipboard As IPACTwareProjectNode, ByVal cataloguenode As IPACTwareCatalogueNode) As Boolean
    ''' <summary>
    ''' Unlike CreateNode, it returns a String and takes the parent as a plain descriptor.
    ''' </summary>
    Function CreateNodeFromClipboardBlob(ByVal parentnode As IPACTwareDescriptor, ByVal data As String) As String
    Function MoveNode(ByVal node As IPACTwareProjectNode, ByVal newparentnode As IPACTwareProjectNode) As Boolean
    Function DeleteNode(ByVal node As IPACTwareProjectNode, ByVal deletepermanent As Boolean) As Boolean
End Interface

''' <summary>
''' What the kernel and the database ask of a device object besides IPACTwareDevice.
''' </summary>
Public Interface IPACTwareDeviceInt
    Inherits IPACTwareDevice
    Function CreateNodeFromBlob(ByVal parent As IPACTwareDescriptor, ByVal data As String) As Boolean
    Function CreateCatalogueNodeFromBlob(ByVal blob As String) As IPACTwareCatalogueNode
End Interface

Public Interface IPACTwareDeviceEvents
    Sub OnCreateNode(ByVal node As IPACTwareProjectNode)
    Sub OnDeleteNode(ByVal node As IPACTwareProjectNode)
    Sub OnGetCatalogueNodes(ByVal nodes As IPACTwareCatalogueNodeCollection)
    ''' <summary>
    ''' Carries both the new and the old parent, so a sink can update both sides without keeping its
    ''' own record.
    ''' </summary>
    Sub OnMoveNode(ByVal node As IPACTwareProjectNode, ByVal newparentnode As IPACTwareProjectNode, ByVal oldparentnode As IPACTwareProjectNode)
End Interface

Public Interface IPACTwareDeviceCollection
    ReadOnly Property Count() As Integer
    Function Item(ByVal index As Object) As IPACTwareDevice
End Interface
#End Region

#Region "Database"
Public Interface IPACTwareDatabase
    Function AddEventSink(ByVal sink As IPACTwareDatabaseEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareDatabaseEvents) As Boolean
    ''' <summary>
    ''' Takes both a source and a destination descriptor, as UnLockData does.
    ''' </summary>
    Function LockData(ByVal srcobj As IPACTwareDescriptor, ByVal destobj As IPACTwareDescriptor) As Boolean
    Function UnLockData(ByVal srcobj As IPACTwareDescriptor, ByVal destobj As IPACTwareDescriptor) As Boolean
    Function AddPersistentObject(ByVal data As IPACTwareDescriptor) As Boolean
    Function RemovePersistentObject(ByVal data As IPACTwareDescriptor) As Boolean
    Function Initialise(ByVal kernel As IPACTwareKernel) As Boolean
    Sub Terminate()
    Property Language() As Integer
    Function LoadData(ByVal name As String) As Boolean
    Function SaveData(ByVal name As String) As Boolean
    Function SaveSingleProjectNode(ByVal node As IPACTwareProjectNode) As Boolean
End Interface

''' <summary>
''' Declares no members beyond those of IPACTwareDatabase.
''' </summary>
Public Interface IPACTwareDatabaseInt
    Inherits IPACTwareDatabase
End Interface

Public Interface IPACTwareDatabaseEvents
    Sub OnLoadData(ByVal name As String)
    Sub OnLockData(ByVal ThisObject As IPACTwareDescriptor)
    Sub OnSaveData(ByVal name As String)
    ''' <summary>
    ''' The only member here that returns a value, so every sink has to answer the unlock with a
    ''' Boolean.
    ''' </summary>
    Function OnUnLockData(ByVal ThisObject As IPACTwareDescriptor) As Boolean
End Interface

''' <summary>
''' Inherited by both IPACTwareProjectNode and IPACTwareProjectNodeTopology, so every project node
''' carries this data and lock API.
''' </summary>
Public Interface IPACTwarePersistentData
    Function GetPersistentData(ByVal Descriptor As IPACTwareDescriptor) As String
    Function SetPersistentData(ByVal Descriptor As IPACTwareDescriptor, ByVal data As String) As Boolean
    Function GetData() As String
    Sub SetData(ByVal data As String)
    ReadOnly Property ParentNode() As IPACTwareDescriptor
    ReadOnly Property Changed() As Boolean
    Function LockData() As Boolean
    Function UnlockData() As Boolean
End Interface
#End Region

#Region "Project"
''' <summary>
''' Nodes are addressed here by id strings, while IPACTwareDevice works on node objects.
''' </summary>
Public Interface IPACTwareProject
    Function AddEventSink(ByVal sink As IPACTwareProjectEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareProjectEvents) As Boolean
    Function AddProjectNode(ByVal parentid As String, ByVal clipboardid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean
    ReadOnly Property Collection() As IPACTwareProjectNodeCollection
    Function ConnectNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean
    Function DisconnectNode(ByVal id As String) As Boolean
    ReadOnly Property Changed() As Boolean
    Function DownloadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean
    Function GetProjectNode(ByVal id As String) As IPACTwareProjectNode
    Function GetProjectNodeByTag(ByVal Tagname As String) As IPACTwareProjectNode
    Function LockProject() As Boolean
    ReadOnly Property Name() As String
    Sub ReleaseProjectNode(ByVal id As String)
    Function RemoveProjectNode(ByVal id As String, ByVal refid As String) As Boolean
    Function UnLockProject() As Boolean
    Function UploadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean
    Function MoveProjectNode(ByVal id As String, ByVal newparentid As String) As Boolean
    Function SaveProjectNode(ByVal id As String) As Boolean
End Interface

''' <summary>
''' The clipboard: a project that also takes a copy of a project node.
''' </summary>
Public Interface IPACTwareProjectInt
    Inherits IPACTwareProject
    ''' <summary>
    ''' Overloads the id-based AddProjectNode of IPACTwareProject with one that takes a node object.
    ''' </summary>
    Overloads Function AddProjectNode(ByVal node As IPACTwareProjectNode) As Boolean
End Interface

Public Interface IPACTwareProjectEvents
    Function AddProjectNodeValid(ByVal refid As String, ByVal parentid As String, ByVal catalogueid As String) As Boolean
    Function DisconnectNodeValid(ByVal id As String) As Boolean
    Function RemoveProjectNodeValid(ByVal refid As String, ByVal id As String) As Boolean
    Sub OnAddProjectNode(ByVal refid As String, ByVal id As String)
    Sub OnChanged(ByVal changed As Boolean)
    Sub OnConnectNode(ByVal id As String)
    Sub OnDisconnectNode(ByVal id As String)
    Sub OnDownloadNode(ByVal id As String, ByVal success As Boolean)
    Sub OnMoveProjectNode(ByVal id As String, ByVal newparentid As String, ByVal oldparentid As String)
    Sub OnProjectNameChanged(ByVal name As String)
    Sub OnRemoveProjectNode(ByVal refid As String, ByVal id As String)
    Sub OnSaveProjectNode(ByVal id As String, ByVal success As Boolean)
    Sub OnUploadNode(ByVal id As String, ByVal success As Boolean)
End Interface

Public Interface IPACTwareProjectNode
    Inherits IPACTwareDescriptor, IPACTwarePersistentData
    Function AddEventSink(ByVal sink As IPACTwareProjectNodeEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareProjectNodeEvents) As Boolean
    ReadOnly Property CatalogueObject() As IPACTwareCatalogueNode
    ReadOnly Property Caption() As String
    ReadOnly Property ChangeState() As PACTwareEnumNodeChangeState
    ReadOnly Property Childs() As IPACTwareProjectNodeCollection
    Function GetPrintStream(ByVal type As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String
    ReadOnly Property Icon() As Icon
    ''' <summary>
    ''' Typed as Object, so callers cast it themselves and no compile-time check applies.
    ''' </summary>
    ReadOnly Property ObjectPointer() As Object
    ReadOnly Property OnlineState() As PACTwareEnumNodeOnlineState
    ReadOnly Property Parents() As IPACTwareProjectNodeCollection
    ReadOnly Property Tagname() As String
    ReadOnly Property Comment() As String
    ReadOnly Property ChangeDate() As Date
    ReadOnly Property CreationDate() As Date
    Function ForceLoad() As Boolean
    ReadOnly Property Loaded() As Boolean
    ReadOnly Property Typ() As PACTwareEnumProjectNodeTyp
    Property Visible() As Boolean
End Interface

Public Interface IPACTwareProjectNodeTopology
    Inherits IPACTwarePersistentData
    Function AddChildValid(ByVal node As IPACTwareCatalogueNode) As Boolean
    Sub OnAddChild(ByVal node As IPACTwareProjectNode)
    Sub OnRemoveChild(ByVal node As IPACTwareProjectNode)
    Function RemoveChildValid(ByVal node As IPACTwareProjectNode) As Boolean
End Interface

Public Interface IPACTwareObjectEvents
    ''' <summary>
    ''' Sinks are taken as Object, so no compile-time interface check applies to them.
    ''' </summary>
    Function AddObjectCallbackObserver(ByVal sink As Object) As Boolean
    Function RemoveObjectCallbackObserver(ByVal sink As Object) As Boolean
End Interface

Public Interface IPACTwareProjectNodeEvents
    Sub OnVisible(ByVal descriptor As IPACTwareDescriptor, ByVal visible As Boolean)
    Sub OnCaption(ByVal descriptor As IPACTwareDescriptor, ByVal caption As String)
    Sub OnChangeState(ByVal descriptor As IPACTwareDescriptor, ByVal state As PACTwareEnumNodeChangeState)
    Sub OnIcon(ByVal descriptor As IPACTwareDescriptor, ByVal icon As Icon)
    Sub OnOnlineState(ByVal descriptor As IPACTwareDescriptor, ByVal state As PACTwareEnumNodeOnlineState)
End Interface

''' <summary>
''' A project node as the kernel drives it online. Each call reports its end through
''' IPACTwareProjectNodeIntEvents.
''' </summary>
Public Interface IPACTwareProjectNodeInt
    ''' <summary>
    ''' The sink type here is IPACTwareProjectNodeIntEvents, not the IPACTwareProjectNodeEvents that
    ''' IPACTwareProjectNode uses.
    ''' </summary>
    Function AddEventSink(ByVal sink As IPACTwareProjectNodeIntEvents) As Boolean
    Function RemoveEventSink(ByVal sink As IPACTwareProjectNodeIntEvents) As Boolean
    ReadOnly Property DeviceObject() As IPACTwareDevice
    Function Connect() As Boolean
    Function Disconnect() As Boolean
    Function Upload() As Boolean
    Function Download() As Boolean
    Function StartProjectDownload() As Boolean
    Function EndProjectDownload() As Boolean
    Function Cancel() As Boolean
End Interface

''' <summary>
''' Every handler gets an id string rather than the node object.
''' </summary>
Public Interface IPACTwareProjectNodeIntEvents
    Sub OnConnect(ByVal nodeid As String)
    Sub OnDisConnect(ByVal nodeid As String)
    Sub OnDownload(ByVal nodeid As String)
    Sub OnEndProjectDownload(ByVal nodeid As String)
    Sub OnStartProjectDownload(ByVal nodeid As String)
    ''' <summary>
    ''' Takes a refid, as IPACTwareAddinKernel.TerminateApplication does.
    ''' </summary>
    Sub OnTerminateApplication(ByVal refid As String)
    Sub OnUpload(ByVal nodeid As String)
End Interface

Public Interface IPACTwareProjectNodeCollection
    ReadOnly Property Count() As Integer
    ''' <summary>
    ''' The index is an Object, as in the other collections of this file.
    ''' </summary>
    Function Item(ByVal index As Object) As IPACTwareProjectNode
End Interface
#End Region
