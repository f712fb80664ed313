Imports PWID
Imports PWUtil
Imports PACTwareHelper

''' <summary>
''' Device object for the kernel. It stores the kernel's interfaces in module globals, builds
''' catalogue nodes from the driver entries in the registry, and queues create and delete requests
''' for project nodes in an action queue. It also supplies the device menu and the control prog IDs
''' behind that menu.
''' </summary>
Public Class clsPWDO
    Inherits clsPWBase
    Implements IPACTwareDevice
    Implements IPACTwareDeviceInt
    Implements IPACTwareControlInformation

    ''' <summary>
    ''' Description file name passed to clsLanguage in Initialise; all captions and the scan title
    ''' are read through that language object.
    ''' </summary>
    Private Const LANGDESFILE As String = "PWPWILNG"

    Private m_CreateCatalogueThread As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Event sinks keyed by their descriptor id. AddEventSink and RemoveEventSink maintain it, and
    ''' the end of a scan hands the new catalogue collection to every entry.
    ''' </summary>
    Private m_CallbackCol As clsCollection = New clsCollection
    ''' <summary>
    ''' True from the START callback until the scan finishes; only while it is set does a stop
    ''' request ask the user for confirmation.
    ''' </summary>
    Private m_ScanStarted As Boolean
    ''' <summary>
    ''' Created anew by each GetCatalogueNodes call. The scan sets Max to the number of registry
    ''' entries and reports each entry through SetState.
    ''' </summary>
    Private m_ScanProgress As clsProgessAction
    ''' <summary>
    ''' Reset by GetCatalogueNodes and set when the user confirms a stop. It turns both the scan
    ''' result and the GetCatalogueNodes result into False.
    ''' </summary>
    Private m_ScanCancel As Boolean
    ''' <summary>
    ''' Queue for create and delete requests. The public node methods only enqueue work here and
    ''' pass on the Boolean that AddAction returns.
    ''' </summary>
    Private m_Action As New clsAction
    ''' <summary>
    ''' Holds interface pointers; Terminate calls Marshal.Release once per entry and then drops the
    ''' collection.
    ''' </summary>
    Private m_ObjPtrCol As clsCollection = New clsCollection

