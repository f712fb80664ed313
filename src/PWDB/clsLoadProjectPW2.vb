' Imports a project from a Jet database file into the current project. LoadProject records the
' file name and opens a progress window with this object as its event handler. The window's OnLoad
' event runs OpenProjectDatabase and then unloads the window. OpenProjectDatabase reads the
' PARAMETER and DATA tables and matches each parameter row against the catalogue by vendor and
' then by device type or device name. It packs the row's data into a ResX resource blob and hands
' it to the catalogue device, which creates the project node, and a collection maps each row ID to
' its node's GUID so later rows can find their parent. m_ActionStarted stays True while the import
' runs so UnloadValid refuses to close the window, and m_Success carries the result from OnLoad
' back to LoadProject.
Imports System.Xml
Imports Microsoft.Win32.Registry
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports PWUtil.clsXml

Partial Friend Class clsLoadProjectPW2
	Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareWindowEvents


#Region "Konstanten für Projektdaten"
    'Konstanten für Projektdaten
    Const CPROJ_HEAD As String = "PACTwareProject"
    Const CPROJ_MAIN As String = "PACTware"
    Const CPROJ_VERSION As String = "Version"
    Const CPROJ_CREATORVERSION As String = "CreatorVersion"
    Const CPROJ_CREATOR As String = "Creator"
    Const CPROJ_CREATORID As String = "CreatorId"
    Const CPROJ_NODES As String = "ProjectNodes"
    Const CPROJ_NODE As String = "ProjectNode"
    Const CPROJ_NODEID As String = "NodeId"
    Const CPROJ_NODETYPE As String = "NodeTypeId"
    Const CPROJ_NODEBASETYPE As String = "BaseNodeTypeId"
    Const CPROJ_PARENTNODE As String = "ParentNode"
    Const CPROJ_DATAELEMENT As String = "NodeData"
    Const CPROJ_DATAATTRIBUTE As String = "Data"
#End Region

#Region "Konstanten für Parameterknoten"
    ''' <summary>
    ''' Keys written into the resource blob passed to CreateNodeFromBlob; CNODE_NAME is also the
    ''' column name read from DATA rows when looking for ChannelNumber and PropertyBagSimple.
    ''' </summary>
    Const CNODE_VERSION As String = "Version"
    Const CNODE_VENDOR As String = "Vendor"
    Const CNODE_ID As String = "Id"
    Const CNODE_NICNAME As String = "Nicname"
    Const CNODE_DATAID As String = "DataId"
    Const CNODE_DATA As String = "Data"
    Const CNODE_PAR_NAME As String = "ParName"
    Const CNODE_PAR_DATATYPE As String = "ParDataType"
    Const CNODE_PAR_DATA As String = "ParData"
    Const CNODE_CHANNEL As String = "Channel"
    Const CNODE_CLASSNAME As String = "Classname"
    Const CNODE_TYPE As String = "NodeType"
    Const CNODE_NAME As String = "Name"
    Const CNODE_SINGLECHANNEL As String = "SingleChannel"
    Const CNODE_PROTOCOLL As String = "Protocoll"
    Const CNODE_PROTOCOLLID As String = "ProtocollId"
    Const CNODETYPE_NODE As String = "NODE"
    Const CNODETYPE_CHANNEL As String = "CHANNEL"
    Const CNODE_DTM_DATA As String = "DtmData"
#End Region

#Region "Membervariables"

