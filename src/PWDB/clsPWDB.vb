' Acts as the engineering database component: it keeps registered event sinks and persistent
' objects in two collections keyed by descriptor id, binds the kernel's interfaces into
' module-level globals in Initialise, and passes project loading and saving to handler objects it
' creates on first use. Initialise must run first, because SaveData and SaveSingleProjectNode read
' the kernel reference it stores, and Terminate clears those references again. Loading picks a
' handler by file extension, while saving always writes a .PW3 file. SaveSingleProjectNode
' rewrites one node entry inside the project file already on disk, saving any missing parent
' entries first by calling itself.
Imports System.Windows.Forms
Imports System.Xml

Public Class clsPWDB
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareDatabase
    Implements PWID.IPACTwareDatabaseInt

    ''' <summary>
    ''' Element and attribute names of the XML project file; SaveSingleProjectNode joins them with
    ''' slashes into paths for the clsXml lookups and uses them as attribute names on each node
    ''' entry.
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
    Private Const CPROJ_DATAELEMENT As String = "NodeData"
    Private Const CPROJ_DATAATTRIBUTE As String = "Data"

    ''' <summary>
    ''' Base name of the language description file that Initialise passes to clsLanguage.
    ''' </summary>
    Private Const LANGDESFILE As String = "PWDBLNG"

    ''' <summary>
    ''' Event sinks keyed by their descriptor id, so a second sink with the same id cannot be added;
    ''' other classes of the assembly reach this same collection object through CallbackCol.
    ''' </summary>
    Private m_CallbackCol As New Collection     'Collection of IPACTwareDatabase()

    ''' <summary>
    ''' Objects registered for persistence, keyed by descriptor id in the same way as m_CallbackCol
    ''' and exposed through PersistentCol.
    ''' </summary>
    Private m_PersistentCol As New Collection   ' colection of IPACTwarePersistentData

    ' load project handler
    Private m_LoadProject As clsLoadProject

    ' load project handler, used for import old projects
    Private m_LoadProjectPW2 As clsLoadProjectPW2

    ' save project handler
    Private m_SaveProject As clsSaveProject

#Region "language interface"
    Private Sub SetLanguage()
        Dim actClassName As String = TypeName(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Returns the collection object itself, so changes made by callers in the assembly act on the
    ''' sinks this instance holds.
    ''' </summary>
    Friend ReadOnly Property CallbackCol() As Collection
        Get
            Return m_CallbackCol
        End Get
    End Property

    Friend ReadOnly Property PersistentCol() As Collection
        Get
            Return m_PersistentCol
        End Get
    End Property

#Region "IPACTwareDescriptor"

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return "{6F92D6C2-94CF-4fd9-A51C-2C99219CE706}"
        End Get
    End Property

    Public Overrides ReadOnly Property IPACTwareDescriptor_typ() As PWID.PACTwareEnumObjectTyp
        Get
            Return PWID.PACTwareEnumObjectTyp.EngDatabase
        End Get
    End Property

#End Region

#Region "IPACTwareDatabase"

    ' registrieren eines eventsinks
    Public Function AddEventSink(ByVal sink As PWID.IPACTwareDatabaseEvents) As Boolean Implements PWID.IPACTwareDatabase.AddEventSink
        Dim actDes As PWID.IPACTwareDescriptor
        Dim result As Boolean = False

        Try
            TraceIn()

            ' The implicit conversion to IPACTwareDescriptor supplies the key; a sink that does
            ' not implement that interface throws here, lands in the outer Catch and makes the
            ' function return False.
            actDes = sink
            Try
                ' Collection.Add throws on a duplicate key; the inner Catch ignores it, so
                ' registering the same id again keeps the first sink and still returns True.
                m_CallbackCol.Add(sink, actDes.id)
            Catch expt As Exception
                ' do nothing if already in collection
            End Try
            result = True
            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    ' entfernen eines eventsinks
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareDatabaseEvents) As Boolean Implements PWID.IPACTwareDatabase.RemoveEventSink
        Dim actDes As PWID.IPACTwareDescriptor
        Dim result As Boolean = False

        Try
            TraceIn()
            actDes = sink
            Try
                m_CallbackCol.Remove(actDes.id)
                result = True
            Catch expt As Exception
                ' do nothing if not in collection
            End Try
            ' Set whether or not the removal worked, so an id that was never registered still
            ' yields True; only a failed cast or trace call yields False.
            result = True

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    ' Lock von source auf destination kopieren, dest. gelockt nicht verändern
    Public Function LockData(ByVal srcobj As PWID.IPACTwareDescriptor, ByVal destobj As PWID.IPACTwareDescriptor) As Boolean Implements PWID.IPACTwareDatabase.LockData
        Dim result As Boolean = False

        Try
            TraceIn()

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    ' Lock entfernen
    Public Function UnLockData(ByVal srcobj As PWID.IPACTwareDescriptor, ByVal destobj As PWID.IPACTwareDescriptor) As Boolean Implements PWID.IPACTwareDatabase.UnLockData
        Dim result As Boolean = False

        Try
            TraceIn()

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    Public Function AddPersistentObject(ByVal data As PWID.IPACTwareDescriptor) As Boolean Implements PWID.IPACTwareDatabase.AddPersistentObject
        Dim result As Boolean = False

        Try
            TraceIn()
            Try
                ' Same keying as AddEventSink: a duplicate id keeps the first object and still
                ' returns True, and an error raised inside this inner Try is ignored in the same
                ' way.
                m_PersistentCol.Add(data, data.id)
            Catch expt As Exception
                ' do nothing if already in collection
            End Try
            result = True
            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function


    Public Function RemovePersistentObject(ByVal data As PWID.IPACTwareDescriptor) As Boolean Implements PWID.IPACTwareDatabase.RemovePersistentObject
        Dim result As Boolean = False

        Try
            TraceIn()
            Try
                m_PersistentCol.Remove(data.id)
            Catch expt As Exception
                ' do nothing if not in collection
            End Try
            ' Reached whether or not the id was present, so removing an unknown object still
            ' returns True.
            result = True
            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    Public Function Initialise(ByVal kernel As PWID.IPACTwareKernel) As Boolean Implements PWID.IPACTwareDatabase.Initialise
        Dim result As Boolean = False

        Try
            TraceIn()

            ' The global helper and the language object are set up before the kernel interfaces
            ' are stored, so the language can already be set from kernel.Language.
            modGlobalVariables.PACTware = New PWUtil.clsPACTware

            ' init global language from file
            MainLanguage = New PWUtil.clsLanguage(PACTware, LANGDESFILE, "PWHLPGER.CHM", "GER", "Deutsch", &H407)
            MainLanguage.SetLanguageLcid(kernel.Language, False)


            ' die Schnittstellen merken
            PWBO = kernel
            PWBOError = kernel
            PWBOLog = kernel
            PWBOInt = kernel

            ' die handler holen
            PWPOUiKernel = PWBO.UserInterface
            PWPOWindowCol = PWBO.UserInterface

            result = True

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    Public Sub Terminate() Implements PWID.IPACTwareDatabase.Terminate
        Try
            TraceIn()

            ' die schnittstellen löschen
            PWBO = Nothing
            PWBOError = Nothing
            PWBOLog = Nothing
            PWBOInt = Nothing

            ' die handler löschen
            PWPOUiKernel = Nothing
            PWPOWindowCol = Nothing

            ' Only these two handlers are dropped, so the next LoadData or SaveData creates fresh
            ' ones; m_LoadProjectPW2 and both collections keep their contents.
            m_LoadProject = Nothing
            m_SaveProject = Nothing

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

    End Sub

    ' setzen bzw. holen aktuelle Sprache ( LCID HEX)
    Public Property Language() As Integer Implements PWID.IPACTwareDatabase.Language
        Get
            ' The value is an LCID; the setter uses the same SetLanguageLcid call that Initialise
            ' makes.
            Return MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            MainLanguage.SetLanguageLcid(Value, False)
        End Set
    End Property

    Public Function LoadData(ByVal name As String) As Boolean Implements PWID.IPACTwareDatabase.LoadData
        Dim result As Boolean = False
        Dim ofd As OpenFileDialog
        Dim LoadFileName As String

        Try
            TraceIn()

            ' find projektname
            If name = "" Then
                ofd = New OpenFileDialog
                With ofd
                    .Filter = "PACTware 3.0 Files (*.PW3)|*.PW3|PACTware 2.0 Files (*.PW)|*.PW"
                    If .ShowDialog = Windows.Forms.DialogResult.OK Then result = True
                    LoadFileName = .FileName
                End With
            Else
                LoadFileName = name
                result = True
            End If

            If result Then
                ' The extension is upper-cased, so the match ignores case: "plant.pw" goes to the
                ' older-format handler, while ".pw3", any other extension or none goes to
                ' clsLoadProject.
                Select Case UCase(PWUtil.clsFile.GetExtension(LoadFileName))
                    Case "PW"
                        ' Each handler is created once with this instance and reused for later
                        ' loads.
                        If m_LoadProjectPW2 Is Nothing Then
                            m_LoadProjectPW2 = New clsLoadProjectPW2(Me)
                        End If
                        result = m_LoadProjectPW2.LoadProject(LoadFileName)
                    Case Else
                        If m_LoadProject Is Nothing Then
                            m_LoadProject = New clsLoadProject(Me)
                        End If
                        result = m_LoadProject.LoadProject(LoadFileName)
                End Select
            End If

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    Public Function SaveData(ByVal name As String) As Boolean Implements PWID.IPACTwareDatabase.SaveData
        Dim sfd As SaveFileDialog
        Dim SaveFileName As String

        Dim result As Boolean = False

        Try
            TraceIn()

            ' A dialog also opens for a name ending in .PW, so an older-format project is never
            ' written back under its old extension; any other non-empty name is saved as given,
            ' with no extension or overwrite check.
            If name = "" Or String.Compare(PWUtil.clsFile.GetExtension(name), "PW", True) = 0 Then
                sfd = New SaveFileDialog

                With sfd
                    .Filter = "PACTware 3.0 Dateien (*.PW3)|*.PW3"
                    .FilterIndex = 0
                    If String.Compare(PWUtil.clsFile.GetExtension(name), "PW", True) = 0 Then
                        ' Suggests the same name with the new extension, e.g. "old.pw" becomes
                        ' "old.pw3".
                        .FileName = name & "3"
                    End If

                    If .ShowDialog = System.Windows.Forms.DialogResult.OK Then result = True
                    If result Then
                        ' test ob wirklich speichern

                        SaveFileName = .FileName
                        ' The comparison ignores case, so "plant.pw3" is kept, while "plant.xml"
                        ' becomes "plant.xml.PW3".
                        If String.Compare(PWUtil.clsFile.GetExtension(SaveFileName), "PW3", True) <> 0 Then
                            SaveFileName &= ".PW3"
                        End If
                        ' Users whose role value is at or below maintenance may not replace an
                        ' existing file; the check runs after the extension fix, so it tests the
                        ' name that would really be written.
                        If PWBO.UserRole <= PWID.PACTwareEnumUserRole.pcrMaintenance Then
                            If PWUtil.clsFile.FileExist(SaveFileName) Then
                                ShowMessage(MSG_OVERWRITE_EXISTING_NOT_ALLOWED)
                                result = False
                            End If
                        End If
                    End If

                End With
            Else
                SaveFileName = name
                result = True
            End If

            If result Then
                If m_SaveProject Is Nothing Then
                    m_SaveProject = New clsSaveProject(Me)
                End If
                result = m_SaveProject.SaveProject(SaveFileName)
            End If

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

    ' speichern eines einzelnen projektknotens oder aller knoten
    Public Function SaveSingleProjectNode(ByVal node As PWID.IPACTwareProjectNode) As Boolean Implements PWID.IPACTwareDatabase.SaveSingleProjectNode
        Dim result As Boolean = False

        Dim Doc As PWUtil.clsXml
        Dim ActChild, ActChild_1, Root As XmlElement

        Dim NodeParent As Object
        Dim ProjNodeParent As PWID.IPACTwareProjectNode
        Dim ParentID As String
        Dim ProjectName As String
        Dim nodeId As String
        Dim ActVersion As String

        Dim xwrite As XmlTextWriter

        Try
            TraceIn()

            ' Works only on a project that was already saved: the file named by the project's Name
            ' must exist and carry the current format version. A Nothing node returns False
            ' without a message.
            Doc = New PWUtil.clsXml()
            Doc.XmlResolver = Nothing

            ' id des Projektknotens holen
            If Not node Is Nothing Then
                nodeId = CType(node, PWID.IPACTwareDescriptor).id
                ProjectName = PWBO.Project.Name
                ' An empty project name means the project has never been saved, so the file check
                ' is skipped and the not-saved message is shown.
                result = ProjectName <> ""

                If result Then
                    result = PWUtil.clsFile.FileExist(ProjectName)
                End If

                If Not result Then
                    ShowMessage(MSG_PROJECT_NOT_SAVED)
                Else
                    Try
                        Doc.Load(ProjectName)
                    Catch expt As Exception
                        ShowMessage(MSG_FILE_LOADERR, , 0, ProjectName & "|" & expt.Message)
                        result = False
                    End Try
                End If

                ' den Projektinhalt ermitteln und gleich prüfen ob Version übereinstimmt
                If result Then
                    If result Then
                        ActVersion = Doc.GetInformation(CPROJ_HEAD & "/" & CPROJ_MAIN & "/" & CPROJ_VERSION)
                        ' The version must match exactly; any other value shows a message and
                        ' leaves the file untouched.
                        result = ActVersion = CPROJECTVERSION
                    End If

                    If Not result Then
                        ShowMessage(MSG_INV_FILE_VERSION)
                    End If
                End If

                If result Then
                    ' immer erst testen ob die projekt parents vorhanden sind, 
                    ' falls im projektbaum nicht vorhanden insert
                    ' sicherstellen das auch der parent vorhanden ist
                    Try
                        ' Node entries are the children of ProjectNodes, and each search compares
                        ' a child's NodeId attribute with the wanted id.
                        Root = Doc.GetFirstElement(CPROJ_HEAD & "/" & CPROJ_NODES)
                        ' parentknoten feststellen
                        NodeParent = CType(node, PWID.IPACTwarePersistentData).ParentNode
                        ' Only a parent that is itself a project node is looked up; any other
                        ' parent is treated as already present.
                        If TypeOf NodeParent Is PWID.IPACTwareProjectNode Then
                            ProjNodeParent = CType(NodeParent, PWID.IPACTwareProjectNode)
                        Else
                            ProjNodeParent = Nothing
                        End If

                        If Not ProjNodeParent Is Nothing Then
                            ' parent holen
                            ParentID = CType(ProjNodeParent, PWID.IPACTwareDescriptor).id
                            ActChild = Nothing
                            ActChild_1 = Doc.GetFirstChildElement(Root)
                            Do Until ActChild_1 Is Nothing
                                If ParentID = Doc.GetInformation(CPROJ_NODEID, ActChild_1) Then
                                    ActChild = ActChild_1
                                    Exit Do
                                End If
                                ActChild_1 = Doc.GetNextElement(ActChild_1)
                            Loop
                            ' A missing parent is saved first by the recursive call, which writes
                            ' the file, and the document is then reloaded so this call's write
                            ' keeps that entry. For a chain A, B, C with none on disk, saving C
                            ' saves B, which saves A, giving three writes in the order A, B, C. If
                            ' a parent fails, this node is not written.
                            If ActChild Is Nothing Then
                                'rekursiver aufruf wegen parents parent ......
                                result = SaveSingleProjectNode(ProjNodeParent)
                                If result Then
                                    Doc.Load(ProjectName)
                                End If
                            End If
                        End If
                    Catch expt As Exception
                        ShowMessage(MSG_FILESAVE_ERR, , 0, expt.Message)
                        result = False
                        Try
                            xwrite.Close()
                        Catch

                        End Try
                    End Try
                End If

                If result Then
                    ' den knoten interpretieren
                    Try
                        Root = Doc.GetFirstElement(CPROJ_HEAD & "/" & CPROJ_NODES)

                        ' den eigenen Eintrag holen, falls vorhanden löschen und neu
                        ActChild = Nothing
                        ActChild_1 = Doc.GetFirstChildElement(Root)
                        Do Until ActChild_1 Is Nothing
                            If nodeId = Doc.GetInformation(CPROJ_NODEID, ActChild_1) Then
                                ActChild = ActChild_1
                                Exit Do
                            End If
                            ActChild_1 = Doc.GetNextElement(ActChild_1)
                        Loop

                        ' A new entry is appended at the end of ProjectNodes; an existing one is
                        ' emptied and refilled in place, so it keeps its position in the file.
                        If ActChild Is Nothing Then
                            ' neuen knoten anfügen
                            ActChild = Doc.AddElement(Root, CPROJ_NODE)
                        Else
                            ' schon vorhanden aber was neues, alles vergessen ...
                            ActChild.Attributes.RemoveAll()
                            ActChild_1 = ActChild.FirstChild
                            ' Always removes the current first child until none is left, since
                            ' removing while stepping through siblings would lose the link to the
                            ' next one.
                            Do Until ActChild_1 Is Nothing
                                ActChild.RemoveChild(ActChild_1)
                                ActChild_1 = ActChild.FirstChild
                            Loop
                        End If

                        ' die attribute neu eintragen
                        Doc.AddAttribute(ActChild, CPROJ_NODEID, nodeId)
                        Doc.AddAttribute(ActChild, CPROJ_NODETYPE, CStr(CType(node, PWID.IPACTwareDescriptor).typ))
                        Doc.AddAttribute(ActChild, CPROJ_NODEBASETYPE, CType(node.CatalogueObject.DeviceObject, PWID.IPACTwareDescriptor).id)
                        ' The parent's id is read directly, so a node without a parent throws here
                        ' and ends in the Catch with a save-error message and False.
                        Doc.AddAttribute(ActChild, CPROJ_PARENTNODE, CType(node, PWID.IPACTwarePersistentData).ParentNode.id)

                        ' die daten hochschreiben
                        ActChild_1 = Doc.AddElement(ActChild, CPROJ_DATAELEMENT)
                        ' The node's serialized data is stored as an attribute value of the
                        ' NodeData child, not as element content.
                        Doc.AddAttribute(ActChild_1, CPROJ_DATAATTRIBUTE, CType(node, PWID.IPACTwarePersistentData).GetData)

                        ' und das Ganze dann speichern
                        xwrite = New XmlTextWriter(ProjectName, Nothing)
                        xwrite.Formatting = Formatting.Indented
                        xwrite.Indentation = 2
                        Doc.Save(xwrite)
                        xwrite.Close()
                    Catch expt As Exception
                        ShowMessage(MSG_FILESAVE_ERR, , 0, expt.Message)
                        result = False
                        Try
                            ' Closing is attempted again so the file is released, and an error
                            ' from that close is ignored.
                            xwrite.Close()
                        Catch

                        End Try
                    End Try
                End If
            End If

            TraceOut()
        Catch expt As Exception
            ShowExeption(expt)
        End Try

        Return result
    End Function

#End Region

    Public Sub New()
        MyBase.New()

        SetLanguage()
    End Sub

End Class
