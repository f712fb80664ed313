' Models one catalogue entry for a device type: multi-language name and description, vendor,
' group, icon, required and supported protocols, and DTM feature and category values. Registered
' event sinks and per-descriptor persistent strings are both kept in VB Collections keyed by the
' descriptor id. Changing visibility or persistent data notifies every sink and sets the changed
' flag. GetData writes the whole state as ResX XML and clears the flag. SetData first checks the
' mimetypes, then rebuilds the state from such XML and also clears the flag on success. Localised
' text is chosen through the low byte of the current language.
Option Strict On
Option Explicit On
Option Compare Binary
Imports PWUtil
Imports PWID

Public Class clsCatalogueNode
    Inherits clsPWBase
    Implements IPACTwareCatalogueNode
    Implements IPACTwarePersistentData
    Implements IPACTwareControlInformation

#Region " Class Fields "
    Private Const CAKTVERSION = "1"
    Private Const CCAT_VERSION = "Version"
    Private Const CCAT_VISIBLE = "Visible"
    Private Const CCAT_VENDOR = "Vendor"
    Private Const CCAT_DESCRIPTION = "Description"
    Private Const CCAT_DEVICETYPEID = "DeviceTypeId"
    Private Const CCAT_GROUP = "Group"
    Private Const CCAT_ICON = "Icon"
    Private Const CCAT_NAME = "Name"
    Private Const CCAT_DTMFEATURE = "DtmFeature"
    Private Const CCAT_NICNAME = "Nicname"
    Private Const CCAT_CLASSNAME = "Classname"
    Private Const CCAT_CATEGORY = "Category"
    Private Const CCAT_DTMTYPE = "DtmType"
    Private Const CCAT_DATAID = "DataId"
    Private Const CCAT_DATA = "Data"
    Private Const CCAT_SUPPPROTOCOL = "SupportedProtocol"
    Private Const CCAT_SUPPPROTOCOLNAME = "SupportedProtocolName"
    Private Const CCAT_REQPROTOCOL = "RequiredProtocol"
    Private Const CCAT_REQPROTOCOLNAME = "RequiredProtocolName"
    ''' <summary>
    ''' Set by the Visible setter and by SetPersistentData. Cleared by GetData and by a successful
    ''' SetData.
    ''' </summary>
    Private m_Changed As Boolean
    ''' <summary>
    ''' Event sinks keyed by their descriptor id, so each descriptor can be registered at most once.
    ''' </summary>
    Private m_CallbackCol As New Collection
    ''' <summary>
    ''' Holds clsDataSet entries keyed by descriptor id. GetData writes them in collection order,
    ''' numbered from 1.
    ''' </summary>
    Private m_PersDataCol As New Collection
    Private m_Description As String
    Private m_DeviceTypeid As String
    Private m_Group As String
    Private m_Icon As System.Drawing.Icon
    ''' <summary>
    ''' m_Language keeps the full value given to the setter. m_BaseLanguage keeps only its low byte,
    ''' which is the id that GetStringById looks up.
    ''' </summary>
    Private m_Language As Integer
    Private m_BaseLanguage As Integer
    Private m_Name As String
    Private m_RequiredProtocols As IPACTwareProtocolCollection = New clsProtocolCollection
    Private m_SupportedProtocols As IPACTwareProtocolCollection = New clsProtocolCollection
    Private m_Vendor As String
    Private m_Visible As Boolean = True
    ' DTM Properties
    Private m_DTMFeature As Long
    Private m_Nicname As String
    Private m_Classname As String
    Private m_Category As Long
    Private m_DtmType As Long
#End Region

#Region " IPACTwareCatalogueNode "
    ''' <summary>
    ''' Picks one language's text from a packed string. With id 7, the pattern is "007"; for
    ''' "#0007;TEXT|#0009;OTHER" InStr finds it at position 3. Mid from position 6 then passes
    ''' ";TEXT|#0009;OTHER" to NextString with "|" as the separator. If "007" occurs nowhere, the
    ''' string is treated as numeric-prefixed or as plain text.
    ''' </summary>
    Function GetStringById(ByRef id As Integer, ByVal lngstr As String) As String
        Dim retval As String
        Dim pos As Integer

        ' Searching for format:     #0002;LANGUAGE_0002
        '                           #0002;LANGUAGE_0002|#0003;LANGUAGE_0003
        pos = InStr(lngstr, Format(id, "000"))
        ' The match is the first occurrence of the three digits anywhere in the string. Only those
        ' three characters are skipped, so the text handed on starts right after them.
        If (pos > 0) Then
            retval = clsStringUtil.NextString(Mid(lngstr, pos + 3), "|", "", False)
            GetStringById = retval
            Exit Function
        End If

        ' Searching for format:     0002;LANGUAGE_0002
        '                           0002;LANGUAGE_0002|0003;LANGUAGE_0003
        If (IsNumeric(Left(lngstr, 3))) Then
            retval = clsStringUtil.NextString(Mid(lngstr, 4), "|", "", False)
            GetStringById = retval
            Exit Function
        End If

        ' Searching for format:     LANGUAGE_0002
        '                           LANGUAGE_0002|LANGUAGE_0003
        retval = clsStringUtil.NextString(lngstr, "|", "", False)
        GetStringById = retval
    End Function
    Friend ReadOnly Property DTMFeature() As Long
        Get
            DTMFeature = m_DTMFeature
        End Get
    End Property
    Friend ReadOnly Property Nicname() As String
        Get
            Nicname = m_Nicname
        End Get
    End Property
    Friend ReadOnly Property Classname() As String
        Get
            Classname = m_Classname
        End Get
    End Property
    Friend ReadOnly Property DtmType() As Long
        Get
            DtmType = m_DtmType
        End Get
    End Property
    ''' <summary>
    ''' Only UI_ABOUT yields a ProgId ("ctrlAbout"); every other type returns an empty string.
    ''' typinfo is not used.
    ''' </summary>
    Function GetUserInterfaceProgId(ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As String Implements PWID.IPACTwareCatalogueNode.GetUserInterfaceProgId
        Dim retval As String = ""
        Try
            TraceIn()
            Select Case typ
                Case PACTwareEnumUserinterfaceType.UI_ABOUT
                    retval = "ctrlAbout"
            End Select
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return retval
    End Function
    Function AddEventSink(ByVal sink As IPACTwareCatalogueNodeEvents) As Boolean Implements PWID.IPACTwareCatalogueNode.AddEventSink
        AddEventSink = False
        Try
            TraceIn()
            ' A sink that does not also implement IPACTwareDescriptor fails this cast, and the
            ' outer handler returns False.
            Dim tmp As IPACTwareDescriptor = CType(sink, IPACTwareDescriptor)
            Try
                ' Adding an id that is already present throws and is swallowed. A repeat
                ' registration therefore still returns True and keeps the first sink.
                m_CallbackCol.Add(sink, tmp.id, Nothing, Nothing)
            Catch ex As Exception
                ' Already in list!!
            End Try
            AddEventSink = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Function RemoveEventSink(ByVal sink As IPACTwareCatalogueNodeEvents) As Boolean Implements PWID.IPACTwareCatalogueNode.RemoveEventSink
        RemoveEventSink = False
        Try
            TraceIn()
            Dim tmp As IPACTwareDescriptor = CType(sink, IPACTwareDescriptor)
            Try
                ' The result becomes True only when the id was actually registered; an unknown id
                ' leaves it False.
                m_CallbackCol.Remove(tmp.id)
                RemoveEventSink = True
            Catch ex As Exception
                ' Not in list!!
            End Try
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
#End Region

#Region " IPACTwarePersistentData "
    Function GetPersistentData(ByVal Descriptor As PWID.IPACTwareDescriptor) As String Implements PWID.IPACTwarePersistentData.GetPersistentData
        GetPersistentData = ""
        Try
            TraceIn()
            Dim data As clsDataSet = Nothing
            Try
                ' A missing key makes Item throw. That is caught, so an unknown descriptor yields
                ' an empty string rather than an error.
                data = CType(m_PersDataCol.Item(Descriptor.id), clsDataSet)
            Catch ex As Exception
                ' No entry found!
            End Try
            If (Not data Is Nothing) Then
                GetPersistentData = CStr(data.Data)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Function SetPersistentData(ByVal Descriptor As PWID.IPACTwareDescriptor, ByVal data As String) As Boolean Implements PWID.IPACTwarePersistentData.SetPersistentData
        SetPersistentData = False
        Try
            TraceIn()
            Try
                ' Removing first lets a repeat call replace the stored value, since Add with an
                ' existing key would throw.
                m_PersDataCol.Remove(Descriptor.id)
            Catch ex As Exception
                ' No entry present
            End Try
            Dim entry As New clsDataSet(Descriptor.id, data)
            m_PersDataCol.Add(entry, Descriptor.id)
            Dim count As Long
            ' Collections are 1-based, hence 1 To Count. If a sink throws, the new value is
            ' already stored, but m_Changed stays unset and the result is False.
            For count = 1 To m_CallbackCol.Count
                Dim tmp As IPACTwareCatalogueNodeEvents = _
                CType(m_CallbackCol.Item(count), IPACTwareCatalogueNodeEvents)
                tmp.OnChange(Me)
            Next count
            m_Changed = True
            SetPersistentData = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
#End Region

#Region " IPACTwareCatalogueNode "
    Public ReadOnly Property Description() As String _
        Implements IPACTwareCatalogueNode.Description
        Get
            Description = GetStringById(m_BaseLanguage, m_Description)
        End Get
    End Property
    Public ReadOnly Property DeviceObject() As IPACTwareDevice _
        Implements IPACTwareCatalogueNode.DeviceObject
        Get
            DeviceObject = PWDO
        End Get
    End Property
    Public ReadOnly Property DeviceTypeid() As String _
        Implements IPACTwareCatalogueNode.DeviceTypeid
        Get
            DeviceTypeid = m_DeviceTypeid
        End Get
    End Property
    Public ReadOnly Property Group() As String _
        Implements IPACTwareCatalogueNode.Group
        Get
            Group = m_Group
        End Get
    End Property
    Public ReadOnly Property Icon() As System.Drawing.Icon _
        Implements IPACTwareCatalogueNode.Icon
        Get
            Icon = m_Icon
        End Get
    End Property
    Public Property Language() As Integer _
        Implements IPACTwareCatalogueNode.Language
        Get
            Language = m_Language
        End Get
        Set(ByVal Value As Integer)
            m_Language = Value
            ' Example: &H0407 gives a base language of 7, so Name and Description look for "007"
            ' in their packed strings.
            m_BaseLanguage = Value And &HFF
        End Set
    End Property
    Public ReadOnly Property Name() As String _
        Implements IPACTwareCatalogueNode.Name
        Get
            Name = GetStringById(m_BaseLanguage, m_Name)
        End Get
    End Property
    Public ReadOnly Property RequiredProtocols() As IPACTwareProtocolCollection _
        Implements IPACTwareCatalogueNode.RequiredProtocols
        Get
            RequiredProtocols = m_RequiredProtocols
        End Get
    End Property
    Public ReadOnly Property SupportedProtocols() As IPACTwareProtocolCollection _
        Implements IPACTwareCatalogueNode.SupportedProtocols
        Get
            SupportedProtocols = m_SupportedProtocols
        End Get
    End Property
    Public ReadOnly Property Vendor() As String _
        Implements IPACTwareCatalogueNode.Vendor
        Get
            Vendor = m_Vendor
        End Get
    End Property
    Public Property Visible() As Boolean _
        Implements IPACTwareCatalogueNode.Visible
        Get
            Visible = m_Visible
        End Get
        Set(ByVal Value As Boolean)
            Try
                TraceIn()
                m_Visible = Value
                Dim count As Long
                ' Iterate through all catalogue event sinks
                For count = 1 To m_CallbackCol.Count
                    Dim tmp As IPACTwareCatalogueNodeEvents = _
                    CType(m_CallbackCol.Item(count), IPACTwareCatalogueNodeEvents)
                    tmp.OnChange(Me)
                    tmp.OnVisible(Me, Value)
                Next count
                m_Changed = True
                TraceOut(Nothing)
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        End Set
    End Property
    Public ReadOnly Property PrivateNode() As Boolean _
        Implements IPACTwareCatalogueNode.PrivateNode
        Get
            ' Category 0 marks a private node; any other value, including negative ones, marks it
            ' public.
            PrivateNode = m_Category = 0
        End Get
    End Property
    ''' <summary>
    ''' m_DTMFeature is read as bit flags: 1 for online parameters, 2 for parametrization and
    ''' commissioning, 4 for data archiving. With a value of 6, commissioning and archiving are
    ''' supported but online parameters are not. Use cases not listed always count as supported.
    ''' </summary>
    Public Function UseCaseSupported(ByVal usecase As PACTwareEnumDeviceUseCase) As Boolean _
        Implements IPACTwareCatalogueNode.UseCaseSupported
        Dim retval As Boolean = False
        Try
            TraceIn()
            Select Case usecase
                Case PACTwareEnumDeviceUseCase.DEVICE_PARAMETRIZATION, PACTwareEnumDeviceUseCase.DEVICE_COMMISSIONING
                    retval = (m_DTMFeature And 2) <> 0
                Case PACTwareEnumDeviceUseCase.DATA_ARCHIVING
                    retval = (m_DTMFeature And 4) <> 0
                Case PACTwareEnumDeviceUseCase.ONLINE_PARAMETERS
                    retval = (m_DTMFeature And 1) <> 0
                Case Else
                    retval = True
            End Select
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return retval
    End Function
