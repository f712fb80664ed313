' Acts as the application kernel and starts the other services. On construction it publishes
' itself through shared globals. Initialise then loads the database, the user authenticator and
' the registry-listed device objects, loads or rescans the device catalogue, and creates the
' project and the clipboard. Catalogue, project and clipboard selections are broadcast to kernel
' event sinks, and error and log entries are broadcast to their own sinks; every sink collection
' is keyed by the sink's descriptor id. Catalogue change events set a changed flag, which
' SaveDeviceCatalogue clears and Terminate checks before saving. Initialise must succeed before
' Terminate or the language setter run, because they use objects that Initialise creates.
Option Explicit On 
Imports PWUtil

''' <summary>
''' One object serves all the kernel, error, log, catalogue-event and control-information
''' interfaces, so callers reach each role by casting to the interface they need.
''' </summary>
Public Class clsPWBO
    Inherits clsPACTwareAction
    Implements PWID.IPACTwareKernel
    Implements PWID.IPACTwareKernelInt
    Implements PWID.IPACTwareErrorHandler
    Implements PWID.IPACTwareLog
    Implements PWID.IPACTwareCatalogueNodeEvents
    Implements PWID.IPACTwareControlInformation

    '==================================================================================================
    'PRIVATE MEMBERS ==================================================================================
    '==================================================================================================
    Const LANGDESFILE As String = "PWBOLNG"

    ''' <summary>
    ''' Log entries are keyed by their descriptor id and hold entries only while at least one log
    ''' sink is registered.
    ''' </summary>
    Private m_LogCol As New Collection
    Private m_ErrorCol As New Collection
    ''' <summary>
    ''' The three sink collections use the sink's descriptor id as key, so a second sink with the
    ''' same id is rejected by Collection.Add.
    ''' </summary>
    Private m_LogCallbackCol As New Collection
    Private m_ErrorCallbackCol As New Collection
    Private m_KernelCallbackCol As New Collection
    Private m_SelectedClipboardNode As PWID.IPACTwareProjectNode
    Private m_SelectedProjectNode As PWID.IPACTwareProjectNode
    ''' <summary>
    ''' While True, changes to the project node selection are stored without notifying sinks;
    ''' unblocking sends one catch-up notification.
    ''' </summary>
    Private m_SelectedProjectNodeBlocked As Boolean
    Private m_SelectedCatalogueNode As PWID.IPACTwareCatalogueNode
    Private m_Clipboard As PWID.IPACTwareProject
    Private m_Project As PWID.IPACTwareProject
    Private m_Name As String
    Private m_UserRole As PWID.PACTwareEnumUserRole
    ''' <summary>
    ''' m_DOIntCol and m_DOCol point to the same collection: the concrete type is used to add loaded
    ''' device objects, and the interface type is handed to callers.
    ''' </summary>
    Private m_DOIntCol As clsDOCollection
    Private m_DOCol As PWID.IPACTwareDeviceCollection
    ''' <summary>
    ''' m_CatalogueInt and m_Catalogue also share one object, assigned together through
    ''' CatalogueCollection.
    ''' </summary>
    Private m_CatalogueInt As clsCatalogueNodeCollection
    Private m_Catalogue As PWID.IPACTwareCatalogueNodeCollection
    ''' <summary>
    ''' Set by OnChange and cleared by SaveDeviceCatalogue. Terminate saves the catalogue only while
    ''' it is True.
    ''' </summary>
    Private m_CatalogueChanged As Boolean
    Private m_DoColPos As Long
    Private m_AktDO As PWID.IPACTwareDevice
    Private m_CatalogueScan As clsCatalogueNodeCollection

    ''' <summary>
    ''' The catalog is stored in a 'normal' collection and a niterfaced collection.
    ''' The latter is used to save changes.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Friend Property CatalogueCollection() As clsCatalogueNodeCollection
        Get
            ' Returns the concrete collection so that internal code can call LoadCatalogue and
            ' SaveCatalogue without casting.
            CatalogueCollection = m_CatalogueInt
        End Get

        Set(ByVal value As clsCatalogueNodeCollection)
            ' Both fields are assigned on every set, so Catalogue() and internal load and save
            ' calls can never refer to different collections.
            m_Catalogue = value
            m_CatalogueInt = value
        End Set
    End Property

    Friend Property CatalogueChanged() As Boolean
        Get
            CatalogueChanged = m_CatalogueChanged
        End Get
        Set(ByVal Value As Boolean)
            m_CatalogueChanged = Value
        End Set
    End Property


    ''' <summary>
    ''' Blocking only raises the flag. Unblocking checks that the stored selection is still in the
    ''' project, drops it if not, and then notifies every kernel sink even when the selection itself
    ''' did not change.
    ''' </summary>
    Friend WriteOnly Property BlockSelectedProjectNode() As Boolean
        Set(ByVal Value As Boolean)
            If m_SelectedProjectNodeBlocked <> Value Then
                m_SelectedProjectNodeBlocked = Value
                If Not Value Then
                    Dim lngPos As Integer
                    With PWBO.Project.Collection
                        ' A linear search by reference. If no match is found, the loop ends with
                        ' lngPos = Count + 1. For example, with 3 nodes and no match, lngPos ends
                        ' at 4, so the test below clears the selection. An empty project leaves
                        ' lngPos at 1 > 0, which also clears it.
                        For lngPos = 1 To .Count Step 1
                            If .Item(lngPos) Is m_SelectedProjectNode Then
                                Exit For
                            End If
                        Next
                        If lngPos > .Count Then
                            m_SelectedProjectNode = Nothing
                        End If
                    End With
                    ' The notification may carry Nothing when the previously selected node was
                    ' removed while the selection was blocked.
                    For lngPos = 1 To m_KernelCallbackCol.Count Step 1
                        Dim objSink As PWID.IPACTwareKernelEvents
                        objSink = m_KernelCallbackCol(lngPos)
                        objSink.OnSelectProjectNode(m_SelectedProjectNode)
                    Next
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Returns "ctrlChanged" only for an edit dialog whose typinfo is exactly the save-dialog
    ''' marker text. Every other combination returns an empty string, as does a thrown exception.
    ''' </summary>
    Public Function GetUserInterfaceProgId(ByVal typ As PWID.PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareControlInformation.GetUserInterfaceProgId

        Dim strProgId As String = ""

        Try
            TraceIn()

            Select Case typ

                Case PWID.PACTwareEnumUserinterfaceType.PWEditDialog
                    Select Case typinfo
                        Case "######SAVEDIALOG#######"
                            strProgId = "ctrlChanged"
                        Case Else
                    End Select

                Case Else
            End Select

            TraceOut(Nothing)

        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return strProgId

    End Function

    ''' <summary>
    ''' A fixed id that identifies the kernel among descriptor-bearing objects.
    ''' </summary>
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            IPACTwareDescriptor_id = "{48A2E6A0-2924-4231-A03F-1B170560BD1C}"
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            IPACTwareDescriptor_typ = PWID.PACTwareEnumObjectTyp.PWKernel
        End Get
    End Property

    '==================================================================================================
    'PUBLIC MEMBERS ==================================================================================
    '==================================================================================================


#Region "IPACTwareKernel"


    ''' <summary>
    ''' The sink is cast to its descriptor so that its id can serve as the key. A duplicate id makes
    ''' Collection.Add throw; the inner catch swallows this, the result stays False, and an error
    ''' line is logged. A sink without a descriptor fails at the cast and reaches the outer handler.
    ''' </summary>
    Public Function IPACTwareKernel_AddEventSink(ByVal sink As PWID.IPACTwareKernelEvents) As Boolean Implements PWID.IPACTwareKernel.AddEventSink
        IPACTwareKernel_AddEventSink = False
        Try
            TraceIn()
            Dim desc As PWID.IPACTwareDescriptor
            desc = sink
            Try
                m_KernelCallbackCol.Add(sink, desc.id)
                IPACTwareKernel_AddEventSink = True
            Catch ex As Exception

            End Try
            If IPACTwareKernel_AddEventSink <> True Then
                ShowData(PROT_ERROR, "Eventsink already defined! (" & desc.id & ")")
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' The result starts as True, so removing an id that was never registered still reports
    ''' success; the Collection.Remove exception is swallowed.
    ''' </summary>
    Public Function IPACTwareKernel_RemoveEventSink(ByVal sink As PWID.IPACTwareKernelEvents) As Boolean Implements PWID.IPACTwareKernel.RemoveEventSink
        IPACTwareKernel_RemoveEventSink = True
        Try
            TraceIn()
            Dim desc As PWID.IPACTwareDescriptor
            desc = sink
            Try
                m_KernelCallbackCol.Remove(desc.id)
                IPACTwareKernel_RemoveEventSink = True
            Catch ex As Exception

            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' Sinks are notified only when the reference changes. Assigning the same node again, or
    ''' Nothing when nothing is selected, raises no event.
    ''' </summary>
    Public Property SelectedCatalogueNode() As PWID.IPACTwareCatalogueNode Implements PWID.IPACTwareKernel.SelectedCatalogueNode
        Get
            SelectedCatalogueNode = m_SelectedCatalogueNode
        End Get
        Set(ByVal Value As PWID.IPACTwareCatalogueNode)
            If Not m_SelectedCatalogueNode Is Value Then
                m_SelectedCatalogueNode = Value
                Dim lngPos As Integer
                For lngPos = 1 To m_KernelCallbackCol.Count Step 1
                    Dim objSink As PWID.IPACTwareKernelEvents
                    objSink = m_KernelCallbackCol(lngPos)
                    objSink.OnSelectCatalogueNode(Value)
                Next
            End If
        End Set
    End Property

    Public Property SelectedProjectNode() As PWID.IPACTwareProjectNode Implements PWID.IPACTwareKernel.SelectedProjectNode
        Get
            SelectedProjectNode = m_SelectedProjectNode
        End Get
        Set(ByVal Value As PWID.IPACTwareProjectNode)
            ' The new node is stored even while blocked, so the catch-up notification in
            ' BlockSelectedProjectNode sends the latest selection.
            If Not m_SelectedProjectNode Is Value Then
                m_SelectedProjectNode = Value
                If Not m_SelectedProjectNodeBlocked Then
                    Dim lngPos As Integer
                    For lngPos = 1 To m_KernelCallbackCol.Count Step 1
                        Dim objSink As PWID.IPACTwareKernelEvents
                        objSink = m_KernelCallbackCol(lngPos)
                        objSink.OnSelectProjectNode(Value)
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as the catalogue selection: only a changed reference notifies the
    ''' sinks, through OnSelectClipboardNode.
    ''' </summary>
    Public Property SelectedClipboardNode() As PWID.IPACTwareProjectNode Implements PWID.IPACTwareKernel.SelectedClipboardNode
        Get
            SelectedClipboardNode = m_SelectedClipboardNode
        End Get
        Set(ByVal Value As PWID.IPACTwareProjectNode)
            If Not m_SelectedClipboardNode Is Value Then
                m_SelectedClipboardNode = Value
                Dim lngPos As Integer
                For lngPos = 1 To m_KernelCallbackCol.Count Step 1
                    Dim objSink As PWID.IPACTwareKernelEvents
                    objSink = m_KernelCallbackCol(lngPos)
                    objSink.OnSelectClipboardNode(Value)
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the accessors below, this wraps a field read in tracing and returns Nothing if anything
    ''' throws.
    ''' </summary>
    Public Function Catalogue() As PWID.IPACTwareCatalogueNodeCollection Implements PWID.IPACTwareKernel.Catalogue

        Catalogue = Nothing

        Try
            TraceIn()
            Catalogue = m_Catalogue
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Function Clipboard() As PWID.IPACTwareProject Implements PWID.IPACTwareKernel.Clipboard

        Clipboard = Nothing

        Try
            TraceIn()
            Clipboard = m_Clipboard
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Function Database() As PWID.IPACTwareDatabase Implements PWID.IPACTwareKernel.Database

        Database = Nothing

        Try
            TraceIn()
            ' PWDB is set only by Initialise, so this returns Nothing before Initialise has run or
            ' when the database failed to load.
            Database = PWDB
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' Neither ByRef argument is assigned, so callers get back their own values and the default
    ''' result of False.
    ''' </summary>
    Public Function GetLastError(ByRef errornum As Integer, ByRef errordesc As String) As Boolean Implements PWID.IPACTwareKernel.GetLastError

        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Function Project() As PWID.IPACTwareProject Implements PWID.IPACTwareKernel.Project

        Project = Nothing

        Try
            TraceIn()
            Project = m_Project
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Function UserInterface() As PWID.IPACTwareUIKernel Implements PWID.IPACTwareKernel.UserInterface

        UserInterface = Nothing

        Try
            TraceIn()
            ' This is the UI kernel passed to Initialise.
            UserInterface = PWPOUiKernel
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public Function UserAuthentication() As PWID.IPACTwareUserAuthentication Implements PWID.IPACTwareKernel.UserAuthentication

        UserAuthentication = Nothing

        Try
            TraceIn()
            UserAuthentication = PWUA
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    Public ReadOnly Property UserName() As String Implements PWID.IPACTwareKernel.UserName
        Get
            ' Read live from the authenticator on every call, whereas UserRole returns the role
            ' cached at login.
            UserName = PWUA.UserName
        End Get
    End Property

    Public ReadOnly Property UserRole() As PWID.PACTwareEnumUserRole Implements PWID.IPACTwareKernel.UserRole
        Get
            UserRole = m_UserRole
        End Get
    End Property

    Public ReadOnly Property Language() As Integer Implements PWID.IPACTwareKernel.Language
        Get
            ' Reflects the LCID currently selected in MainLanguage, which the internal Language
            ' setter changes.
            Language = MainLanguage.SelectedLCID
        End Get
    End Property

#End Region

#Region "IPACTwareBox"
    ''' <summary>
    ''' The collection exists from construction but stays empty until Initialise loads the device
    ''' objects.
    ''' </summary>
    Public Function DeviceObjects() As PWID.IPACTwareDeviceCollection Implements PWID.IPACTwareKernel.DeviceObjects

        DeviceObjects = Nothing

        Try
            TraceIn()
            DeviceObjects = m_DOCol
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

#End Region

#Region "IPACTWareKernelInt"
    ''' <summary>
    ''' Each early Exit Function returns False and leaves everything set up so far in place. True is
    ''' returned only after the project and clipboard exist and the parameterless Initialise has
    ''' run.
    ''' </summary>
    Public Overloads Function Initialise(ByVal kernel As PWID.IPACTwareUIKernel) As Boolean Implements PWID.IPACTwareKernelInt.Initialise
        Initialise = False

        Try
            TraceIn()

            ' The parts that report through PWUtil's globals reach this kernel from now on.
            PWUtil.modGlobalVariables.PWBO = Me
            PWUtil.modGlobalVariables.PWBOLog = Me
            PWUtil.modGlobalVariables.PWBOError = Me

            'Open Sub Instances
            PACTware = New PWUtil.clsPACTware()
            ' The language object starts with German defaults and is switched at once to the UI
            ' kernel's language.
            MainLanguage = New PWUtil.clsLanguage(PACTware, LANGDESFILE, "PWHLPGER.CHM", "GER", "Deutsch", 1031)
            MainLanguage.SetLanguageLcid(kernel.Language, False)
            ' The same UI kernel object fills both the UI kernel and the window collection
            ' globals.
            PWPOUiKernel = kernel
            'Set Window Collection
            PWPOWindowCol = kernel

            'Activate Database
            PWDB = CType(LoadObject("PWDB", "PWID.IPACTwareDatabase"), PWID.IPACTwareDatabase)
            ' Without a database, startup stops here before the authenticator is loaded.
            If PWDB Is Nothing Then
                Exit Function
            Else
                'Set Database Interface
                PWDBInt = CType(PWDB, PWID.IPACTwareDatabaseInt)
                ' The database receives this kernel through the PWBO global, which the constructor
                ' and the lines above have already set.
                If Not PWDBInt.Initialise(PWBO) Then
                    Exit Function
                End If
            End If

            'Activate User Authenticator
            PWUA = CType(LoadObject("PWUA", "PWID.IPACTwareUserAuthentication"), PWID.IPACTwareUserAuthentication)
            If PWUA Is Nothing Then
                Exit Function
            Else
                If Not PWUA.Initialise(PWBO) Then
                    Exit Function
                End If
            End If

            'Anmelden
            m_Name = ""
            ' A role of pcrNone aborts startup, so no device object, catalogue or project is created.
            m_UserRole = PWUA.Login(m_Name, "", "")
            ' Login starts with an empty name, and the authenticator may fill it through the ByRef
            ' argument.
            If m_UserRole = PWID.PACTwareEnumUserRole.pcrNone Then
                Exit Function
            End If

            '*************************************************
            ' Device Objects laden
            Dim DOCol As Collection
            ' Each subsection name under the PWDO registry key names one device object to load. A
            ' missing key is treated as an empty list. Message 208 reports zero entries, but
            ' startup goes on without any device objects.
            DOCol = clsRegistry.EnumerateSections(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware\PACTware 3.0\\PWDO")
            If DOCol Is Nothing Then
                DOCol = New Collection
            End If
            If DOCol.Count = 0 Then
                ShowMessage(208, PWID.PACTwareEnumMessageTypes.PacTwareMessageError, 0, "")
            End If

            'Device Objects laden
            Dim lngDOPos As Integer
            Dim objDO As PWID.IPACTwareDevice
            Dim objDOInt As PWID.IPACTwareDeviceInt
            For lngDOPos = 1 To DOCol.Count Step 1
                ' A device object that fails to load comes back as Nothing and is skipped, so
                ' m_DOIntCol may hold fewer entries than the registry lists.
                objDO = LoadObject("PWDO\" + DOCol.Item(lngDOPos), "PWID.IPACTwareDevice")
                objDOInt = objDO
                If Not (objDO Is Nothing) Then
                    objDOInt.Initialise(Me)
                    m_DOIntCol.Add(objDO)
                End If
            Next

            'Katalog initialisieren
            CatalogueCollection = New clsCatalogueNodeCollection

            'Device Catalog erzeugen/aktualisieren
            Dim blnScanCatalog As Boolean

            'Is the CleanUp flag set ?
            If blnScanCatalog = False Then
                'Load Catalog from file
                If clsFile.FileExist(PACTware.Path & "PACTWARE.CAT") Then
                    'Catalog file exists. Load it.
                    Try
                        ' A scan is forced when the catalogue file is missing, when LoadCatalogue
                        ' returns False, or when it throws.
                        blnScanCatalog = Not m_CatalogueInt.LoadCatalogue
                    Catch expErr As Exception
                        blnScanCatalog = True
                    End Try
                Else
                    'Catalog file does not exist
                    blnScanCatalog = True
                End If
            End If

            'Is a scan forced bei the command line ?
            If Not blnScanCatalog Then
                ' Matching ignores case, so "/initdb" anywhere on the command line also forces a
                ' scan.
                If InStr(UCase(Command), "/INITDB") > 0 Then
                    blnScanCatalog = True
                End If
            End If

            'Is a scan forced by the registry ?
            If Not blnScanCatalog Then
                ' A REGISTRYCHANGED value of 1 forces a scan. A missing value reads as the default
                ' 0 and does not.
                If clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware Edition 2", "", "REGISTRYCHANGED", 0) = 1 Then
                    blnScanCatalog = True
                End If
            End If

            'Scan the DOs
            If blnScanCatalog Then
                ' The scan runs through the action role that the constructor registered in
                ' PWBOAction.
                PWBOAction.ScanDeviceCatalogue()
                ' The flag is reset after the scan so that the next start loads the catalogue from
                ' file again.
                clsRegistry.SetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware Edition 2", "", "REGISTRYCHANGED", 0)
            End If

            'Instanzieren der Projekte
            m_Project = New clsProject
            m_Clipboard = New clsProjectClipboard

            ' The parameterless overload runs only after the project and clipboard exist.
            Call Initialise()

            Initialise = True

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' The steps run in this order: base termination, catalogue save if changed, release of the UI
    ''' references, authenticator shutdown, shutdown of each device object, and finally clearing of
    ''' the shared globals.
    ''' </summary>
    Public Sub Terminate() Implements PWID.IPACTwareKernelInt.Terminate

        Try
            TraceIn()

            MyBase.Terminate()

            'Katalog speichern
            If m_CatalogueChanged Then
                m_CatalogueInt.SaveCatalogue()
            End If

            'Subinstances terminieren
            PWPOUiKernel = Nothing
            PWPOWindowCol = Nothing
            ' Errors from the authenticator are ignored so that the device objects are still
            ' terminated.
            Try
                PWUA.Terminate()
            Catch ex As Exception
            End Try
            PWUA = Nothing

            'DOs terminieren
            Dim lngDOPos As Integer
            Dim objDO As PWID.IPACTwareDevice
            Dim objDOInt As PWID.IPACTwareDeviceInt
            ' Each device object gets its own Try, so one that fails to terminate does not stop
            ' the rest.
            For lngDOPos = 1 To m_DOCol.Count Step 1
                objDO = m_DOCol.Item(lngDOPos)
                objDOInt = objDO
                Try
                    objDOInt.Terminate()
                Catch ex As Exception

                End Try
            Next

            PACTware = Nothing

            ' These globals are cleared last because the steps above may still report through
            ' them.
            PWUtil.modGlobalVariables.PWBO = Nothing
            PWUtil.modGlobalVariables.PWBOLog = Nothing
            PWUtil.modGlobalVariables.PWBOError = Nothing

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Setting the current LCID again does nothing. Otherwise the new language goes to the
    ''' authenticator, the database, every loaded device object and every top-level catalogue node.
    ''' </summary>
    Private WriteOnly Property IPACTwareKernelInt_Language() As Integer Implements PWID.IPACTwareKernelInt.Language
        Set(ByVal Value As Integer)
            If Not (Value = MainLanguage.SelectedLCID) Then
                MainLanguage.SetLanguageLcid(Value, False)
                PWUA.Language = Value
                PWDBInt.Language = Value
                Dim col As PWID.IPACTwareCatalogueNodeCollection
                Dim nod As PWID.IPACTwareCatalogueNode
                Dim lngPos As Integer
                Dim obj As PWID.IPACTwareDevice
                For lngPos = 1 To m_DOCol.Count Step 1
                    obj = m_DOCol.Item(lngPos)
                    ' Device objects receive the LCID as MainLanguage reports it after the switch,
                    ' while the other receivers get Value directly.
                    obj.Language = MainLanguage.SelectedLCID
                Next
                col = PWBO.Catalogue()
                For lngPos = 1 To col.Count Step 1
                    nod = col.Item(lngPos)
                    nod.Language = Value
                Next
            End If
        End Set
    End Property

    Function SaveDeviceCatalogue() As Boolean Implements PWID.IPACTwareKernelInt.SaveDeviceCatalogue

        SaveDeviceCatalogue = False

        Try
            TraceIn()

            'Notify the application that the catalogue will be saved
            Dim col As Collection
            ' Action sinks are notified before the save so that they can react while it happens.
            col = ActionCallbackCol

            Dim objSink As PWID.IPACTwareActionEvents

            Dim lngPos As Long
            For lngPos = 1 To col.Count Step 1
                objSink = col(lngPos)
                ' The True argument is passed to every registered action sink.
                objSink.OnScanDeviceCatalgue(True)
            Next

            'Save the catalogue
            CType(PWBO.Catalogue, clsCatalogueNodeCollection).SaveCatalogue()

            'Reset the changed flag
            PWBOPriv.CatalogueChanged = False

            ' Reached only when the save and the flag reset did not throw. A failure leaves the
            ' flag set, so Terminate will try to save again.
            SaveDeviceCatalogue = True

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

#End Region

#Region "IPACTwareErrorHandler"

    ''' <summary>
    ''' Forwards the acknowledgement to every error sink and changes no stored errors.
    ''' </summary>
    Public Sub Acknowledge() Implements PWID.IPACTwareErrorHandler.Acknowledge
        Dim obj As PWID.IPACTwareErrorhandlerEvents
        For Each obj In m_ErrorCallbackCol
            obj.OnAcknowledge()
        Next
    End Sub

    ''' <summary>
    ''' With no error sink registered, the error is neither stored nor counted.
    ''' </summary>
    Public Sub Add(ByVal src As PWID.IPACTwareDescriptor, ByVal desc As String) Implements PWID.IPACTwareErrorHandler.Add

        If m_ErrorCallbackCol.Count = 0 Then
            Exit Sub
        End If

        Dim err As clsErrorDescriptor
        err = New clsErrorDescriptor(src, desc)

        ' Entries are keyed by the new descriptor's id. Add has no handler, so a Collection.Add
        ' exception here reaches the caller.
        m_ErrorCol.Add(err, err.IPACTwareDescriptor_id)

        Dim obj As PWID.IPACTwareErrorhandlerEvents

        For Each obj In m_ErrorCallbackCol
            obj.OnAdd(err.IPACTwareDescriptor_id)
        Next

    End Sub

    ''' <summary>
    ''' Follows the same duplicate-key handling and logging as the kernel's AddEventSink.
    ''' </summary>
    Public Function IPACTwareErrorHandler_AddEventSink(ByVal sink As PWID.IPACTwareErrorhandlerEvents) As Boolean Implements PWID.IPACTwareErrorHandler.AddEventSink
        IPACTwareErrorHandler_AddEventSink = False
        Try
            TraceIn()
            Dim desc As PWID.IPACTwareDescriptor
            desc = sink
            Try
                m_ErrorCallbackCol.Add(sink, desc.id)
                IPACTwareErrorHandler_AddEventSink = True
            Catch ex As Exception

            End Try
            If IPACTwareErrorHandler_AddEventSink <> True Then
                ShowData(PROT_ERROR, "Eventsink already defined! (" & desc.id & ")")
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' The stored errors are replaced with an empty collection before the sinks are told, so sinks
    ''' that query ErrorCount during OnClear see 0.
    ''' </summary>
    Public Sub IPACTwareErrorHandler_Clear() Implements PWID.IPACTwareErrorHandler.Clear
        m_ErrorCol = New Collection
        Dim obj As PWID.IPACTwareErrorhandlerEvents
        For Each obj In m_ErrorCallbackCol
            obj.OnClear()
        Next
    End Sub

    Public ReadOnly Property ErrorCount() As Integer Implements PWID.IPACTwareErrorHandler.ErrorCount
        Get
            ErrorCount = m_ErrorCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Collection.Item accepts either a string key or a 1-based index. An unknown key or an
    ''' out-of-range index returns Nothing.
    ''' </summary>
    Private ReadOnly Property _
        IPACTwareErrorHandler_Item(ByVal id As Object) _
        As PWID.IPACTwareErrorDescriptor Implements PWID.IPACTwareErrorHandler.ErrorItem
        Get
            IPACTwareErrorHandler_Item = Nothing
            Try
                IPACTwareErrorHandler_Item = m_ErrorCol.Item(id)
            Catch ex As Exception

            End Try
        End Get
    End Property

    Public ReadOnly Property NewErrorPending() As Boolean Implements PWID.IPACTwareErrorHandler.NewErrorPending
        Get
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other RemoveEventSink methods, this one has no tracing, and it returns False when
    ''' the id is not registered.
    ''' </summary>
    Public Function IPACTwareErrorHandler_RemoveEventSink(ByVal sink As PWID.IPACTwareErrorhandlerEvents) As Boolean Implements PWID.IPACTwareErrorHandler.RemoveEventSink
        Dim desc As PWID.IPACTwareDescriptor
        desc = sink
        Try
            m_ErrorCallbackCol.Remove(desc.id)
            IPACTwareErrorHandler_RemoveEventSink = True
        Catch ex As Exception

        End Try
    End Function

#End Region

#Region "IPACTwareCatalogueNodeEvents"

    ''' <summary>
    ''' Any change to a catalogue node marks the catalogue for saving at Terminate.
    ''' </summary>
    Public Sub OnChange(ByVal descriptor As PWID.IPACTwareDescriptor) Implements PWID.IPACTwareCatalogueNodeEvents.OnChange
        Try
            TraceIn()
            CatalogueChanged = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Visibility changes are only traced and affect no kernel state.
    ''' </summary>
    Public Sub OnVisible(ByVal descriptor As PWID.IPACTwareDescriptor, ByVal flag As Boolean) Implements PWID.IPACTwareCatalogueNodeEvents.OnVisible
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The object registers in every global role before any other member is created, so code
    ''' reached from here onward finds the kernel through the globals.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        PWBO = Me
        PWBOLog = Me
        PWBOError = Me
        PWBOInt = Me
        PWBOAction = Me
        PWBOPriv = Me

        ' Created here rather than in Initialise, so DeviceObjects returns an empty collection
        ' instead of Nothing before startup.
        m_DOIntCol = New clsDOCollection
        m_DOCol = m_DOIntCol

        ' Initialise replaces this collection with a new one before loading or scanning the
        ' catalogue.
        CatalogueCollection = New clsCatalogueNodeCollection

    End Sub


    '****************************************************************
    'LOGBOOK
    '****************************************************************

    Public Function AddEventSink(ByVal sink As PWID.IPACTwareLogEvents) As Boolean Implements PWID.IPACTwareLog.AddEventSink

        ' Duplicate-id handling matches the kernel and error sinks: the add fails silently, the
        ' result stays False, and an error line is logged.
        AddEventSink = False

        Try
            TraceIn()

            Dim desc As PWID.IPACTwareDescriptor
            desc = sink

            Try
                m_LogCallbackCol.Add(sink, desc.id)
                AddEventSink = True
            Catch ex As Exception

            End Try

            If AddEventSink <> True Then
                ShowData(PROT_ERROR, "Eventsink already defined! (" & desc.id & ")")
            End If

            TraceOut(Nothing)

        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' The result starts as False here, so removing an unknown id reports failure, unlike the
    ''' kernel's RemoveEventSink.
    ''' </summary>
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareLogEvents) As Boolean Implements PWID.IPACTwareLog.RemoveEventSink

        RemoveEventSink = False

        Try
            TraceIn()

            Dim desc As PWID.IPACTwareDescriptor
            desc = sink

            Try
                m_LogCallbackCol.Remove(desc.id)
                RemoveEventSink = True
            Catch ex As Exception

            End Try

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try

    End Function

    ''' <summary>
    ''' With no log sink registered, the entry is discarded, so LogCount counts only entries added
    ''' while a sink was listening.
    ''' </summary>
    Sub Add(ByVal src As PWID.IPACTwareDescriptor, ByVal typ As PWID.PACTwareEnumLogTyp, ByVal desc As String) Implements PWID.IPACTwareLog.Add

        If m_LogCallbackCol.Count = 0 Then
            Exit Sub
        End If

        Dim log As clsLogDescriptor
        log = New clsLogDescriptor
        log.Init(src, desc, typ)

        Dim id As String
        ' The id is read through the descriptor interface and used both as the collection key and
        ' as the value passed to each sink's OnAdd.
        id = CType(log, PWID.IPACTwareDescriptor).id

        m_LogCol.Add(log, id)

        Dim obj As PWID.IPACTwareLogEvents
        For Each obj In m_LogCallbackCol
            obj.OnAdd(id)
        Next

    End Sub

    ''' <summary>
    ''' The collection is replaced before OnClear, so sinks see an empty log when they are notified.
    ''' </summary>
    Public Sub Clear() Implements PWID.IPACTwareLog.Clear

        m_LogCol = New Collection

        Dim obj As PWID.IPACTwareLogEvents
        For Each obj In m_LogCallbackCol
            obj.OnClear()
        Next

    End Sub

    Public ReadOnly Property LogCount() As Integer Implements PWID.IPACTwareLog.LogCount
        Get
            LogCount = m_LogCol.Count
        End Get
    End Property

    ''' <summary>
    ''' The untyped id is passed straight to Collection.Item, so both a key string and a 1-based
    ''' index work; a failed lookup returns Nothing.
    ''' </summary>
    Private ReadOnly Property IPACTwareLog_Item(ByVal id) As PWID.IPACTwareLogDescriptor Implements PWID.IPACTwareLog.LogItem
        Get
            Try
                IPACTwareLog_Item = m_LogCol.Item(id)
            Catch ex As Exception
                IPACTwareLog_Item = Nothing
            End Try
        End Get
    End Property

End Class
