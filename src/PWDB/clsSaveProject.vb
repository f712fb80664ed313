''' <summary>
''' Saves the open project to an XML file while a progress window is shown. SaveProject stores the
''' file name, sets m_ActionStarted and passes itself to ShowProgressWindow as the window-event
''' handler. OnLoad receives the window, runs CreateProjectDatabase, keeps its result in m_Success
''' and unloads the window. UnloadValid refuses to let the window close while m_ActionStarted is
''' set. CreateProjectDatabase builds the whole document in memory and writes one ProjectNode per
''' persistent object that has data. Only after the file is written does it pass the file name to
''' each registered database callback through OnSaveData.
''' </summary>
Friend Class clsSaveProject
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareWindowEvents

    ''' <summary>
    ''' Root element name; its CPROJ_MAIN child carries the creator id, the creator version and the
    ''' format version as attributes.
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
    Private Const CPROJ_NODECAPTION As String = "NodeCaption"
    Private Const CPROJ_NODEBASETYPE As String = "BaseNodeTypeId"
    Private Const CPROJ_PARENTNODE As String = "ParentNode"
    ''' <summary>
    ''' Each saved node keeps its data string in the CPROJ_DATAATTRIBUTE attribute of a child
    ''' element with this name.
    ''' </summary>
    Private Const CPROJ_DATAELEMENT As String = "NodeData"
    Private Const CPROJ_DATAATTRIBUTE As String = "Data"
    'projectdetails ignoriert

    Private m_PWWindow As PWID.IPACTwareWindow
    ''' <summary>
    ''' True from SaveProject until OnLoad finishes or fails; UnloadValid returns its negation, so
    ''' the window cannot be closed during the save.
    ''' </summary>
    Private m_ActionStarted As Boolean
    ''' <summary>
    ''' Result of the last CreateProjectDatabase call, read by SaveProject once the progress window
    ''' returns.
    ''' </summary>
    Private m_Success As Boolean
    Private m_PWDB As clsPWDB
    ''' <summary>
    ''' Set by SaveProject before the window is shown, because OnLoad gets only the window and no
    ''' file name.
    ''' </summary>
    Private m_FileName As String

    Private Function CreateProjectDatabase(ByVal filename As String) As Boolean

        Dim IEv As PWID.IPACTwareDatabaseEvents
        Dim xmlsub As System.Xml.XmlElement
        Dim xmlelement As System.Xml.XmlElement
        Dim persistent As PWID.IPACTwarePersistentData
        Dim i As Long
        Dim IPer As PWID.IPACTwareDescriptor
        Dim xmltx As PWUtil.clsXml = New PWUtil.clsXml
        Dim xwrite As System.Xml.XmlTextWriter
        Dim ex As Exception
        Dim dif As Single
        Dim status As String
        Dim minc As Long
        Dim progress As Single
        Dim bret As Boolean

        ' The status shows at most the first 12 characters of the directory, then " ... \" and the
        ' bare file name.
        status = "" & MainLanguage.GetString(TypeName(Me), "SaveDatafile", "Speichere Projektdatei") & " <" & _
                Mid(PWUtil.clsFile.GetPath(m_FileName), 1, 12) & " ... \" & _
                PWUtil.clsFile.StripPath(m_FileName) & ">"

        bret = True

        ' One step for each persistent object and each callback, plus three. Progress is reported
        ' once at start, once per node, after the loop and before the callbacks. With 4 objects
        ' and 2 callbacks, minc is 9 and dif is about 11.1, so progress reaches about 77.8 when
        ' the callbacks start.
        minc = (m_PWDB.PersistentCol.Count + _
               m_PWDB.CallbackCol.Count + 3)

        ' minc is at least 3, so this never divides by zero.
        dif = CSng(100.0# / minc)

        progress = dif
        m_PWWindow.OnProgress(progress, status)

        If bret Then

            Try

                ' Builds PACTwareProject > PACTware (creator info) and PACTwareProject >
                ' ProjectNodes > ProjectNode > NodeData.
                xmlelement = xmltx.AddElement(xmltx, CPROJ_HEAD)
                xmlsub = xmltx.AddElement(xmlelement, CPROJ_MAIN)
                xmltx.AddAttribute(xmlsub, CPROJ_CREATORID, CType(m_PWDB, PWID.IPACTwareDescriptor).id)
                xmltx.AddAttribute(xmlsub, CPROJ_CREATORVERSION, CType(m_PWDB, PWID.IPACTwareInfomation).version)
                xmltx.AddAttribute(xmlsub, CPROJ_VERSION, CPROJECTVERSION)

                xmlsub = xmltx.AddElement(xmlelement, CPROJ_NODES)
                ' From here on xmlelement stays on ProjectNodes, so every ProjectNode is appended
                ' as its child.
                xmlelement = xmlsub

                ' The collection is indexed from 1.
                For i = 1 To m_PWDB.PersistentCol.Count

                    progress = progress + dif
                    m_PWWindow.OnProgress(progress, status)

                    IPer = m_PWDB.PersistentCol.Item(i)

                    persistent = IPer
                    ' Data is fetched before any element is added, so a node with an empty string
                    ' leaves no trace in the file.
                    Dim str As String = persistent.GetData '1. einlese
                    If str = "" Then
                        GoTo SaveProjectNextNode
                    End If

                    xmlsub = xmltx.AddElement(xmlelement, CPROJ_NODE)
                    xmltx.AddAttribute(xmlsub, CPROJ_NODEID, IPer.id)
                    xmltx.AddAttribute(xmlsub, CPROJ_NODETYPE, CStr(IPer.typ))
                    ' The caption defaults to the object's type name; project nodes supply their
                    ' own caption instead.
                    Dim capt As String = TypeName(IPer)
                    If TypeOf IPer Is PWID.IPACTwareProjectNode Then
                        capt = CType(IPer, PWID.IPACTwareProjectNode).Caption
                    End If

                    xmltx.AddAttribute(xmlsub, CPROJ_NODECAPTION, capt)
                    ' Only device-topology nodes record their catalogue device object's id. Every
                    ' other node gets an empty attribute, so the attribute is always present.
                    If IPer.typ = PWID.PACTwareEnumObjectTyp.OBJT_DEVICE_TOPOLOGY Then
                        xmltx.AddAttribute(xmlsub, CPROJ_NODEBASETYPE, CType(CType(IPer, PWID.IPACTwareProjectNode).CatalogueObject.DeviceObject, PWID.IPACTwareDescriptor).id)
                    Else
                        xmltx.AddAttribute(xmlsub, CPROJ_NODEBASETYPE, "")
                    End If
                    ' The parent id lets the tree be rebuilt. If ParentNode is Nothing, the
                    ' exception lands in the Catch below and the whole save fails.
                    xmltx.AddAttribute(xmlsub, CPROJ_PARENTNODE, persistent.ParentNode.id)

                    ' xmlsub moves to the new NodeData child while xmlelement stays on
                    ' ProjectNodes.
                    xmlsub = xmltx.AddElement(xmlsub, CPROJ_DATAELEMENT)
                    xmltx.AddAttribute(xmlsub, CPROJ_DATAATTRIBUTE, str)


' Jump target for nodes with empty data; the loop just continues with the next index.
SaveProjectNextNode:
                Next

                progress += dif
                m_PWWindow.OnProgress(progress, status)

                ' The document is built in memory and written to the file only here. A Nothing
                ' encoding writes UTF-8, and creating the writer replaces an existing file, so it
                ' is created only once the document is complete.
                xwrite = New System.Xml.XmlTextWriter(filename, Nothing)
                xwrite.Formatting = System.Xml.Formatting.Indented
                xwrite.Indentation = 2
                xmltx.Save(xwrite)

                xwrite.Close()

            Catch ex
                ' The writer is Nothing if the document or its constructor failed, so Close is
                ' guarded separately.
                ShowMessage(MSG_FILESAVE_ERR, , , ex.Message)
                ' A failed write also skips the callback phase below.
                bret = False
                Try
                    xwrite.Close()
                Catch
                End Try
            End Try

        End If

        ' Callbacks run only after a successful write and get the same file name. An exception
        ' from one is not caught here and reaches OnLoad's handler.
        If bret Then
            ' Nun wird die Event Möglichkeit an die TCs weitergegeben
            progress += dif
            m_PWWindow.OnProgress(progress, status)

            For i = 1 To m_PWDB.CallbackCol.Count
                IEv = m_PWDB.CallbackCol.Item(i)
                IEv.OnSaveData(filename)
            Next

        End If

        CreateProjectDatabase = bret

    End Function

    ''' <summary>
    ''' Returns True only when the progress window returns a non-empty string and the save that ran
    ''' inside it succeeded.
    ''' </summary>
    Friend Function SaveProject(ByVal name As String) As Boolean
        Dim pg As String

        m_ActionStarted = True
        m_FileName = name


        ' Passing Me makes this object receive the window's OnLoad, UnloadValid and OnUnload
        ' events.
        pg = PWPOUiKernel.ShowProgressWindow(Me, MainLanguage.GetString(TypeName(Me), "SaveDatafile", "Speichere Projektdatei"))

        SaveProject = pg <> ""

        If SaveProject Then

            SaveProject = m_Success

        End If


    End Function

    Public Sub OnLoad(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnLoad
        Try
            Call TraceIn()
            m_PWWindow = wnd
            ' The save runs while the window is loading, using the name stored by SaveProject.
            m_Success = CreateProjectDatabase(m_FileName)
            ' Cleared before Unload so that UnloadValid lets the window close.
            m_ActionStarted = False
            m_PWWindow.Unload()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
            ' After an exception the window is not unloaded here, and m_Success keeps its previous
            ' value.
            m_ActionStarted = False
        End Try


    End Sub

    Public Sub OnUnload(ByVal wnd As PWID.IPACTwareWindow) Implements PWID.IPACTwareWindowEvents.OnUnload
        Try
            TraceIn()
            TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub

    Public Function UnloadValid(ByVal wnd As PWID.IPACTwareWindow) As Boolean Implements PWID.IPACTwareWindowEvents.UnloadValid
        Dim bRet As Boolean = False
        Try
            TraceIn()
            bRet = Not m_ActionStarted
            TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        UnloadValid = bRet
    End Function

    Public Sub New(ByVal pwdb As PWID.IPACTwareDatabase)

        MyBase.New()

        ' CType to the concrete class throws InvalidCastException for any other IPACTwareDatabase
        ' implementation.
        m_PWDB = CType(pwdb, clsPWDB)

    End Sub
End Class