#End Region

#Region " IPACTwarePersistentData "
    Public ReadOnly Property Changed() As Boolean _
        Implements IPACTwarePersistentData.Changed
        Get
            Changed = m_Changed
        End Get
    End Property
    ''' <summary>
    ''' The key names and the numbering below must match what SetData reads back, or saved
    ''' catalogues will not load.
    ''' </summary>
    Public Function GetData() As String _
        Implements IPACTwarePersistentData.GetData
        GetData = ""
        Try
            TraceIn()

            ' Data gets saved during package deployment. Any changes of the file format may lead to INCOMPATIBILITIES !!!!
            Dim gOutData As New System.IO.MemoryStream
            Dim gWriter As New Resources.ResXResourceWriter(gOutData)
            ' Save DTM version - May be used for upgrading in future releases
            gWriter.AddResource(CCAT_VERSION, CAKTVERSION)
            ' Save all changeable items
            gWriter.AddResource(CCAT_VISIBLE, m_Visible)
            gWriter.AddResource(CCAT_VENDOR, m_Vendor)
            gWriter.AddResource(CCAT_DESCRIPTION, m_Description)
            gWriter.AddResource(CCAT_DEVICETYPEID, m_DeviceTypeid)
            gWriter.AddResource(CCAT_GROUP, m_Group)
            gWriter.AddResource(CCAT_ICON, m_Icon)
            gWriter.AddResource(CCAT_NAME, m_Name)

            Dim pcount As Long
            Dim prot As IPACTwareProtocol
            ' Required Protocols
            For pcount = 1 To m_RequiredProtocols.Count
                prot = m_RequiredProtocols.Item(pcount)
                ' Str gives a leading space for positive numbers, and Trim removes it, so keys
                ' look like "RequiredProtocol1". Each protocol writes an id key and a name key
                ' under the same number.
                gWriter.AddResource(CCAT_REQPROTOCOL & Trim(Str(pcount)), prot.Id)
                gWriter.AddResource(CCAT_REQPROTOCOLNAME & Trim(Str(pcount)), prot.Name)
            Next pcount
            ' Supported Protocols
            For pcount = 1 To m_SupportedProtocols.Count
                prot = m_SupportedProtocols.Item(pcount)
                gWriter.AddResource(CCAT_SUPPPROTOCOL & Trim(Str(pcount)), prot.Id)
                gWriter.AddResource(CCAT_SUPPPROTOCOLNAME & Trim(Str(pcount)), prot.Name)
            Next pcount


            ' Save DTM properties
            gWriter.AddResource(CCAT_DTMFEATURE, m_DTMFeature)
            gWriter.AddResource(CCAT_NICNAME, m_Nicname)
            gWriter.AddResource(CCAT_CLASSNAME, m_Classname)
            gWriter.AddResource(CCAT_CATEGORY, m_Category)
            gWriter.AddResource(CCAT_DTMTYPE, m_DtmType)

            Dim count As Long
            Dim data As clsDataSet
            ' Iterate through all persistent DTM data
            For count = 1 To m_PersDataCol.Count
                data = CType(m_PersDataCol.Item(count), clsDataSet)
                gWriter.AddResource(CCAT_DATAID & Trim(Str(count)), data.Key)
                gWriter.AddResource(CCAT_DATA & Trim(Str(count)), data.Data)
            Next count

            ' Close flushes the writer into the memory stream; ToArray before this would miss the
            ' output.
            gWriter.Close()
            ' Cleared before the XML string is built. If that conversion fails, the node already
            ' reports itself as unchanged.
            m_Changed = False
            GetData = System.Text.Encoding.UTF8.GetString(gOutData.ToArray)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public Sub SetData(ByVal data As String) _
    Implements IPACTwarePersistentData.SetData
        Try
            TraceIn()
            TraceOut(Nothing)

            Dim idx As Long
            Dim resid, resdata As String
            ' Runs before any field is touched. A rejected mimetype throws into the handler below,
            ' so the node keeps its previous state.
            CheckResourceMimeTypes(data)
            Dim gInStream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
            Dim gReader As New Resources.ResXResourceReader(gInStream)
            ' Missing keys fall back to the given defaults: visible, vendor "<UNKNOWN>", empty
            ' strings and no icon.
            m_Visible = CBool(modResXml.GetEntry(gReader, CCAT_VISIBLE, True))
            m_Vendor = CStr(modResXml.GetEntry(gReader, CCAT_VENDOR, "<UNKNOWN>"))
            m_Description = CStr(modResXml.GetEntry(gReader, CCAT_DESCRIPTION, ""))
            m_DeviceTypeid = CStr(modResXml.GetEntry(gReader, CCAT_DEVICETYPEID, ""))
            m_Group = CStr(modResXml.GetEntry(gReader, CCAT_GROUP, ""))
            m_Icon = CType(modResXml.GetEntry(gReader, CCAT_ICON, Nothing), System.Drawing.Icon)

            m_Name = CStr(modResXml.GetEntry(gReader, CCAT_NAME, ""))

            idx = 1
            Dim newcol As New clsProtocolCollection
            ' Reading stops at the first missing numbered id. A gap such as entries 1 and 3 loads
            ' only entry 1; a missing name alone becomes an empty string.
            Do
                resid = CStr(modResXml.GetEntry(gReader, CCAT_SUPPPROTOCOL & Trim(Str(idx)), Nothing))
                If (resid Is Nothing) Then Exit Do
                resdata = CStr(modResXml.GetEntry(gReader, CCAT_SUPPPROTOCOLNAME & Trim(Str(idx)), ""))
                newcol.Add(New clsProtocol(resid, resdata))
                idx = idx + 1
            Loop
            ' The collection is swapped in only after the loop finishes, so a failure inside the
            ' loop leaves the old protocols in place.
            m_SupportedProtocols = newcol


            idx = 1
            newcol = New clsProtocolCollection
            Do
                resid = CStr(modResXml.GetEntry(gReader, CCAT_REQPROTOCOL & Trim(Str(idx)), Nothing))
                If (resid Is Nothing) Then Exit Do
                resdata = CStr(modResXml.GetEntry(gReader, CCAT_REQPROTOCOLNAME & Trim(Str(idx)), ""))
                newcol.Add(New clsProtocol(resid, resdata))
                idx = idx + 1
            Loop
            m_RequiredProtocols = newcol

            m_DTMFeature = CLng(modResXml.GetEntry(gReader, CCAT_DTMFEATURE, 0))
            m_Nicname = CStr(modResXml.GetEntry(gReader, CCAT_NICNAME, ""))
            m_Classname = CStr(modResXml.GetEntry(gReader, CCAT_CLASSNAME, ""))
            m_Category = CLng(modResXml.GetEntry(gReader, CCAT_CATEGORY, CType(0, Short)))
            m_DtmType = CLng(modResXml.GetEntry(gReader, CCAT_DTMTYPE, 0))

            ' Persitent DTM data
            m_PersDataCol = New Collection
            idx = 1
            Do
                resid = CStr(modResXml.GetEntry(gReader, CCAT_DATAID & Trim(Str(idx)), Nothing))
                If (resid Is Nothing) Then Exit Do
                resdata = CStr(modResXml.GetEntry(gReader, CCAT_DATA & Trim(Str(idx)), ""))
                Dim entry As New clsDataSet(resid, resdata)
                m_PersDataCol.Add(entry, resid)
                idx = idx + 1
            Loop

            ' Reached only when every step succeeds; any failure leaves the flag as it was.
            m_Changed = False
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
    Public Function LockData() As Boolean _
        Implements IPACTwarePersistentData.LockData
        ' Both lock and unlock always report success unless tracing itself throws.
        LockData = False
        Try
            TraceIn()
            LockData = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
    Public ReadOnly Property ParentNode() As IPACTwareDescriptor _
        Implements IPACTwarePersistentData.ParentNode
        Get
            ' The owning parent is taken from PWDO, the same object that DeviceObject returns.
            Return CType(PWDO, IPACTwareDescriptor)
        End Get
    End Property
    Public Function UnlockData() As Boolean _
        Implements IPACTwarePersistentData.UnlockData
        UnlockData = False
        Try
            TraceIn()
            UnlockData = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function
