Imports WelraTo

''' <summary>
''' The node of a device in the project. It holds the device driver, its parent and child nodes,
''' the online and the changed state, and reports these through IPACTwareProjectNodeEvents.
''' Connect, Disconnect, Upload and Download call the driver and report their end through
''' IPACTwareProjectNodeIntEvents. When created, the node adds itself to the persistent objects
''' of the database, and removes itself on Terminate.
''' </summary>
Public Class clsProjectNode
    Inherits clsPWBase
    Implements IPACTwareProjectNode
    Implements IPACTwareProjectNodeInt
    Implements IPACTwareProjectNodeTopology
    Implements IPACTwareDatabaseEvents

    ''' <summary>
    ''' Prefix of each parameter's key in the data block. GetData writes it and SetData strips it,
    ''' so both must use the same text: a parameter named X is stored under ParDataX.
    ''' </summary>
    Private Const CNODE_PAR_DATA As String = "ParData"

    Private m_Dtm As PACTwareConfigDTM
    Private m_CatalogueNode As IPACTwareCatalogueNode
    ''' <summary>
    ''' The constructor puts at most one entry here; ParentNode reads only item 1.
    ''' </summary>
    Private m_ParentsCol As New clsProjectNodeCollection
    ''' <summary>
    ''' Filled and emptied only through OnAddChild and OnRemoveChild; clsLoadProjectPW2 uses its
    ''' Count + 1 as the next channel's number.
    ''' </summary>
    Private m_ChildsCol As New clsProjectNodeCollection
    Private m_Id As String
    ''' <summary>
    ''' Set by the constructor and by SetChangeFlag(True); SetChangeFlag(False) leaves the last date
    ''' in place.
    ''' </summary>
    Private m_ChangeDate As Date
    Private m_CreationDate As Date
    Private m_Comment As String
    ''' <summary>
    ''' Set by a driver change (clsPACTwareEvent.Change) and by Upload; OnSaveData clears it.
    ''' </summary>
    Private m_Changed As Boolean
    ''' <summary>
    ''' GetData saves the negation of this flag as SingleChannel.
    ''' </summary>
    Private m_Visible As Boolean = True
    ''' <summary>
    ''' Starts disconnected; only SetOnlineState changes it, and it is called from Connect and
    ''' Disconnect.
    ''' </summary>
    Private m_OnlineState As PACTwareEnumNodeOnlineState = PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected
    ''' <summary>
    ''' Sinks of IPACTwareProjectNodeEvents, keyed by each sink's descriptor id.
    ''' </summary>
    Private m_CallbackCol As New clsCollection
    ''' <summary>
    ''' Sinks of IPACTwareProjectNodeIntEvents, kept apart from m_CallbackCol so that each interface
    ''' gets only its own events.
    ''' </summary>
    Private m_CallbackIntCol As New clsCollection
    Private m_DummyDtmCol As New clsCollection
    ''' <summary>
    ''' Open windows of the node keyed by window id; AddWindow and RemoveWindow keep it,
    ''' CloseNodeWindows unloads them.
    ''' </summary>
    Private m_WindowCol As New clsCollection

#Region "Class Property Code"
    Friend ReadOnly Property Dtm() As PACTwareConfigDTM
        Get
            Return m_Dtm
        End Get
    End Property

    ''' <summary>
    ''' Drivers of child nodes that are no clsProjectNode, by descriptor id; always empty here.
    ''' </summary>
    Friend ReadOnly Property DummyDtmCol() As clsCollection
        Get
            Return m_DummyDtmCol
        End Get
    End Property

    Friend ReadOnly Property CallbackCol() As clsCollection
        Get
            Return m_CallbackCol
        End Get
    End Property

    ''' <summary>
    ''' A snapshot of the entries, so that a sink can unregister while it is called.
    ''' </summary>
    Private Function Sinks(ByVal col As clsCollection) As Object()
        ' Dimensioned Count - 1: with no entries the upper bound is -1, which gives an empty
        ' array, so the callers' loops run zero times. With 3 entries, indices 0 to 2 are filled.
        Dim arrRet(CInt(col.Count) - 1) As Object
        Dim lngPos As Integer
        Try
            TraceIn()
            For lngPos = 1 To CInt(col.Count)
                ' clsCollection is read 1-based and the array is 0-based, hence lngPos - 1: item 1
                ' goes to slot 0.
                arrRet(lngPos - 1) = col.Item(lngPos)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return arrRet
    End Function

    Friend Sub SetChangeFlag(ByVal flag As Boolean)
        Try
            TraceIn()
            ' Clearing the flag keeps the last change date; only setting it stamps Now.
            m_Changed = flag
            If flag Then
                m_ChangeDate = Now
            End If
            ' Every node sink is told, even when the flag had this value already. ChangeState maps
            ' the flag to PWNodeChange_Changed or LOADED.
            For Each sink As IPACTwareProjectNodeEvents In Sinks(m_CallbackCol)
                sink.OnChangeState(Me, ChangeState)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub SetOnlineState(ByVal state As PACTwareEnumNodeOnlineState)
        Try
            TraceIn()
            ' The field is set before the sinks are called, so a sink that reads OnlineState sees
            ' the new value.
            m_OnlineState = state
            For Each sink As IPACTwareProjectNodeEvents In Sinks(m_CallbackCol)
                sink.OnOnlineState(Me, state)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend Sub SetLanguage()
        Try
            TraceIn()
            ' Only the low byte of the selected LCID goes to the driver: &H0407 And &HFF gives
            ' &H07.
            m_Dtm.Language = MainLanguage.SelectedLCID And &HFF
            ' Sinks get OnCaption after the driver's language is set, so they can show the caption
            ' again.
            For Each sink As IPACTwareProjectNodeEvents In Sinks(m_CallbackCol)
                sink.OnCaption(Me, Caption)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The node's windows (ctrlParameter, ctrlProperties) register and unregister here.
    ''' </summary>
    Friend Sub AddWindow(ByVal wnd As IPACTwareWindow)
        Try
            TraceIn()
            ' The window's id is the key, and RemoveWindow finds the window by that same id.
            m_WindowCol.Add(wnd, wnd.id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend Sub RemoveWindow(ByVal wnd As IPACTwareWindow)
        Try
            TraceIn()
            m_WindowCol.Remove(wnd.id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Friend Sub CloseNodeWindows()
        Try
            TraceIn()
            ' A snapshot is iterated, so a window that unregisters itself during Unload does not
            ' change the collection being looped over.
            For Each wnd As IPACTwareWindow In Sinks(m_WindowCol)
                wnd.Unload()
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The node is deleted: it leaves the persistent objects of the database.
    ''' </summary>
    Friend Sub Terminate()
        Try
            TraceIn()
            ' Undoes both registrations made in the constructor, in the same order.
            PWBO.Database.RemovePersistentObject(Me)
            PWBO.Database.RemoveEventSink(Me)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

#Region "IPACTwareDescriptor implementation"
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            ' The base id is fetched only while m_Id is empty and is then stored, so every later
            ' read returns the same id for this node.
            If m_Id = "" Then
                m_Id = MyBase.IPACTwareDescriptor_id
            End If
            Return m_Id
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PACTwareEnumObjectTyp
        Get
            Return PACTwareEnumObjectTyp.OBJT_DEVICE_TOPOLOGY
        End Get
    End Property
#End Region

#Region "IPACTwareProjectNode"
    Public Function AddEventSink(ByVal sink As IPACTwareProjectNodeEvents) As Boolean Implements IPACTwareProjectNode.AddEventSink
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' The sink must also implement IPACTwareDescriptor: its id is the key, and a failing
            ' cast leaves the result False. The result of clsCollection.Add is passed on as the
            ' return value.
            blnRet = m_CallbackCol.Add(sink, CType(sink, IPACTwareDescriptor).id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Function RemoveEventSink(ByVal sink As IPACTwareProjectNodeEvents) As Boolean Implements IPACTwareProjectNode.RemoveEventSink
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' The sink is found again by the same descriptor id that AddEventSink used as the key.
            blnRet = m_CallbackCol.Remove(CType(sink, IPACTwareDescriptor).id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public ReadOnly Property CatalogueObject() As IPACTwareCatalogueNode Implements IPACTwareProjectNode.CatalogueObject
        Get
            Return m_CatalogueNode
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements IPACTwareProjectNode.Caption
        Get
            ' Caption and Icon come from the catalogue entry, so all nodes made from one entry
            ' show the same caption and icon.
            Return m_CatalogueNode.Name
        End Get
    End Property

    Public ReadOnly Property ChangeState() As PACTwareEnumNodeChangeState Implements IPACTwareProjectNode.ChangeState
        Get
            ' Only two states are reported: Changed while m_Changed is set, LOADED otherwise.
            If m_Changed Then
                Return PACTwareEnumNodeChangeState.PWNodeChange_Changed
            End If
            Return PACTwareEnumNodeChangeState.LOADED
        End Get
    End Property

    Public ReadOnly Property Childs() As IPACTwareProjectNodeCollection Implements IPACTwareProjectNode.Childs
        Get
            Return m_ChildsCol
        End Get
    End Property

    Public Function GetPrintStream(ByVal type As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements IPACTwareProjectNode.GetPrintStream
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        ' No print stream is produced for any type or typinfo.
        Return ""
    End Function

    Public Overrides ReadOnly Property IPACTwareInfomation_Icon() As Icon Implements IPACTwareProjectNode.Icon
        Get
            Return m_CatalogueNode.Icon
        End Get
    End Property

    Public ReadOnly Property ObjectPointer() As Object Implements IPACTwareProjectNode.ObjectPointer
        Get
            ' Returns the driver object itself, the same object Dtm returns.
            Return m_Dtm
        End Get
    End Property

    Public ReadOnly Property OnlineState() As PACTwareEnumNodeOnlineState Implements IPACTwareProjectNode.OnlineState
        Get
            Return m_OnlineState
        End Get
    End Property

    Public ReadOnly Property Parents() As IPACTwareProjectNodeCollection Implements IPACTwareProjectNode.Parents
        Get
            Return m_ParentsCol
        End Get
    End Property

    Public ReadOnly Property Tagname() As String Implements IPACTwareProjectNode.Tagname
        Get
            ' No node has a tag name; the result is always empty.
            Return ""
        End Get
    End Property

    Public ReadOnly Property Comment() As String Implements IPACTwareProjectNode.Comment
        Get
            Return m_Comment
        End Get
    End Property

    Public ReadOnly Property ChangeDate() As Date Implements IPACTwareProjectNode.ChangeDate
        Get
            Return m_ChangeDate
        End Get
    End Property

    Public ReadOnly Property CreationDate() As Date Implements IPACTwareProjectNode.CreationDate
        Get
            Return m_CreationDate
        End Get
    End Property

    Public Function ForceLoad() As Boolean Implements IPACTwareProjectNode.ForceLoad
        ' A node is built with its driver already in place, so ForceLoad has nothing to load and
        ' Loaded is always True.
        Return True
    End Function

    Public ReadOnly Property Loaded() As Boolean Implements IPACTwareProjectNode.Loaded
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property NodeTyp() As PACTwareEnumProjectNodeTyp Implements IPACTwareProjectNode.Typ
        Get
            Return PACTwareEnumProjectNodeTyp.PNT_DEVICE
        End Get
    End Property

    Public Property Visible() As Boolean Implements IPACTwareProjectNode.Visible
        Get
            Return m_Visible
        End Get
        Set(ByVal Value As Boolean)
            m_Visible = Value
        End Set
    End Property
#End Region

#Region "IPACTwarePersistentData"
    ''' <summary>
    ''' The descriptor-based pair stores nothing. Saving goes through GetData and SetData, and
    ''' SetPersistentData always reports failure.
    ''' </summary>
    Public Function GetPersistentData(ByVal Descriptor As IPACTwareDescriptor) As String Implements IPACTwarePersistentData.GetPersistentData
        Return ""
    End Function

    Public Function SetPersistentData(ByVal Descriptor As IPACTwareDescriptor, ByVal data As String) As Boolean Implements IPACTwarePersistentData.SetPersistentData
        Return False
    End Function

    ''' <summary>
    ''' The data block that clsPWDO.CreateNodeFromBlob and CreateNodeFromClipboardBlob read back:
    ''' Id, Vendor, Nicname, the dates, the comment, SingleChannel (a hidden channel) and, for each
    ''' parameter, "ParData" &amp; Name.
    ''' </summary>
    Public Function GetData() As String Implements IPACTwarePersistentData.GetData
        Dim strRet As String = ""
        Dim stmOut As New System.IO.MemoryStream
        ' Stream and writer are created before the Try; the writer fills stmOut in memory only.
        Dim wrtOut As New System.Resources.ResXResourceWriter(stmOut)
        Try
            TraceIn()
            wrtOut.AddResource("Version", "1")
            wrtOut.AddResource("Id", Me.IPACTwareDescriptor_id)
            wrtOut.AddResource("Vendor", m_CatalogueNode.Vendor)
            wrtOut.AddResource("Nicname", CType(m_CatalogueNode, clsCatalogueNode).Nicname)
            wrtOut.AddResource("CreationDate", m_CreationDate)
            wrtOut.AddResource("ChangeDate", m_ChangeDate)
            wrtOut.AddResource("Comment", m_Comment)
            ' A hidden node, such as the single channel of a communication node, is saved with
            ' SingleChannel True.
            wrtOut.AddResource("SingleChannel", Not m_Visible)
            ' One entry per driver parameter, with the parameter's name appended to the prefix and
            ' its value stored as it is.
            For Each par As PACTwareParameter In m_Dtm.Parameter
                wrtOut.AddResource(CNODE_PAR_DATA & par.name, par.value)
            Next
            ' Close makes the writer produce the resx document into stmOut; ToArray still works on
            ' the closed MemoryStream.
            wrtOut.Close()
            ' The same UTF-8 encoding is used by SetData to read the text back. On an exception
            ' the empty string is returned.
            strRet = System.Text.Encoding.UTF8.GetString(stmOut.ToArray)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return strRet
    End Function

    ''' <summary>
    ''' Puts the parameters ("ParData" &amp; Name) of a data block from GetData into the driver.
    ''' </summary>
    Public Sub SetData(ByVal data As String) Implements IPACTwarePersistentData.SetData
        ' The reader is built before the Try, from the UTF-8 bytes of the text that GetData
        ' produced.
        Dim rdrIn As New System.Resources.ResXResourceReader(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data)))
        Try
            TraceIn()
            For Each entry As DictionaryEntry In rdrIn
                ' Only keys that begin with the prefix are parameters; Id, Vendor, the dates and
                ' the rest are skipped. Mid from Len + 1 strips the prefix: ParDataX gives X.
                If Left(CStr(entry.Key), Len(CNODE_PAR_DATA)) = CNODE_PAR_DATA Then
                    m_Dtm.Parameter(Mid(CStr(entry.Key), Len(CNODE_PAR_DATA) + 1)).value = entry.Value
                End If
            Next
            ' Assigning the collection to itself calls the driver's Parameter setter once, after
            ' all values have been set.
            m_Dtm.Parameter = m_Dtm.Parameter
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The parent node; a root node names the device object, whose id no node of the project
    ''' file carries, so that it becomes a root again when loaded.
    ''' </summary>
    Public ReadOnly Property ParentNode() As IPACTwareDescriptor Implements IPACTwarePersistentData.ParentNode
        Get
            If m_ParentsCol.Count = 0 Then
                Return PWDO
            End If
            ' Only the first parent is returned; the constructor never adds more than one.
            Return m_ParentsCol.Item(1)
        End Get
    End Property

    Public ReadOnly Property Changed() As Boolean Implements IPACTwarePersistentData.Changed
        Get
            Return m_Changed
        End Get
    End Property

    Public Function LockData() As Boolean Implements IPACTwarePersistentData.LockData
        ' No lock is held, so locking and unlocking always succeed.
        Return True
    End Function

    Public Function UnlockData() As Boolean Implements IPACTwarePersistentData.UnlockData
        Return True
    End Function
#End Region

#Region "IPACTwareProjectNodeTopology"
    ''' <summary>
    ''' A child is valid when one of its required protocols is supported here.
    ''' </summary>
    Public Function AddChildValid(ByVal node As IPACTwareCatalogueNode) As Boolean Implements IPACTwareProjectNodeTopology.AddChildValid
        Dim blnRet As Boolean = False
        Dim i, j As Integer
        Try
            TraceIn()
            ' Every pair of required and supported protocol is compared by Id, and one match is
            ' enough. Example: a child that requires protocols A and B under a node that supports
            ' only B gives True.
            For i = 1 To node.RequiredProtocols.Count
                For j = 1 To m_CatalogueNode.SupportedProtocols.Count
                    If node.RequiredProtocols.Item(i).Id = m_CatalogueNode.SupportedProtocols.Item(j).Id Then
                        blnRet = True
                    End If
                Next j
            Next i
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Sub OnAddChild(ByVal node As IPACTwareProjectNode) Implements IPACTwareProjectNodeTopology.OnAddChild
        Try
            TraceIn()
            ' Only this node's child list changes; the parent list of the child is not touched
            ' here.
            m_ChildsCol.Add(node)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnRemoveChild(ByVal node As IPACTwareProjectNode) Implements IPACTwareProjectNodeTopology.OnRemoveChild
        Try
            TraceIn()
            m_ChildsCol.Remove(node)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function RemoveChildValid(ByVal node As IPACTwareProjectNode) As Boolean Implements IPACTwareProjectNodeTopology.RemoveChildValid
        ' Any child may be removed.
        Return True
    End Function
#End Region

#Region "IPACTwareProjectNodeInt"
    ''' <summary>
    ''' Overload for the Int sinks; it is keyed by descriptor id like the other AddEventSink, but it
    ''' uses its own collection.
    ''' </summary>
    Public Function AddEventSink(ByVal sink As IPACTwareProjectNodeIntEvents) As Boolean Implements IPACTwareProjectNodeInt.AddEventSink
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            blnRet = m_CallbackIntCol.Add(sink, CType(sink, IPACTwareDescriptor).id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Function RemoveEventSink(ByVal sink As IPACTwareProjectNodeIntEvents) As Boolean Implements IPACTwareProjectNodeInt.RemoveEventSink
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            blnRet = m_CallbackIntCol.Remove(CType(sink, IPACTwareDescriptor).id)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public ReadOnly Property DeviceObject() As IPACTwareDevice Implements IPACTwareProjectNodeInt.DeviceObject
        Get
            Return PWDO
        End Get
    End Property

    ''' <summary>
    ''' Connects the driver to the device. The new state goes as OnOnlineState (2 connected,
    ''' 1 disconnected) to the node sinks, then OnConnect to the Int sinks.
    ''' </summary>
    Public Function Connect() As Boolean Implements IPACTwareProjectNodeInt.Connect
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' A failed connect still notifies the sinks: the node reports disconnected, the Int
            ' sinks get OnConnect, and True is returned. The result tells that the call ran
            ' through, not that the device is online.
            If m_Dtm.Connect(Nothing) Then
                SetOnlineState(PACTwareEnumNodeOnlineState.PACTwareOnlineStateConnected)
            Else
                SetOnlineState(PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected)
            End If
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnConnect(Me.IPACTwareDescriptor_id)
            Next
            blnRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Function Disconnect() As Boolean Implements IPACTwareProjectNodeInt.Disconnect
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' The driver's answer is not checked; the node reports disconnected in every case.
            m_Dtm.DisConnect(Nothing)
            SetOnlineState(PACTwareEnumNodeOnlineState.PACTwareOnlineStateDisconnected)
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnDisConnect(Me.IPACTwareDescriptor_id)
            Next
            blnRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Reads the parameters from the device into the driver; the node then counts as changed.
    ''' </summary>
    Public Function Upload() As Boolean Implements IPACTwareProjectNodeInt.Upload
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' The driver fills its own parameter collection; the change flag is then set before
            ' the Int sinks hear OnUpload.
            m_Dtm.UploadParameter(Nothing, m_Dtm.Parameter)
            SetChangeFlag(True)
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnUpload(Me.IPACTwareDescriptor_id)
            Next
            blnRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Writes the driver's parameters to the device.
    ''' </summary>
    Public Function Download() As Boolean Implements IPACTwareProjectNodeInt.Download
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            ' Unlike Upload, this leaves the change flag as it is.
            m_Dtm.DownloadParameter(Nothing, m_Dtm.Parameter)
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnDownload(Me.IPACTwareDescriptor_id)
            Next
            blnRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' Only passes the start of a project download on to the Int sinks; True is returned even when
    ''' a sink throws.
    ''' </summary>
    Public Function StartProjectDownload() As Boolean Implements IPACTwareProjectNodeInt.StartProjectDownload
        Try
            TraceIn()
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnStartProjectDownload(Me.IPACTwareDescriptor_id)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Counterpart of StartProjectDownload for the end of the download, and it also always returns
    ''' True.
    ''' </summary>
    Public Function EndProjectDownload() As Boolean Implements IPACTwareProjectNodeInt.EndProjectDownload
        Try
            TraceIn()
            For Each sink As IPACTwareProjectNodeIntEvents In Sinks(m_CallbackIntCol)
                sink.OnEndProjectDownload(Me.IPACTwareDescriptor_id)
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The calls run synchronously; nothing is left to cancel.
    ''' </summary>
    Public Function Cancel() As Boolean Implements IPACTwareProjectNodeInt.Cancel
        Return True
    End Function
#End Region

#Region "IPACTwareDatabaseEvents"
    ''' <summary>
    ''' Loading and locking need no reaction from the node.
    ''' </summary>
    Public Sub OnLoadData(ByVal name As String) Implements IPACTwareDatabaseEvents.OnLoadData
    End Sub

    Public Sub OnLockData(ByVal ThisObject As IPACTwareDescriptor) Implements IPACTwareDatabaseEvents.OnLockData
    End Sub

    ''' <summary>
    ''' Once the project is saved, the node counts as unchanged.
    ''' </summary>
    Public Sub OnSaveData(ByVal name As String) Implements IPACTwareDatabaseEvents.OnSaveData
        Try
            TraceIn()
            ' Clears the flag and tells the node sinks; the change date keeps its last value.
            SetChangeFlag(False)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function OnUnLockData(ByVal ThisObject As IPACTwareDescriptor) As Boolean Implements IPACTwareDatabaseEvents.OnUnLockData
        ' Unlocking is always allowed.
        Return True
    End Function
#End Region

    ''' <summary>
    ''' changedate before creationdate, as clsAction passes them. An empty id gives the node a
    ''' new GUID.
    ''' </summary>
    Public Sub New(ByVal dtm As PACTwareConfigDTM, ByVal cataloguenode As IPACTwareCatalogueNode, ByVal parentnode As IPACTwareProjectNode, ByVal id As String, ByVal changedate As Date, ByVal creationdate As Date, ByVal comment As String)
        MyBase.New()
        Try
            TraceIn()
            m_Dtm = dtm
            m_CatalogueNode = cataloguenode
            ' A root node gets no parent, and ParentNode then returns PWDO.
            If Not parentnode Is Nothing Then
                m_ParentsCol.Add(parentnode)
            End If
            ' An empty id is stored as it is and is replaced on the first read of
            ' IPACTwareDescriptor_id.
            m_Id = id
            m_ChangeDate = changedate
            m_CreationDate = creationdate
            m_Comment = comment
            ' From creation the node is a persistent object and a database event sink, so
            ' OnSaveData reaches it; Terminate removes both registrations.
            PWBO.Database.AddPersistentObject(Me)
            PWBO.Database.AddEventSink(Me)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

End Class