#Region "Scann Device Description Files - callback -"
    ''' <summary>
    ''' Progress callback created in GetCatalogueNodes with Me as dataobject, so This and Me are the
    ''' same object. STOPVALID returns whether a stop may proceed. START runs the whole scan and
    ''' returns True unless a stop was confirmed. Any other state falls through to Return Nothing,
    ''' which is False.
    ''' </summary>
    Private Function ScanDtmsCallback(ByVal state As clsProgessAction.CALLBACK_TYPE, ByVal dataobject As Object) As Boolean
        Dim This As clsPWDO = CType(dataobject, clsPWDO)
        Dim ask As Boolean
        Select Case state
            Case clsProgessAction.CALLBACK_TYPE.STOPVALID
                ' Before the scan has started a stop is allowed without asking; once it runs, the
                ' user must answer YES.
                If This.m_ScanStarted Then
                    Dim Ret As PWID.PACTwareEnumMessageReturn = ShowMessage(1201, 292, 0, "")
                    If Ret = PWID.PACTwareEnumMessageReturn.YES Then
                        ' The scan loop does not read this flag. It only changes the final result
                        ' here and in GetCatalogueNodes, while SetState returning False is what
                        ' ends the loop early.
                        Me.m_ScanCancel = True
                        Return (True)
                    Else
                        Return (False)
                    End If
                Else
                    Return (True)
                End If
            Case clsProgessAction.CALLBACK_TYPE.START
                ' Mark the scan as running so that later stop requests prompt the user.
                This.m_ScanStarted = True
                Dim pwcitemscol As PWID.IPACTwareCatalogueNodeCollection
                ' Nodes are added through the concrete collection; sinks receive the same object
                ' through its interface type.
                Dim pwcitemscolinside As clsCatalogueNodeCollection = New clsCatalogueNodeCollection
                pwcitemscol = pwcitemscolinside
                Dim pwctemp As clsCatalogueNode
                Dim i As Long
                Dim Vendor As String
                Dim Group As String
                Dim NICFile As String
                Dim axSalve As WelraTo.PACTwareConfigDTM
                Dim cass As String
                Dim NameField As String
                Dim DescriptionField As String
                Dim strErr As String
                Dim p As PACTwareHelper.clsPicture
                Dim mainNodeImage As System.Drawing.Icon = Nothing
                Dim DtmTypeMask As Long
                Dim strID As String
                Dim cassname As String
                Dim dtmtype As Integer
                p = New PACTwareHelper.clsPictureClass
                Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine
                ' Each subkey under Components is one driver entry, and its name is used as the
                ' key for every later registry read.
                Dim enty As Microsoft.VisualBasic.Collection = clsRegistry.EnumerateSections(regkey _
                                                                , "Software\PACTware Edition 2\Components")
                ' With no subkeys the loop runs zero times, but the sinks are still called, with
                ' an empty collection.
                If enty Is Nothing Then
                    enty = New Microsoft.VisualBasic.Collection
                End If
                ' Progress runs from 1 to the entry count, matching the 1-based Collection index
                ' i.
                This.m_ScanProgress.Max = enty.Count
                For i = 1 To enty.Count
                    cassname = CStr(enty.Item(CInt(i)))
                    modGlobalVariables.PWBOLog.Add(modGlobalVariables.PWDO, PACTwareEnumLogTyp.LOG_INFO, "PW-IDL DTM: " & cassname)
                    ' When SetState returns False the loop ends; nodes built so far are still
                    ' delivered to the sinks below.
                    If Not This.m_ScanProgress.SetState(i, cassname) Then
                        Exit For
                    End If
                    Vendor = CStr(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                    , "Software\PACTware Edition 2\Components", cassname, "Vendor", ""))
                    ' A numeric vendor is wrapped in angle brackets, so "17" becomes "<17>". A
                    ' blank or whitespace-only vendor gets the placeholder text instead.
                    If IsNumeric(Vendor) = True Then
                        Vendor = "<" & Vendor & ">"
                    Else
                        If Trim(Vendor) = "" Then
                            Vendor = "<UNKONWN VENDOR>"
                        End If
                    End If
                    Group = CStr(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                    , "Software\PACTware Edition 2\Components", cassname, "Group", ""))
                    axSalve = Nothing
                    ' The unnamed default value of the entry is the class name given to
                    ' CreateObject; an empty value means no object is created.
                    cass = CStr(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                    , "Software\PACTware Edition 2\Components", cassname, "", ""))
                    modGlobalVariables.PWBOLog.Add(modGlobalVariables.PWDO, PACTwareEnumLogTyp.LOG_INFO, " CASS: " & cass)
                    ' An entry without a class name keeps no values of the previous driver
                    NameField = "000" & cassname & "|"
                    ' Name and description fields are lists of entries. Each entry is a
                    ' three-digit language code, then the text, then a "|". Code "000" marks a
                    ' single entry with no language.
                    DescriptionField = "000|"
                    NICFile = cassname
                    DtmTypeMask = 0
                    mainNodeImage = Nothing
                    If cass <> "" Then
                        Try
                            ' When creation throws, axSalve stays Nothing and strErr receives the
                            ' VB error number and text, which later becomes the description.
                            axSalve = CType(CreateObject(cass), WelraTo.PACTwareConfigDTM)
                        Catch Exeption As System.Exception
                            strErr = Trim(Str(Err.Number)) & " - " & Err.Description
                        End Try
                        If axSalve Is Nothing = False Then
                            With axSalve
                                ' Each driver call gets its own Try, so a driver that rejects one
                                ' member is still catalogued with whatever the other calls return.
                                Try
                                    .typename = cassname
                                Catch
                                End Try
                                Try
                                    .SetDefaultParameters()
                                Catch
                                End Try
                                NICFile = cassname
                                ' Clear the defaults so that only entries read from the driver
                                ' remain in the fields.
                                NameField = ""
                                DescriptionField = ""
                                ' One name entry, and at most one description entry, is built for
                                ' each configured language.
                                If modGlobalVariables.MainLanguage.LanguageCount > 0 Then
                                    Dim j As Integer
                                    For j = 1 To modGlobalVariables.MainLanguage.LanguageCount
                                        ' Only the low 8 bits of the LCID are kept and later
                                        ' printed as three digits; for example 1031 And 255 = 7,
                                        ' which gives the code "007".
                                        Dim lcid As Integer = modGlobalVariables.MainLanguage.GetLanguageLcid(j - 1) And 255
                                        Try
                                            ' The driver's language is switched before its strings
                                            ' are read, so resources 201 and 202 come back in that
                                            ' language.
                                            .Language = lcid
                                        Catch Exeption As System.Exception
                                        End Try
                                        Try
                                            ' String 201 supplies the name. If it cannot be read,
                                            ' the entry name is used, so every language always
                                            ' gets a name entry.
                                            strID = .LoadResString(201)
                                        Catch Exeption As System.Exception
                                            strID = cassname
                                        End Try
                                        NameField = NameField & Format(lcid, "000") & strID & "|"
                                        ' A description entry is added only when string 202 loads.
                                        ' The description field can therefore hold fewer entries
                                        ' than the name field, or be empty.
                                        Try
                                            strID = .LoadResString(202)
                                            DescriptionField = DescriptionField & Format(lcid, "000") & strID & "|"
                                        Catch Exeption As System.Exception
                                        End Try
                                    Next j
                                Else
                                    ' With no configured languages, each field holds a single
                                    ' "000" entry. A missing description gives "000|".
                                    Try
                                        strID = .LoadResString(201)
                                    Catch Exeption As System.Exception
                                        strID = cassname
                                    End Try
                                    NameField = "000" & strID & "|"
                                    Try
                                        strID = .LoadResString(202)
                                    Catch Exeption As System.Exception
                                        strID = ""
                                    End Try
                                    DescriptionField = "000" & strID & "|"
                                End If
                                ' A nonzero DTMType value in the registry is used as given and
                                ' skips probing the driver.
                                DtmTypeMask = CLng(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                                        , "Software\PACTware Edition 2\Components", cassname, "DTMType", _
                                         0))

                                ' Probing saves the driver's current dtmtype, then writes each
                                ' known type and reads it back. A type that reads back unchanged
                                ' is OR-ed into the mask, and the saved value is restored
                                ' afterwards.
                                If DtmTypeMask = 0 Then
                                    Try
                                        dtmtype = .dtmtype
                                    Catch ex As Exception
                                    End Try
                                    Dim r As Short
                                    For r = 0 To 10
                                        Dim mask As Integer
                                        Select Case r
                                            Case 0
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_INFO
                                            Case 1
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_DESC
                                            Case 2
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_PARAMETER
                                            Case 3
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_DIAGNOSE
                                            Case 4
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_MEASURE
                                            Case 5
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_SIMULATE
                                            Case 6
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_ONLINE
                                            Case 7
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_SERVICE
                                            Case 8
                                                mask = WelraTo.DTM_TYPE.ID_TYPE_TREND
                                        End Select
                                        Try
                                            .dtmtype = mask
                                            ' A driver that accepts a type keeps the written
                                            ' value; if it refuses or coerces it, the read-back
                                            ' differs and the bit stays clear.
                                            If .dtmtype = mask Then
                                                DtmTypeMask = DtmTypeMask Or mask
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                    ' Restore the type read before probing, so the probe leaves
                                    ' the driver's own setting as it was.
                                    Try
                                        .dtmtype = dtmtype
                                    Catch ex As Exception
                                    End Try
                                End If

                                mainNodeImage = Nothing
                                Try
                                    Dim Pic As Object = Nothing
                                    ' The picture goes through temp.tmp in the PACTware path to
                                    ' become an Icon. Any failure leaves mainNodeImage Nothing, so
                                    ' the protocol-based icon below is used.
                                    Pic = .LoadResPicture(101, 1)
                                    If Pic Is Nothing = False Then
                                        p = New clsPictureClass()
                                        p.SaveOlePicture(PACTware.Path & "temp.tmp", Pic)
                                        Dim f As System.IO.StreamReader
                                        f = New System.IO.StreamReader(PACTware.Path & "temp.tmp")
                                        Try
                                            mainNodeImage = New System.Drawing.Icon(f.BaseStream)
                                        Finally
                                            f.Close()
                                        End Try
                                    End If
                                Catch ex As Exception
                                End Try

                            End With
                        Else
                            ' Failed creation: the name falls back to the entry name, the
                            ' description carries the error text, and the icon comes from the
                            ' assembly resources.
                            NameField = "000" & cassname & "|"
                            DescriptionField = "000" & strErr & "|"
                            mainNodeImage = New System.Drawing.Icon(dataobject.GetType(), "LOADERROR.ico")
                        End If
                    End If
                    ' Category defaults to 0 and DTMFeature defaults to -1 when the entry lacks
                    ' them; both go unchanged into the node.
                    Dim pwdtypenr As Long = CLng(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                    , "Software\PACTware Edition 2\Components", cassname, "Category", CShort(0)))
                    Dim dtmfeature As Long
                    dtmfeature = CLng(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine _
                    , "Software\PACTware Edition 2\Components", cassname, "DTMFeature", -1))

                    Dim pwcpro As PWUtil.clsProtocol
                    Dim colParentInterface As clsProtocolCollection = New clsProtocolCollection
                    Dim colChildInterface As clsProtocolCollection = New clsProtocolCollection
                    Dim ifacenr As Short
                    Dim parentprotid As Integer
                    Dim childprotid As Integer
                    Dim iniFile As String
                    Dim iniSection As String
                    Dim iniKey As String
                    Dim iniDefault As String
                    Dim iniValue As String
                    Dim strSep As String
                    Dim strRest As String
                    Dim protName As String
                    ' Interface index 0 reads the unsuffixed value names "ParentInterface" and
                    ' "ChildInterface"; index n reads names with the suffix n, such as
                    ' "ParentInterface1".
                    ifacenr = 0
                    Do
                        ' The loop ends at the first missing parent value. If ParentInterface and
                        ' ParentInterface1 exist but ParentInterface2 does not, two passes run and
                        ' child values are read only for indices 0 and 1.
                        parentprotid = CInt(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware Edition 2\Components", cassname, "ParentInterface" & IIf(ifacenr = 0, "", Trim(Str(ifacenr))), CShort(-1)))
                        If parentprotid = -1 Then
                            Exit Do
                        End If
                        iniFile = PACTware.Path & "PWIDL.INI"
                        iniSection = "Protocols"
                        ' The protocol ID, formatted with an eight-digit pattern, is the key in
                        ' the Protocols section of PWIDL.INI.
                        iniKey = PWUtil.clsStringUtil.FormatHexString(parentprotid, "00000000")
                        iniDefault = ""
                        iniValue = PWUtil.clsInifile.GetSettingIni(iniFile, iniSection, iniKey, iniDefault)
                        If iniValue <> "" Then
                            strSep = ";"
                            strRest = ""
                            ask = False
                            ' The upper-cased field that NextString returns for the ";" separator
                            ' names the protocol, and clsProtocol also receives iniValue.
                            protName = UCase(PWUtil.clsStringUtil.NextString(iniValue, strSep, strRest, ask))
                            pwcpro = New clsProtocol(protName, iniValue)
                            Try
                                ' An Add that throws, for example on a protocol already present,
                                ' is ignored and the scan goes on.
                                colParentInterface.Add(pwcpro)
                            Catch Exeption As System.Exception
                            End Try
                        Else
                            ' An ID without an INI entry is only logged; the node then lacks that
                            ' protocol.
                            modGlobalVariables.PWBOLog.Add(modGlobalVariables.PWDO, PACTwareEnumLogTyp.LOG_INFO, " PARENTINTERFACE <" & PWUtil.clsStringUtil.FormatHexString(parentprotid, "00000000") & "> not found!")
                        End If

                        ' The child value is not tested against -1. A missing child value is
                        ' looked up like any other and, when the INI has no such key, only logged.
                        childprotid = CInt(clsRegistry.GetRegValue(Microsoft.Win32.Registry.LocalMachine, "Software\PACTware Edition 2\Components", cassname, "ChildInterface" & IIf(ifacenr = 0, "", Trim(Str(ifacenr))), CShort(-1)))

                        iniFile = PACTware.Path & "PWIDL.INI"
                        iniSection = "Protocols"
                        iniKey = PWUtil.clsStringUtil.FormatHexString(childprotid, "00000000")
                        iniDefault = ""
                        iniValue = PWUtil.clsInifile.GetSettingIni(iniFile, iniSection, iniKey, iniDefault)
                        If iniValue <> "" Then
                            strSep = ";"
                            strRest = ""
                            ask = False
                            protName = UCase(PWUtil.clsStringUtil.NextString(iniValue, strSep, strRest, ask))
                            pwcpro = New clsProtocol(protName, iniValue)
                            Try
                                colChildInterface.Add(pwcpro)
                            Catch Exeption As System.Exception
                            End Try
                        Else
                            modGlobalVariables.PWBOLog.Add(modGlobalVariables.PWDO, PACTwareEnumLogTyp.LOG_INFO, " CHILDINTERFACE <" & PWUtil.clsStringUtil.FormatHexString(childprotid, "00000000") & "> not found!")
                        End If
                        ifacenr = ifacenr + 1
                    Loop
                    ' If no icon came from the driver: parent and child protocols give the gateway
                    ' icon, only parent protocols give the device icon, and only child protocols
                    ' give the communication icon. With neither, the node has no image.
                    If mainNodeImage Is Nothing = True Then
                        If colParentInterface.Count > 0 Then
                            If colChildInterface.Count > 0 Then
                                mainNodeImage = New System.Drawing.Icon(This.GetType(), "GATEWAY.ICO")
                            Else
                                mainNodeImage = New System.Drawing.Icon(This.GetType(), "DEVICE.ICO")
                            End If
                        Else
                            If colChildInterface.Count > 0 Then
                                mainNodeImage = New System.Drawing.Icon(This.GetType(), "COMMUNICATION.ICO")
                            End If
                        End If
                    End If
                    ' The constructor receives the child protocols before the parent protocols;
                    ' keep this order when changing either list.
                    pwctemp = New clsCatalogueNode(cassname _
                                        , cass _
                                        , NameField _
                                        , DescriptionField _
                                        , Vendor _
                                        , Group _
                                        , mainNodeImage _
                                        , colChildInterface _
                                        , colParentInterface _
                                        , dtmfeature _
                                        , pwdtypenr _
                                        , DtmTypeMask _
                                        , NICFile)
                    pwcitemscolinside.Add(pwctemp)
                    Try
                        ' Tells a created driver to discard itself. When no object exists, the
                        ' call throws on Nothing and the empty Catch absorbs it.
                        axSalve.Escape(axSalve, "PACTWARE_DELETE_DTM", 0)
                    Catch
                    End Try
                    axSalve = Nothing
                Next
                ' After the loop, every registered sink gets the same collection, including a
                ' partial one after an early stop.
                Dim pwc As PWUtil.clsCollection = This.CallbackCol
                Dim cback As PWID.IPACTwareDeviceEvents
                For i = 1 To pwc.Count
                    cback = CType(pwc.Item(i, Nothing), PWID.IPACTwareDeviceEvents)
                    cback.OnGetCatalogueNodes(pwcitemscol)
                Next i
                This.m_ScanStarted = False
                ' Not False is -1, so 1 And -1 = 1, which converts to True; after a confirmed
                ' stop, Not True is 0, so the result is 0, which is False.
                Return (1 And (Not Me.m_ScanCancel))
        End Select
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Reloads the menu captions into globals, using the class's type name as the section and the
    ''' German texts as fallbacks, then pushes the language change to every project node of type
    ''' clsProjectNode.
    ''' </summary>
    Private Sub SetLanguage()
        Dim strClass As String = TypeName(Me)
        modGlobalVariables.MenuParameterStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuParameter", "Parameter")
        modGlobalVariables.MenuOnlineStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuOnline", "&Online Parameter")
        modGlobalVariables.MenuOfflineStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuOffline", "O&ffline Parameter")
        modGlobalVariables.MenuMeasurementStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuMeasurement", "&Messwert")
        modGlobalVariables.MenuDiagnosisStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuDiagnosis", "&Diagnose")
        modGlobalVariables.MenuTrendStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuTrend", "&Trend")
        modGlobalVariables.MenuSimulateStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuSimulate", "&Simulation")
        modGlobalVariables.MenuServiceStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuService", "Ser&vice")
        modGlobalVariables.MenuSetValueStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuSetValue", "&Sollwert")
        modGlobalVariables.MenuAnalyseStr = modGlobalVariables.MainLanguage.GetString(strClass, "MenuAnalyse", "&Gerätestruktur Upload")

        ' With no project open, only the global captions change.
        If PWBO.Project Is Nothing = False Then
            Dim projcol As IPACTwareProjectNodeCollection = PWBO.Project.Collection
            Dim c As Integer
            Dim p As IPACTwareProjectNode
            For c = 1 To projcol.Count
                p = projcol.Item(c)
                If TypeOf (p) Is clsProjectNode Then
                    CType(p, clsProjectNode).SetLanguage()
                End If
            Next
        End If
    End Sub
#Region "Class Property Code"
    Friend Sub AddObjGarbagePtr(ByVal obj As Object)
        Try
            ' The garbage collector frees managed drivers; there is no pointer left to collect
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lets the scan callback reach the sinks through the object it receives as dataobject.
    ''' </summary>
    Friend ReadOnly Property CallbackCol() As clsCollection
        Get
            CallbackCol = m_CallbackCol
        End Get
    End Property
#End Region

#Region "IPACTwareDescriptor implementation"
    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return ("PWDO_PWIDL")
        End Get
    End Property
    ''' <summary>
    ''' Fixed identifier returned as this object's descriptor id.
    ''' </summary>
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String Implements IPACTwareDescriptor.id
        Get
            IPACTwareDescriptor_id = "{F458DA44-A6FB-4e01-BF22-996C8918C143}"
        End Get
    End Property
    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PACTwareEnumObjectTyp Implements IPACTwareDescriptor.typ
        Get
            IPACTwareDescriptor_typ = PACTwareEnumObjectTyp.OBJ_DEVICE
        End Get
    End Property
#End Region

#Region "IPACTwareDeviceInt"
    ''' <summary>
    ''' The sink must also implement IPACTwareDescriptor; otherwise the cast throws, ShowExeption
    ''' reports it, and the result is False. A second sink with the same id fails on Add silently,
    ''' and True is still returned.
    ''' </summary>
    Public Function AddEventSink(ByVal sink As IPACTwareDeviceEvents) As Boolean Implements IPACTwareDeviceInt.AddEventSink
        Dim bRet As Boolean = False
        Try
            TraceIn()
            Dim desc As IPACTwareDescriptor
            desc = CType(sink, IPACTwareDescriptor)
            Try
                m_CallbackCol.Add(sink, desc.id, Nothing, Nothing)
            Catch ex As Exception
            End Try

            bRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
    ''' <summary>
    ''' Removal by descriptor id. An id that is not registered throws inside the inner Try, and the
    ''' method still returns True.
    ''' </summary>
    Public Function RemoveEventSink(ByVal sink As IPACTwareDeviceEvents) As Boolean Implements IPACTwareDeviceInt.RemoveEventSink
        Dim bRet As Boolean = False
        Try
            TraceIn()
            Dim desc As IPACTwareDescriptor
            desc = CType(sink, IPACTwareDescriptor)
            Try
                m_CallbackCol.Remove(desc.id)
                bRet = True
            Catch ex As Exception
            End Try
            bRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function

    ''' <param name="parent">Parent Project Node</param>
    ''' <param name="clipboard">Project Node on Clipboard</param>
    ''' <param name="cataloguenode">Object of choosen Catalogue Node</param>
    Public Function CreateNode(ByVal parent As PWID.IPACTwareProjectNode _
                             , ByVal clipboard As PWID.IPACTwareProjectNode _
                             , ByVal cataloguenode As PWID.IPACTwareCatalogueNode) As Boolean Implements IPACTwareDeviceInt.CreateNode
        Dim bRet As Boolean = False
        Try
            TraceIn()
            bRet = True

            If bRet = True Then
                ' At least one of the catalogue node and the clipboard node is needed. When only
                ' the clipboard is given, its catalogue object is used.
                If cataloguenode Is Nothing = True And clipboard Is Nothing = True Then
                    bRet = False
                End If
            End If
            If bRet = True Then
                If cataloguenode Is Nothing = True Then
                    cataloguenode = clipboard.CatalogueObject
                End If
            End If
            If bRet = True Then
                If Not parent Is Nothing Then
                    If parent.CatalogueObject.DeviceObject Is modGlobalVariables.PWDO Then
                        bRet = True
                    End If
                Else
                    bRet = True
                End If
            End If
            If bRet = True Then

                If parent Is Nothing = True Then
                    ' A node without a parent may be created only when its catalogue node requires
                    ' no protocols.
                    If cataloguenode.RequiredProtocols.Count > 0 Then
                        bRet = False
                    End If
                Else
                    Dim j As Long
                    Dim i As Long
                    Dim prot As PWID.IPACTwareProtocol
                    Dim scan As PWID.IPACTwareProtocol
                    ' Under a parent, one match is enough: a required protocol whose Id equals any
                    ' protocol the parent supports. For example, requiring {A, B} under a parent
                    ' supporting {B} passes. A node with no required protocols fails here.
                    bRet = False
                    For i = 1 To cataloguenode.RequiredProtocols.Count
                        prot = cataloguenode.RequiredProtocols.Item(i)
                        For j = 1 To parent.CatalogueObject.SupportedProtocols.Count
                            scan = parent.CatalogueObject.SupportedProtocols.Item(j)
                            If scan.Id = prot.Id Then
                                bRet = True
                                Exit For
                            End If
                        Next j
                        If bRet = True Then
                            Exit For
                        End If
                    Next
                End If
            End If
            If bRet = True Then
                ' The node is not built here; the request is queued, and the result is whether
                ' AddAction accepted it.
                Dim act As clsActionData = New clsActionData(clsActionData.PWIDL_ACTION_ITEM.ID_CREATE_NODE, parent, cataloguenode, clipboard, Nothing, "", Nothing)
                bRet = m_Action.AddAction(act)
            End If
            TraceOut(Nothing)
        Catch ex As System.Exception
            ShowExeption(ex)
        End Try
        CreateNode = bRet
    End Function
    ''' <param name="node">Project Node to be deleted</param>
    ''' <param name="deletepermanent">Object will be deleted after succesfull action</param>
    Public Function DeleteNode(ByVal node As PWID.IPACTwareProjectNode, ByVal deletepermanent As Boolean) As Boolean Implements IPACTwareDeviceInt.DeleteNode
        Dim bRet As Boolean = False
        Try
            TraceIn()
            bRet = True
            ' Deletion is only queued. The node travels in the slot for an existing node, and the
            ' other slots stay empty.
            Dim act As clsActionData = New clsActionData(clsActionData.PWIDL_ACTION_ITEM.ID_DELETE_NODE, Nothing, Nothing, Nothing, node, "", Nothing)
            bRet = m_Action.AddAction(act)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        DeleteNode = bRet

    End Function
    ''' <summary>
    ''' Resets the cancel flag and builds a progress action around ScanDtmsCallback, using the
    ''' localized "Search" title. The result is True only when Start returns True and no stop was
    ''' confirmed.
    ''' </summary>
    Public Function GetCatalogueNodes() As Boolean Implements IPACTwareDeviceInt.GetCatalogueNodes
        Dim bRet As Boolean = False
        Try
            TraceIn()
            Me.m_ScanCancel = False
            Dim objLang As clsLanguage = modGlobalVariables.MainLanguage
            Dim LangItemname As String = "Suche PW-IDL DTMs ..."
            Dim LangItem As String = "Search"
            Dim str As String = objLang.GetString("clsPWDO", LangItem, LangItemname)
            Me.m_ScanProgress = New clsProgessAction(AddressOf ScanDtmsCallback, Me, str)
            If Me.m_ScanProgress.Start = True Then
                bRet = True
            End If
            If bRet Then bRet = Not Me.m_ScanCancel
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
    Public Property Language() As Integer Implements IPACTwareDeviceInt.Language
        Get
            ' The language lives in the shared MainLanguage object, so reading it needs Initialise
            ' to have run first.
            Language = modGlobalVariables.MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            modGlobalVariables.MainLanguage.SetLanguageLcid(Value, False)
            ' After the LCID changes, the captions and the open project nodes are refreshed.
            SetLanguage()
        End Set
    End Property

    ''' <summary>
    ''' Does nothing apart from tracing and always returns False.
    ''' </summary>
    Public Function MoveNode(ByVal node As PWID.IPACTwareProjectNode, ByVal newparentnode As PWID.IPACTwareProjectNode) As Boolean Implements IPACTwareDeviceInt.MoveNode
        Dim bRet As Boolean = False
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        MoveNode = bRet
    End Function
#End Region

#Region "IPACTwareDevice Kernel interface"
    Public Function Initialise(ByVal kernel As PWID.IPACTwareKernel) As Boolean _
        Implements IPACTwareDevice.Initialise
        Dim bRet As Boolean = False
        Try
            TraceIn()
            ' Every other member reads these globals, so Initialise must run first. If the kernel
            ' lacks the log or error-handler interface, the cast throws, the remaining globals
            ' stay unset, and the result is False.
            modGlobalVariables.PWBO = kernel
            modGlobalVariables.PWBOLog = CType(kernel, PWID.IPACTwareLog)
            modGlobalVariables.PWBOError = CType(kernel, PWID.IPACTwareErrorHandler)
            modGlobalVariables.PWPOUiKernel = modGlobalVariables.PWBO.UserInterface()
            modGlobalVariables.PWPOWindowCol = CType(modGlobalVariables.PWBO.UserInterface(), PWID.IPACTwareWindowCollection)
            modGlobalVariables.PWDB = modGlobalVariables.PWBO.Database()
            ' Other code compares catalogue device objects against this global, so it must point
            ' at this instance.
            modGlobalVariables.PWDO = Me
            modGlobalVariables.PWIDLEvent = New clsPACTwareEvent
            modGlobalVariables.PACTware = New clsPACTware
            ' Language 
            modGlobalVariables.MainLanguage = New clsLanguage(modGlobalVariables.PACTware, LANGDESFILE, "PWHLPGER.CHM", "GER", "Deutsch", 1031)
            ' If the device language differs from the kernel's, it is set through the device
            ' interface. Otherwise SetLanguage is called directly so the captions are still
            ' loaded.
            If CType(Me, PWID.IPACTwareDevice).Language <> kernel.Language Then
                CType(Me, PWID.IPACTwareDevice).Language = kernel.Language
            Else
                SetLanguage()
            End If
            bRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Initialise = bRet
    End Function
    ''' <summary>
    ''' Clears every global that Initialise set, so no other member works until Initialise runs
    ''' again. It then releases the stored pointers.
    ''' </summary>
    Public Sub Terminate() Implements IPACTwareDevice.Terminate
        Try
            TraceIn()
            modGlobalVariables.PWBO = Nothing
            modGlobalVariables.PWBOLog = Nothing
            modGlobalVariables.PWBOError = Nothing
            modGlobalVariables.PWPOUiKernel = Nothing
            modGlobalVariables.PWPOWindowCol = Nothing
            modGlobalVariables.PWDB = Nothing
            modGlobalVariables.PWDO = Nothing
            modGlobalVariables.PACTware = Nothing
            modGlobalVariables.MainLanguage = Nothing
            modGlobalVariables.PWIDLEvent = Nothing
            Dim i As Integer
            Dim p As IntPtr
            For i = 1 To (m_ObjPtrCol.Count)
                p = CType(m_ObjPtrCol.Item(i, Nothing), IntPtr)
                ' Each stored pointer is released once; the other references belong to their holders
                Try
                    ' A release that throws on one pointer is ignored, so the remaining pointers
                    ' are still released.
                    System.Runtime.InteropServices.Marshal.Release(p)
                Catch
                End Try

            Next i
            m_ObjPtrCol = Nothing
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

#Region "Create Catalogue Node "
    ''' <summary>
    ''' Rebuilds a catalogue node by passing the stored text to its persistent-data SetData. If that
    ''' throws, the result is Nothing.
    ''' </summary>
    Public Function CreateCatalogueNodeFromBlob(ByVal data As String) As PWID.IPACTwareCatalogueNode Implements IPACTwareDeviceInt.CreateCatalogueNodeFromBlob
        Dim bRet As PWID.IPACTwareCatalogueNode = Nothing
        Try
            TraceIn()
            Dim instItem As New clsCatalogueNode
            Dim blobItem As PWID.IPACTwarePersistentData
            blobItem = instItem
            blobItem.SetData(data)
            bRet = instItem
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
    Public Function CreateNodeFromBlob(ByVal parentnode As PWID.IPACTwareDescriptor _
                                     , ByVal data As String) As Boolean Implements IPACTwareDeviceInt.CreateNodeFromBlob
        Dim bRet As Boolean = False
        Try
            TraceIn()
            ' The blob is ResX text, read as UTF-8. Id, Vendor and Nicname are read from it, with
            ' "" when an entry is missing.
            Dim bytearray As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
            Dim Reader As System.Resources.ResXResourceReader = New System.Resources.ResXResourceReader(bytearray)
            Dim NodeId As String
            NodeId = CStr(GetEntry(Reader, "Id", ""))
            Dim Vendor As String
            Vendor = CStr(GetEntry(Reader, "Vendor", ""))
            Dim Nicname As String
            Nicname = CStr(GetEntry(Reader, "Nicname", ""))
            Dim CataList As IPACTwareCatalogueNodeCollection = PWBO.Catalogue()
            Dim pwct As IPACTwareCatalogueNode
            Dim pwctd As clsCatalogueNode
            Dim i As Long
            ' Every catalogue node of this class with a matching Nicname and Vendor gets its own
            ' queued action carrying the same reader. The result reflects the last AddAction, or
            ' False when nothing matches.
            For i = 1 To CataList.Count
                pwct = CataList.Item(i)
                If TypeOf (pwct) Is clsCatalogueNode Then
                    pwctd = CType(pwct, clsCatalogueNode)
                    If pwctd.Nicname = Nicname Then
                        If CType(pwctd, IPACTwareCatalogueNode).Vendor = Vendor Then
                            Dim act As clsActionData = New clsActionData(clsActionData.PWIDL_ACTION_ITEM.ID_CREATE_NODE_FROMBLOB, parentnode, pwctd, Nothing, Nothing, NodeId, Reader)
                            bRet = m_Action.AddAction(act)
                        End If
                    End If
                End If
            Next i
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
    Public Function CreateNodeFromClipboardBlob(ByVal parentnode As PWID.IPACTwareDescriptor _
                                              , ByVal data As String) As String Implements IPACTwareDevice.CreateNodeFromClipboardBlob
        Dim bRet As String = ""
        Try
            TraceIn()
            Dim bytearray As System.IO.MemoryStream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
            Dim Reader As System.Resources.ResXResourceReader = New System.Resources.ResXResourceReader(bytearray)
            Dim NodeId As String
            ' A clipboard copy gets a fresh GUID instead of the Id stored in the blob, so the copy
            ' does not share the original node's identity.
            NodeId = PWUtil.clsGuid.GetGuid
            Dim Vendor As String
            Vendor = CStr(GetEntry(Reader, "Vendor", ""))
            Dim Nicname As String
            Nicname = CStr(GetEntry(Reader, "Nicname", ""))
            Dim CataList As IPACTwareCatalogueNodeCollection = PWBO.Catalogue()
            Dim pwct As IPACTwareCatalogueNode
            Dim pwctd As clsCatalogueNode
            Dim i As Long
            For i = 1 To CataList.Count
                pwct = CataList.Item(i)
                If TypeOf (pwct) Is clsCatalogueNode Then
                    pwctd = CType(pwct, clsCatalogueNode)
                    If pwctd.Nicname = Nicname Then
                        If CType(pwctd, IPACTwareCatalogueNode).Vendor = Vendor Then
                            Dim act As clsActionData = New clsActionData(clsActionData.PWIDL_ACTION_ITEM.ID_CREATE_NODE_FROMBLOB, parentnode, pwctd, Nothing, Nothing, NodeId, Reader)
                            ' The new ID is returned only when an action was queued; with no
                            ' matching catalogue node the result is "".
                            If m_Action.AddAction(act) Then bRet = NodeId
                        End If
                    End If
                End If
            Next i
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
#End Region

#Region "Device menu"
    ''' <summary>
    ''' The device menu entries of a node, by the types its driver offers (DTMType).
    ''' An entry opens ctrlParameter or ctrlProperties through ShowWindow(DeviceObject, UiTyp, UiTypInfo).
    ''' </summary>
    Public Function GetMenu(ByVal node As PWID.IPACTwareProjectNode) As PWID.IPACTwareMenu
        ' Menu entries come from the DtmType bits of the node's catalogue object. For example, a
        ' mask with the PARAMETER and TREND bits yields two entries, Parameter and Trend.
        Dim mnuRet As New clsMenu
        ' The mask and caption arrays are parallel; an index selects a driver type and its
        ' caption, so both must change together.
        Dim arrMask() As Integer = {WelraTo.DTM_TYPE.ID_TYPE_PARAMETER, WelraTo.DTM_TYPE.ID_TYPE_ONLINE, WelraTo.DTM_TYPE.ID_TYPE_MEASURE, WelraTo.DTM_TYPE.ID_TYPE_DIAGNOSE, WelraTo.DTM_TYPE.ID_TYPE_TREND, WelraTo.DTM_TYPE.ID_TYPE_SIMULATE, WelraTo.DTM_TYPE.ID_TYPE_SERVICE}
        Dim arrCaption() As String = {MenuParameterStr, MenuOnlineStr, MenuMeasurementStr, MenuDiagnosisStr, MenuTrendStr, MenuSimulateStr, MenuServiceStr}
        Dim lngType As Long
        Dim i As Integer
        Try
            TraceIn()
            ' A catalogue object that is not a clsCatalogueNode makes the cast throw; ShowExeption
            ' reports it, and the menu stays empty.
            lngType = CType(node.CatalogueObject, clsCatalogueNode).DtmType
            For i = 0 To UBound(arrMask)
                If (lngType And arrMask(i)) <> 0 Then
                    ' The first entry opens the properties interface type and every other entry
                    ' the DTM-specific type. The mask is passed as text for the window to use.
                    mnuRet.Add(New clsMenuItem(arrCaption(i), False, True, Nothing, Nothing, IIf(i = 0, PACTwareEnumUserinterfaceType.PWUserInterface_Properties, PACTwareEnumUserinterfaceType.UT_CONTROL_DTM_SPECIFIC), CStr(arrMask(i))))
                End If
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return mnuRet
    End Function
#End Region

#Region "IPACTwareControlInformation"
    Public Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType _
                                         , ByVal typinfo As String) As String Implements IPACTwareControlInformation.GetUserInterfaceProgId
        Dim bRet As String = ""
        Try
            TraceIn()
            ' DTM-specific windows use ctrlProperties; every other type, including the properties
            ' type used by the Parameter menu entry, uses ctrlParameter.
            Select Case typ
                Case PACTwareEnumUserinterfaceType.UT_CONTROL_DTM_SPECIFIC
                    bRet = "ctrlProperties"
                Case Else
                    bRet = "ctrlParameter"
            End Select
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return (bRet)
    End Function
#End Region

#Region "New / Init / Terminate"
    Public Sub New()
        ' Only the base construction runs here. Kernel state arrives later, through Initialise.
        MyBase.New()
    End Sub
#End Region

End Class