#End Region

#Region " clsCatalogueNode "

    ' Resource entries are written as plain values or type converter byte arrays only
    Private Shared Sub CheckResourceMimeTypes(ByVal data As String)
        ' DTDs are ignored and no resolver is set, so parsing reaches no external entities.
        Dim settings As New System.Xml.XmlReaderSettings
        settings.DtdProcessing = System.Xml.DtdProcessing.Ignore
        settings.XmlResolver = Nothing
        Using xs As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(data))
            Using xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(xs, settings)
                While xr.Read()
                    ' Only "data" and "metadata" elements are inspected. An element with no
                    ' mimetype, or with the byte-array serialized mimetype, passes; any other
                    ' mimetype throws SerializationException.
                    If xr.NodeType = System.Xml.XmlNodeType.Element AndAlso _
                       (xr.LocalName = "data" OrElse xr.LocalName = "metadata") Then
                        Dim mime As String = xr.GetAttribute("mimetype")
                        If Not String.IsNullOrEmpty(mime) AndAlso _
                           mime <> Resources.ResXResourceWriter.ByteArraySerializedObjectMimeType Then
                            Throw New System.Runtime.Serialization.SerializationException("Unsupported resource mimetype: " & mime)
                        End If
                    End If
                End While
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Setting Language through the property also derives m_BaseLanguage. Visibility defaults to
    ''' true, and both protocol collections start empty.
    ''' </summary>
    Public Sub New()
        Me.Language = MainLanguage.SelectedLCID
    End Sub
    ' Use this constructor to generate nodes
    Public Sub New(ByVal nicname As String, ByVal classname As String, _
                   ByVal name As String, ByVal description As String, ByVal vendor As String, _
                   ByVal group As String, ByVal icon As System.Drawing.Icon, _
                   ByVal suppcol As PWID.IPACTwareProtocolCollection, _
                   ByVal reqcol As PWID.IPACTwareProtocolCollection, _
                   ByVal dtmfeature As Long, ByVal category As Long, _
                   ByVal dtmtype As Long, ByVal devicetypid As String)
        ' The delegated constructor has already set the language. The protocol collections passed
        ' in are stored directly, replacing the empty defaults.
        Me.New()
        Me.Language = MainLanguage.SelectedLCID
        m_Nicname = nicname
        m_Classname = classname
        m_DTMFeature = dtmfeature
        m_Category = category
        m_DtmType = dtmtype
        m_DeviceTypeid = devicetypid
        m_Name = name
        m_Description = description
        m_Vendor = vendor
        m_Group = group
        m_Icon = icon
        m_SupportedProtocols = suppcol
        m_RequiredProtocols = reqcol
    End Sub
#End Region

End Class
