' Loads a saved project XML file into the running kernel while a progress window is shown.
' LoadProject stores the file name and opens the window with this object as its event sink. The
' window's OnLoad does the actual work through OpenProjectDatabase, stores the result and closes
' the window, while UnloadValid keeps the window open until that work ends. OpenProjectDatabase
' checks the file header, starts a new project and hands each node element to LoadDataNode.
' LoadDataNode loads a node's parent first and records every handled node id as loaded or failed
' in two collections shared across the whole pass.
Imports PWUtil
Imports PWID

Friend Class clsLoadProject
    Inherits clsPWBase
    Implements IPACTwareWindowEvents

    ''' <summary>
    ''' Element and attribute names in the project file; the paths below join them with slashes,
    ''' e.g. PACTwareProject/PACTware/Version.
    ''' </summary>
    Private Const CPROJ_HEAD As String = "PACTwareProject"
    Private Const CPROJ_MAIN As String = "PACTware"
    Private Const CPROJ_VERSION As String = "Version"
    Private Const CPROJ_CREATORVERSION As String = "CreatorVersion"
    Private Const CPROJ_CREATOR As String = "Creator"
    Private Const CPROJ_CREATORID As String = "CreatorId"
    Private Const CPROJ_NODES As String = "ProjectNodes"
    Private Const CPROJ_NODE As String = "ProjectNode"
    Private Const CPROJ_NODEID As String = "NodeId"
    Private Const CPROJ_NODETYPE As String = "NodeTypeId"
    Private Const CPROJ_NODEBASETYPE As String = "BaseNodeTypeId"
    Private Const CPROJ_PARENTNODE As String = "ParentNode"
    Private Const CPROJ_NODECAPTION As String = "NodeCaption"
    Private Const CPROJ_DATAELEMENT As String = "NodeData"
    Private Const CPROJ_DATAATTRIBUTE As String = "Data"

    Private m_PWWindow As IPACTwareWindow
    ''' <summary>
    ''' True from LoadProject until OnLoad finishes or throws; while it is set, UnloadValid refuses
    ''' to let the progress window close.
    ''' </summary>
    Private m_ActionStarted As Boolean
    ''' <summary>
    ''' Result of OpenProjectDatabase, read back by LoadProject once the progress window returns.
    ''' </summary>
    Private m_Success As Boolean
    Private m_PWDB As clsPWDB
    Private m_FileName As String

    ''' <summary>
    ''' Returns True only when the file parses, its creator id and version match, the new project
    ''' starts and no node load returns False; after a failed node, later nodes still load, and
    ''' callbacks run whenever the header passes.
    ''' </summary>
    Private Function OpenProjectDatabase(ByVal filename As String) As Boolean
        Dim ok As Boolean = False
        Dim xml As New clsXml
        Dim info As String
        Dim element As System.Xml.XmlElement
        Dim i As Integer
        Dim dif As Single
        Dim max As Long
        Dim loadcol As New clsCollection
        Dim failedcol As New clsCollection
        Dim err As Exception
        Dim progress As Single
        Dim status As String

        ' The status text shows only the first 12 characters of the folder, then " ... \" and the
        ' bare file name, which keeps the progress line short.
        status = MainLanguage.GetString( _
            TypeName(Me), _
            "LoadDatafile", _
            "Lade Datendatei") & " <" & _
            Mid(clsFile.GetPath(m_FileName), 1, 12) & " ... \" & _
            clsFile.StripPath(m_FileName) & ">"

        progress = 1
        m_PWWindow.OnProgress(progress, status)

        Try
            ' With no resolver set, references in the file to external resources are not resolved
            ' during Load.
            xml.XmlResolver = Nothing
            xml.Load(filename)
            ok = True
        Catch err
            ' A parse or read failure is reported with the file name and exception text joined by
            ' "|", and the method returns False.
            ShowMessage(MSG_FILE_LOADERR, PACTwareEnumMessageTypes.clsPACTwareErrors, 0, filename & "|" & err.Message)
            ok = False
        End Try

        If ok Then
            'erste Informationen aus dem Kopfbereich laden
            'progressbar aktualisieren
            progress = progress + 1
            m_PWWindow.OnProgress(progress, status)
            'creator id (name)
            info = xml.GetInformation(CPROJ_HEAD & "/" & CPROJ_MAIN & "/" & CPROJ_CREATORID)
            ' The creator id must equal this database's descriptor id; the version is checked only
            ' when it does, and either mismatch gives the same invalid-version message.
            ok = (info = CType(m_PWDB, IPACTwareDescriptor).id)

            If ok Then
                'progressbar aktualisieren
                progress = progress + 1
                m_PWWindow.OnProgress(progress, status)
                'version
                info = xml.GetInformation(CPROJ_HEAD & "/" & CPROJ_MAIN & "/" & CPROJ_VERSION)
                ok = (info = CPROJECTVERSION)
            End If
            If Not ok Then
                ShowMessage(MSG_INV_FILE_VERSION, PACTwareEnumMessageTypes.clsPACTwareErrors, 0, "")
            End If
        End If

        If ok Then
            element = xml.GetFirstElement(CPROJ_HEAD & "/" & CPROJ_NODES)
            ' One step per node element, one for the step just below and one per callback, so
            ' progress ends at exactly 100: with progress 3, 10 nodes and 2 callbacks, max is 13
            ' and dif is 97/13, about 7.46.
            max = element.ChildNodes.Count + 1 + _
                m_PWDB.CallbackCol.Count
            dif = (100 - progress) / max
            progress = progress + dif
            m_PWWindow.OnProgress(progress, status)
            'Projekt starten
            ok = CType(PWBO, IPACTwareAction).NewProject(m_FileName, PACTwareEnumSaveMode.NEWPROJECT)

            element = xml.GetFirstChildElement(element)
            ' Nodes already loaded or failed as the parent of an earlier node are skipped inside
            ' LoadDataNode.
            While Not element Is Nothing
                'progressbar aktualisieren
                progress = progress + dif
                m_PWWindow.OnProgress(progress, status)

                ' A failing node clears ok, but the loop goes on, so later nodes still load.
                If Not LoadDataNode(xml, element, loadcol, failedcol) Then
                    ok = False
                End If
                element = xml.GetNextElement(element)
            End While

            ' Callbacks run after all nodes, even when some failed, each getting the file name so
            ' it can reload its own data.
            For i = 1 To m_PWDB.CallbackCol.Count
                'progressbar aktualisieren
                progress = progress + dif
                m_PWWindow.OnProgress(progress, status)

                'call back to reload registred interfaces
                CType(m_PWDB.CallbackCol.Item(i), IPACTwareDatabaseEvents).OnLoadData(filename)
            Next i
        End If

        Return ok
    End Function

    ''' <summary>
    ''' Loads one node element and returns False if it or a needed parent failed. loadcol and
    ''' failcol, keyed by NodeId, stop a node from being processed twice across this recursion and
    ''' the caller's loop.
    ''' </summary>
    Private Function LoadDataNode(ByVal xml As clsXml, ByVal element As System.Xml.XmlElement, ByVal loadcol As clsCollection, ByVal failcol As clsCollection) As Boolean
        Dim info As String
        Dim xmlelement As System.Xml.XmlElement
        Dim node As IPACTwareProjectNode
        Dim idpers As String, idpn As String
        Dim ok As Boolean = True
        Dim found As Boolean
        Dim [type] As Long
        Dim ritem As IPACTwarePersistentData
        Dim deviceobject As IPACTwareDeviceInt

        'selektieren der information
        idpers = xml.GetInformation(CPROJ_NODEID, element)
        'Schauen, ob der Datensatz schon geladen ist
        ' A node that already failed is not processed again either.
        found = loadcol.Item(idpers, False) Or failcol.Item(idpers, False)
        ' A node already loaded or failed does no work and returns True.
        If Not found Then
            idpn = xml.GetInformation(CPROJ_PARENTNODE, element)
            'Prüfen auf Rootdatensatz
            If idpn <> "" Then
                'Suchen, ob Elternsatz vorhanden
                ok = Not failcol.Item(idpn, False)
                If ok Then
                    'Schauen, ob Elternsatz schon geladen
                    found = loadcol.Item(idpn, False)
                    If Not found Then
                        'Elternsatz existiert, aber ist noch nicht geladen, dann rekursiv laden
                        xmlelement = xml.GetFirstElement(CPROJ_HEAD & "/" & CPROJ_NODES & "/" & CPROJ_NODE & "[@" & CPROJ_NODEID & "='" & idpn & "']")
                        If Not xmlelement Is Nothing Then
                            ' A parent that fails in its own load fails this node as well.
                            ok = LoadDataNode(xml, xmlelement, loadcol, failcol) And Not failcol.Item(idpn, False)
                        Else
                            ' A parent id that is absent from the file is cleared, so a device
                            ' node is then created with no parent project node.
                            idpn = ""
                        End If
                    End If
                End If
                If ok Then
                    'Falls Datensatz existiert, dann Daten speichern
                    [type] = CLng(Val(xml.GetInformation(CPROJ_NODETYPE, element)))
                    If [type] = PACTwareEnumObjectTyp.OBJT_DEVICE_TOPOLOGY Then
                        Dim dtname As String
                        dtname = xml.GetInformation(CPROJ_NODEBASETYPE, element)
                        Try
                            ' Looks up by BaseNodeTypeId. An exception or missing entry leaves
                            ' deviceobject Nothing, and such a node is recorded in neither
                            ' collection and returns True.
                            deviceobject = PWBOInt.DeviceObjects.Item(dtname)
                        Catch
                            deviceobject = Nothing
                        End Try
                        If Not deviceobject Is Nothing Then
                            node = Nothing
                            found = True
                            If idpn <> "" Then
                                ' If the parent has no project node, nothing is created or
                                ' recorded for this node.
                                node = PWBO.Project.GetProjectNode(idpn)
                                found = Not node Is Nothing
                            End If
                            'anlegen neuen Datenblock
                            If found Then
                                info = xml.GetInformation(CPROJ_DATAELEMENT & "/" & CPROJ_DATAATTRIBUTE, element)
                                ' Creates the node from the NodeData/Data blob under the parent
                                ' project node, or with Nothing when there is no parent.
                                ok = deviceobject.CreateNodeFromBlob(node, info)
                                If Not ok Then
                                    'Datensatz war nicht valide, daher nicht anlegen
                                    dtname = xml.GetInformation(CPROJ_NODECAPTION, element)
                                    If dtname = "" Then
                                        dtname = "<UNKNOWN>"
                                    End If
                                    ShowMessage(ERR_FILE_LOAD_DTM, PACTwareEnumMessageTypes.clsPACTwareErrors, 0, dtname)
                                    failcol.Add(True, idpers)
                                Else
                                    loadcol.Add(True, idpers)
                                End If

                                ' A device node that fails to load is reported and recorded as
                                ' failed but does not fail the load itself; its children then fail
                                ' through the failcol check on their parent.
                                ok = True
                            End If
                        End If
                    Else
                        Try
                            ' Non-device nodes only restore data into a persistent item already
                            ' registered under the same id; when there is no such item, the node
                            ' still counts as loaded.
                            ritem = m_PWDB.PersistentCol.Item(idpers)
                        Catch
                            ritem = Nothing
                        End Try
                        If Not ritem Is Nothing Then
                            info = xml.GetInformation(CPROJ_DATAELEMENT & "/" & CPROJ_DATAATTRIBUTE, element)
                            ritem.SetData(info)
                        End If
                        loadcol.Add(True, idpers)
                    End If
                Else
                    ' The parent failed, so this node is recorded as failed too.
                    failcol.Add(True, idpers)
                End If
            End If
        End If

        Return ok
    End Function

    ''' <summary>
    ''' Returns m_Success only when the progress window returns a non-empty result; otherwise the
    ''' function's default of False is returned.
    ''' </summary>
    Friend Function LoadProject(ByVal name As String) As Boolean
        Dim title As String
        Dim pg As String

        m_ActionStarted = True
        m_FileName = name

        title = MainLanguage.GetString( _
            TypeName(Me), _
            "LoadDatafile", _
            "Lade Projektdatei")
        pg = PWPOUiKernel.ShowProgressWindow(Me, title)
        If pg <> "" Then
            'wurde nicht als ungültig zurückgegeben
            LoadProject = m_Success
        End If
    End Function

    ''' <summary>
    ''' m_ActionStarted is cleared before Unload so that UnloadValid lets the window close. On an
    ''' exception it is also cleared, but the window is not unloaded here and m_Success keeps its
    ''' earlier value.
    ''' </summary>
    Public Sub OnLoad(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnLoad
        Try
            TraceIn()
            m_PWWindow = wnd
            m_Success = OpenProjectDatabase(m_FileName)
            m_ActionStarted = False
            m_PWWindow.Unload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
            m_ActionStarted = False
        End Try
    End Sub

    Public Sub OnUnload(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnUnload
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False while loading is in progress, and also when tracing throws.
    ''' </summary>
    Public Function UnloadValid(ByVal wnd As PWID.IPACTwareWindow) As Boolean Implements PWID.IPACTwareWindowEvents.UnloadValid
        Dim valid As Boolean = False

        Try
            TraceIn()
            valid = Not m_ActionStarted
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try

        Return valid
    End Function

    ''' <summary>
    ''' The database is stored as a clsPWDB, and the creator check reads it as an
    ''' IPACTwareDescriptor.
    ''' </summary>
    Public Sub New(ByVal pwdb As IPACTwareDatabase)
        m_PWDB = pwdb
    End Sub
End Class