#Region "Allgemein"

    'Hilfsvariablen
    Dim m_PWWindow As PWID.IPACTwareWindow        'Das Fenster, welches die Funktion aufruft

    ''' <summary>
    ''' Set True by LoadProject and cleared by OnLoad once the import ends, whether it succeeds or
    ''' throws; UnloadValid returns its negation, so the progress window cannot be closed
    ''' mid-import.
    ''' </summary>
    Dim m_ActionStarted As Boolean  'Gibt an, ob die Verarbeitung begonnen hat
    ''' <summary>
    ''' Written by OnLoad from OpenProjectDatabase and returned by LoadProject; if OnLoad throws
    ''' before the assignment it keeps its previous value, initially False.
    ''' </summary>
    Dim m_Success As Boolean  'Gibt an, ob die Aktion erfolreich war

    'System-Variables
    Private m_PWDB As clsPWDB      'Referenz auf die DB, die die Funktion aufruft

    'Sonstige 
    Dim m_ChannelVisible As Boolean  'Variable um den ChannelListView zu verstecken oder auch nicht

    ''' <summary>
    ''' Path of the database, set by LoadProject; the connection, the progress text, NewProject and
    ''' the callbacks all take this field, not the filename parameter.
    ''' </summary>
    Dim m_FileName As String

#End Region

#End Region

#Region "Projektdaten laden"

    ''' <summary>
    ''' Returns True once any parameter row matched a catalogue entry, even when its node was
    ''' skipped for lack of a parent; with no match it returns what NewProject returned.
    ''' </summary>
    Private Function OpenProjectDatabase(ByVal filename As String) As Boolean
        Dim hParameterRow, hRow As DataRow
        Dim hData As DataRow()
        Dim ds As DataSet
        Dim dsMemStream As MemoryStream
        Dim cn As OleDbConnection
        Dim hCatNodeCol As PWID.IPACTwareCatalogueNodeCollection
        Dim hCatNode As PWID.IPACTwareCatalogueNode
        Dim cbEvent As PWID.IPACTwareDatabaseEvents
        Dim sCurrentObject, text, channelCaption As String
        Dim hDeviceCatalogID As String
        Dim deviceName, vendor As String
        Dim devTypeName As String
        Dim i As Integer
        Dim FirstRow As Boolean
        Dim Found As Boolean
        Dim Z As Integer
        Dim anzObj As Long
        Dim incProggress As Single
        Dim incStep As Single
        Dim hCol As Collection
        Dim Parent As PWID.IPACTwareDescriptor
        Dim hParent As PWID.IPACTwareProjectNode
        Dim hColl As PWUtil.clsCollection
        Dim searchBreak As Boolean
        Dim ParentID As String
        Dim parObjId As String
        Dim NodeCode As Boolean = False
        Dim channelNumber As Integer
        Dim bReader As System.IO.BinaryReader

        Dim xml As New PWUtil.clsXml
        Dim keyValue As String

        Dim hParamDataTable, hDataTable As DataTable
        Dim hParameterAdapter, hDataAdapter As OleDb.OleDbDataAdapter

        Dim aliasName As String = TypeName(Me)
        Dim lokStringDefault As String
        sCurrentObject = "LoadDatafile"
        lokStringDefault = "Lade Projektdatei"
        ' Caption for every progress update: the localized LoadDatafile text, or the German
        ' default, followed by the file name in angle brackets.
        text = MainLanguage.GetString(aliasName, sCurrentObject, lokStringDefault) & " <" & m_FileName & ">"
        hCol = New Collection
        dsMemStream = New MemoryStream

        'Hier senden wir eine Message an die Fensterinstanz, um unseren
        'Fortschritt anzuzeigen
        hColl = New PWUtil.clsCollection
        ' Progress moves to 1 before opening and to 2 before filling; the remaining range up to
        ' 100 is split evenly below.
        incProggress = 1
        m_PWWindow.OnProgress(incProggress, text)
        cn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;" & _
        "Data Source=" & m_FileName & ";")

        ' Rows come ordered by TREELEVEL so each parent row is handled before its children; the
        ' parent lookup in hColl depends on this order.
        hParameterAdapter = New   _
             OleDbDataAdapter("SELECT * FROM PARAMETER ORDER BY TREELEVEL ASC", _
             cn)

        ' DATA rows hold the parameter values of a PARAMETER row, linked by P_ID to that row's ID.
        hDataAdapter = New            _
          OleDbDataAdapter("SELECT * FROM DATA ORDER BY P_ID ASC", cn)

        cn.Open()
        ' All rows are filled into the DataSet here, so nothing after this point needs the
        ' connection; it is closed also when a fill fails.
        Try
            incProggress = incProggress + 1
            m_PWWindow.OnProgress(incProggress, text)

            ds = New DataSet
            hParameterAdapter.Fill(ds, "PARAMETER")
            hDataAdapter.Fill(ds, "DATA")
        Finally
            cn.Close()
        End Try

        hDataTable = ds.Tables("DATA")
        hParamDataTable = ds.Tables("PARAMETER")

        ' One progress step per parameter row, one for the update right below and one per
        ' registered callback, spread over what is left of 100. Example: 10 rows and 1 callback
        ' give anzObj = 12 and incStep = 98 / 12 ≈ 8.17, so the bar ends at 100.
        anzObj = hParamDataTable.Rows.Count + 1 + m_PWDB.CallbackCol.Count

        incStep = (100 - incProggress) / anzObj
        incProggress = incProggress + incStep
        m_PWWindow.OnProgress(incProggress, text)
        ' Datenbank sichern
        NodeCode = CType(PWBO, PWID.IPACTwareAction).NewProject(m_FileName, PWID.PACTwareEnumSaveMode.CopyMode)

        'Hole die Catalogue-Node für das Dirver
        hCatNodeCol = PWBO.Catalogue
        ' The first row is only checked for a readable DEVICENAME; if that read throws, the file
        ' is reported as invalid and no row is imported, though the callbacks below still run.
        FirstRow = True
        For Each hRow In hParamDataTable.Rows
            If FirstRow Then
                FirstRow = False
                Try
                    hDeviceCatalogID = hRow("DEVICENAME")
                Catch
                    ShowMessage(MSG_INV_PW24_FILE, PWID.PACTwareEnumMessageTypes.Error, 0, "")
                    Exit For
                End Try
            End If

            incProggress = incProggress + incStep
            m_PWWindow.OnProgress(incProggress, text)
            ' Rows at tree level 1 create no node; deeper rows are compared with catalogue entries
            ' in order, and the first entry that matches ends the search.
            If hRow("TREELEVEL") > 1 Then
                Found = False
                'Nehme alle Katalogeinträge durch
                For i = 1 To hCatNodeCol.Count
                    'Hole eine Node
                    hCatNode = hCatNodeCol.Item(i)
                    'Testen auf Hersteller. Es kann sonst passieren, dass
                    'ein Katalogeintrag vorher vorhanden ist, aber von einem
                    'anderen Hersteller als in dieser Datenbank
                    deviceName = CStr(UCase(hRow("DEVICENAME")))
                    vendor = CStr(UCase(hRow("DEVICEVENDOR")))
                    devTypeName = CStr(UCase(hRow("NAME")))
                    ' Vendor must match first; then the row NAME against DeviceTypeId selects a
                    ' node built from parameter values, otherwise DEVICENAME against the catalogue
                    ' Name selects a node carrying DtmData and channel handling.
                    If (vendor = UCase(hCatNode.Vendor)) Then
                        If (devTypeName = UCase(hCatNode.DeviceTypeId)) Then
                            Found = True

                            ' beschreiben Node erzeugen
                            Dim ms As New System.IO.MemoryStream
                            ' The resources are written as ResX XML into ms; after Generate the
                            ' bytes are decoded as UTF-8 and passed to CreateNodeFromBlob.
                            Dim rw As New System.Resources.ResXResourceWriter(ms)
                            Dim tempID As String

                            ' tempID als Key
                            tempID = PWUtil.clsGuid.GetGuid
                            ' Maps the row ID, formatted by Str with its leading space (e.g. "
                            ' 7"), to the node's GUID; ParentID is formatted the same way so child
                            ' rows find this entry.
                            hColl.Add(tempID, Str(hRow("ID")), Nothing, Nothing)

                            rw.AddResource(CNODE_VERSION, "1")
                            rw.AddResource(CNODE_VENDOR, hCatNode.Vendor)
                            rw.AddResource(CNODE_ID, tempID)
                            rw.AddResource(CNODE_NICNAME, hRow("NAME"))

                            ' All DATA rows for this parameter row; each becomes one resource
                            ' named ParData followed by the row's NAME.
                            hData = hDataTable.Select("P_ID = " & _
                              Trim(Str(hRow("ID"))))

                            For Each hParameterRow In hData
                                keyValue = hParameterRow("DATA")
                                ' DATA holds raw bytes as characters: the value is padded with
                                ' Chr(0) to the type's width and cut to it, each character code
                                ' becomes one byte, and BinaryReader reads them little-endian.
                                ' Type 2 gives Int16, 3 Int32, 4 Single, 5 Double, 17 one Byte;
                                ' any other type is stored as the string.
                                Select Case hParameterRow("DATATYPE")
                                    Case 2
                                        ' VB array bounds are inclusive, so this array has three
                                        ' elements; only the first two are filled and read.
                                        ' Example: Chr(1) & Chr(2) gives bytes 1, 2 and the Int16
                                        ' 513.
                                        Dim u16Array(2) As Byte
                                        Dim us As System.Int16

                                        keyValue = Left(keyValue & Chr(0) & Chr(0), 2)

                                        For z = 1 To 2
                                            u16Array(z - 1) = Asc(Mid(keyValue, z, 1))
                                        Next

                                        dsMemStream = New MemoryStream(u16Array)
                                        bReader = New BinaryReader(dsMemStream)

                                        us = bReader.ReadInt16()

                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), us)

                                        dsMemStream = Nothing
                                        bReader = Nothing
                                    Case 3
                                        Dim u32Array(4) As Byte
                                        Dim ul As Integer

                                        ' Example: DATA = "A" pads to "A" plus three Chr(0),
                                        ' giving bytes 65, 0, 0, 0, read as 65; longer values keep
                                        ' only their first four characters.
                                        keyValue = Left(keyValue & Chr(0) & Chr(0) & Chr(0) & Chr(0), 4)

                                        For z = 1 To 4
                                            u32Array(z - 1) = Asc(Mid(keyValue, z, 1))
                                        Next

                                        dsMemStream = New MemoryStream(u32Array)

                                        bReader = New BinaryReader(dsMemStream)

                                        ul = bReader.ReadInt32()

                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), ul)

                                        dsMemStream = Nothing
                                        bReader = Nothing
                                    Case 5
                                        Dim text8 As String
                                        Dim d8Array(8) As Byte
                                        Dim dl As Double

                                        ' Same scheme over eight bytes, read as a double.
                                        text8 = keyValue & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & _
                                            Chr(0) & Chr(0) & Chr(0)

                                        keyValue = Left(text8, 8)

                                        For z = 1 To 8
                                            d8Array(z - 1) = Asc(Mid(keyValue, z, 1))
                                        Next

                                        dsMemStream = New MemoryStream(d8Array)

                                        bReader = New BinaryReader(dsMemStream)

                                        dl = bReader.ReadDouble()

                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), dl)

                                        dsMemStream = Nothing
                                        bReader = Nothing
                                    Case 17
                                        ' Char statt Bool, da sonst immer True
                                        Dim b1 As Byte
                                        ' Only the code of the first character is kept. An empty
                                        ' DATA value gives 0, padded with Chr(0) as above.
                                        b1 = Asc(keyValue & Chr(0))

                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), b1)
                                    Case 4
                                        Dim text4 As String
                                        Dim s4Array(4) As Byte
                                        Dim sng As Single

                                        ' Same scheme over four bytes, read as a single-precision
                                        ' float.
                                        text4 = keyValue & Chr(0) & Chr(0) & Chr(0) & Chr(0)

                                        keyValue = Left(text4, 4)


                                        For z = 1 To 4
                                            s4Array(z - 1) = Asc(Mid(keyValue, z, 1))
                                        Next

                                        dsMemStream = New MemoryStream(s4Array)

                                        bReader = New BinaryReader(dsMemStream)

                                        sng = bReader.ReadSingle()

                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), sng)

                                        dsMemStream = Nothing
                                        bReader = Nothing
                                    Case Else
                                        rw.AddResource(CNODE_PAR_DATA + hParameterRow("NAME"), keyValue)
                                End Select

                            Next

                            ' Generate writes the collected resources to ms; ms.ToArray is read
                            ' only after this.
                            rw.Generate()

                            'Daten sichern
                            ParentID = Str(hRow("PARENTID"))
                            ' A parent ID of 1 puts the node at the top with Parent Nothing;
                            ' otherwise the GUID stored for the parent row is looked up in the
                            ' project. If the parent row produced no node, or the project has no
                            ' node with that GUID, searchBreak is False and this row creates no
                            ' node.
                            If (ParentID <> "") Then
                                'Feststellen ob Node in der Baumstruktur vorhanden ist,
                                'falls nein mit Verarbeitung dieses Objektes beginnen
                                If Val(ParentID) = 1 Then
                                    searchBreak = True
                                    Parent = Nothing
                                Else
                                    parObjId = CStr(hColl.Item(ParentID, ""))

                                    If (parObjId <> "") Then
                                        Parent = PWBO.Project.GetProjectNode(parObjId)
                                        searchBreak = Not (Parent Is Nothing)
                                    Else
                                        Parent = Nothing
                                        searchBreak = False
                                    End If
                                End If
                            Else
                                searchBreak = True
                                Parent = Nothing
                            End If
                            If (searchBreak) Then
                                CType(hCatNode.DeviceObject, PWID.IPACTwareDeviceInt).CreateNodeFromBlob(Parent, System.Text.Encoding.UTF8.GetString(ms.ToArray))
                            End If

                            ' Set on any match, including rows skipped above because their parent
                            ' was not found.
                            NodeCode = True
                            Exit For
                        ElseIf (deviceName = UCase(hCatNode.Name)) Then
                            Found = True
                            hData = hDataTable.Select("P_ID = " & _
                              Trim(Str(hRow("ID"))))

                            'Parent Node ermitteln
                            ParentID = Str(hRow("PARENTID"))
                            If (ParentID <> "") Then
                                'Feststellen ob Node in der Baumstruktur vorhanden ist,
                                'falls nein mit Verarbeitung dieses Objektes beginnen
                                If Val(ParentID) = 1 Then
                                    searchBreak = True
                                    Parent = Nothing
                                Else
                                    parObjId = CStr(hColl.Item(ParentID, ""))

                                    If (parObjId <> "") Then
                                        Parent = PWBO.Project.GetProjectNode(parObjId)
                                        searchBreak = Not (Parent Is Nothing)
                                    Else
                                        Parent = Nothing
                                        searchBreak = False
                                    End If
                                End If
                            Else
                                searchBreak = True
                                Parent = Nothing
                            End If

                            If searchBreak Then
                                'ChennelNode herausfinden
                                channelNumber = 0
                                channelCaption = ""
                                ' With a parent, the ChannelNumber value, decoded as a 4-byte
                                ' Int32 like type 3, picks the parent's child at that 1-based
                                ' position as the real parent, and that child's caption is stored
                                ' as Channel. Example: bytes 2, 0, 0, 0 pick the second child; 0
                                ' or a number above the child count keep the original parent.
                                If Not Parent Is Nothing Then
                                    For Each hParameterRow In hData
                                        If hParameterRow(CNODE_NAME) = "ChannelNumber" Then
                                            keyValue = hParameterRow("DATA")

                                            Dim u32Array(4) As Byte

                                            keyValue = Left(keyValue & Chr(0) & Chr(0) & Chr(0) & Chr(0), 4)

                                            For z = 1 To 4
                                                u32Array(z - 1) = Asc(Mid(keyValue, z, 1))
                                            Next

                                            dsMemStream = New MemoryStream(u32Array)

                                            bReader = New BinaryReader(dsMemStream)

                                            channelNumber = bReader.ReadInt32()
                                            Exit For
                                        End If
                                    Next

                                    If (channelNumber > 0) Then
                                        hParent = Parent
                                        If (hParent.Childs.Count >= channelNumber) Then
                                            Parent = hParent.Childs.Item(channelNumber)
                                            channelCaption = CType(Parent, PWID.IPACTwareProjectNode).Caption
                                        End If
                                    End If
                                End If
                                'Daten sichern
                                ' beschreiben Node erzeugen
                                Dim ms As New System.IO.MemoryStream
                                Dim rw As New System.Resources.ResXResourceWriter(ms)
                                Dim tempID As String

                                ' tempID als Key
                                tempID = PWUtil.clsGuid.GetGuid
                                hColl.Add(tempID, Str(hRow("ID")), Nothing, Nothing)

                                ' Besides the common keys this node records its class name, the
                                ' node type NODE, the device name and, when a channel child was
                                ' chosen, its caption.
                                rw.AddResource(CNODE_VERSION, "1")
                                rw.AddResource(CNODE_VENDOR, hCatNode.Vendor)
                                rw.AddResource(CNODE_ID, tempID)
                                rw.AddResource(CNODE_NICNAME, hRow("NAME"))
                                rw.AddResource(CNODE_CLASSNAME, hRow("CLASSNAME"))
                                rw.AddResource(CNODE_TYPE, CNODETYPE_NODE)
                                rw.AddResource(CNODE_NAME, hRow("DEVICENAME"))
                                If channelCaption <> "" Then
                                    rw.AddResource(CNODE_CHANNEL, channelCaption)
                                End If

                                For Each hParameterRow In hData
                                    ' Only the first PropertyBagSimple row is used; its character
                                    ' codes become the DtmData bytes. ReDim to Len gives Len + 1
                                    ' elements, so the array ends with one extra zero byte.
                                    If hParameterRow(CNODE_NAME) = "PropertyBagSimple" Then
                                        keyValue = hParameterRow("DATA")

                                        Dim ByteArray() As Byte

                                        ReDim ByteArray(Len(keyValue))

                                        For z = 1 To Len(keyValue)
                                            ByteArray(z - 1) = Asc(Mid(keyValue, z, 1))
                                        Next

                                        rw.AddResource(CNODE_DTM_DATA, ByteArray)
                                        Exit For
                                    End If
                                Next

                                rw.Generate()

                                CType(hCatNode.DeviceObject, PWID.IPACTwareDeviceInt).CreateNodeFromBlob(Parent, System.Text.Encoding.UTF8.GetString(ms.ToArray))
                                ' Called after the node has been created, with the GUID it was
                                ' created under.
                                CreateChannelNodes(tempID)
                            End If

                            NodeCode = True
                            Exit For
                        End If
                    End If
                Next
                ' Reported once per row with no catalogue match; deviceName holds the value from
                ' the last catalogue entry compared, or from an earlier row when the catalogue is
                ' empty.
                If Found = False Then
                    ShowMessage(ERR_FILE_LOAD_DTM, PWID.PACTwareEnumMessageTypes.Error, 0, deviceName)
                End If
            End If
        Next

        ' After all rows, each registered database callback is told which file was loaded, each
        ' taking one of the remaining progress steps.
        For i = 1 To m_PWDB.CallbackCol.Count
            incProggress = incProggress + incStep
            m_PWWindow.OnProgress(incProggress, text)
            cbEvent = CType(m_PWDB.CallbackCol(i), PWID.IPACTwareDatabaseEvents)
            cbEvent.OnLoadData(m_FileName)
        Next
        OpenProjectDatabase = NodeCode
    End Function
#End Region

    ''' <summary>
    ''' Returns False when ShowProgressWindow returns an empty string, otherwise the m_Success value
    ''' that OnLoad stored during the import.
    ''' </summary>
    Friend Function LoadProject(ByVal name As String) As Boolean

        'Gibt an, ob die Verarbeitung gestartet wurde
        m_ActionStarted = True

        'Merke Projektnamen
        m_FileName = name
        Dim aliasName As String = TypeName(Me)
        Dim lokString, lokStringFrom, lokStringDefault As String
        lokStringFrom = "LoadDatafile"
        lokStringDefault = "Lade Projektdatei"
        lokString = MainLanguage.GetString(aliasName, lokStringFrom, lokStringDefault)

        ' Fenster aufbauen
        Dim hfWindow As String = PWPOUiKernel.ShowProgressWindow(Me, lokString)

        'Abfangen des Cancels
        If hfWindow = "" Then
            LoadProject = False
        Else
            LoadProject = m_Success
        End If
    End Function

    ''' <summary>
    ''' Runs the import on the window's load event. m_ActionStarted is cleared before Unload on both
    ''' paths because UnloadValid would otherwise refuse to close the window; on an exception the
    ''' error is shown and m_Success keeps its prior value.
    ''' </summary>
    Public Sub OnLoad(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnLoad
        Try
            modDebug.TraceIn()
            'Fensterinstanz merken
            'und an Modulvariable übergeben
            m_PWWindow = wnd

            m_Success = OpenProjectDatabase(m_FileName)

            m_ActionStarted = False


            'Fenster schliessen
            m_PWWindow.Unload()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)

            m_ActionStarted = False

            'Fenster schliessen
            m_PWWindow.Unload()
        End Try
    End Sub

    ''' <summary>
    ''' Only traces entry and exit; nothing is released here.
    ''' </summary>
    Public Sub OnUnload(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnUnload
        Try
            TraceIn()

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the window close only after the import has finished; returns False if tracing throws
    ''' before the check.
    ''' </summary>
    Public Function UnloadValid(ByVal wnd As PWID.IPACTwareWindow) As Boolean Implements PWID.IPACTwareWindowEvents.UnloadValid
        UnloadValid = False
        Try
            TraceIn()

            'Ist die Aktion gestartet, post fortschritt und kehre zurück
            UnloadValid = Not m_ActionStarted

            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the database whose CallbackCol is notified after loading; the interface reference is
    ''' stored in the clsPWDB field.
    ''' </summary>
    Public Sub New(ByVal pwdb As PWID.IPACTwareDatabase)
        MyBase.New()

        m_PWDB = pwdb
    End Sub

End Class
