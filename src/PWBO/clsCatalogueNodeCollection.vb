' Keeps catalogue nodes keyed by their descriptor id, saves them to PACTWARE.CAT as XML and
' rebuilds them from it. LoadCatalogue parses the file, checks its catalogue version, sets the
' load flag and asks the UI kernel for a progress window with this object as its event sink. The
' window's OnLoad hands over the window and runs ReadCatalogue, which walks the saved nodes and
' reports progress through SetState. UnloadValid refuses to close the window while the load flag
' is set; ReadCatalogue clears it before unloading.
Option Strict Off
Option Explicit On

Imports System.IO
Imports PWID
Imports PWUtil.modErrorHandling
Imports System.Windows.Forms
Imports PWUtil
Imports System.Xml

Public Class clsCatalogueNodeCollection
    Inherits clsPWBase
    Implements IPACTwareCatalogueNodeCollection
    Implements IPACTwareWindowEvents

    ''' <summary>
    ''' Written as the Version attribute on save; LoadCatalogue rejects any file whose Version
    ''' differs, so changing this makes existing files unloadable.
    ''' </summary>
    Private Const CCATALOGUE_VERSION As String = "4"
    Private Const CCAT_ROOT As String = "PACTwareCatalogue"
    Private Const CCAT_MAIN As String = "PACTware"
    Private Const CCAT_VERSION As String = "Version"
    Private Const CCAT_CREATORVERSION As String = "CreatorVersion"
    Private Const CCAT_CREATOR As String = "Creator"

    ''' <summary>
    ''' Links a saved node to its device object; ReadCatalogue looks the device up by this value.
    ''' </summary>
    Private Const CXML_DEVICEOBJECTID As String = "DeviceObjectId"

    ''' <summary>
    ''' Keyed by descriptor id, so a second node with the same id makes Add throw; SaveCatalogue
    ''' walks it by 1-based position.
    ''' </summary>
    Private m_CatalogueNodeCol As New Collection
    Private m_PWWindow As IPACTwareWindow
    ''' <summary>
    ''' Holds the parsed file only during LoadCatalogue, which sets it to Nothing on return;
    ''' ReadCatalogue reads from it.
    ''' </summary>
    Private m_Xml As clsXml

    Private WriteOnly Property Max() As Int64
        Set(ByVal value As Int64)
            m_MaxVal = value
        End Set
    End Property
    Private m_MaxVal As Int64
    ''' <summary>
    ''' Percent is Value / m_MaxVal * 100, e.g. 3 of 12 gives 25. A cancel stays set until
    ''' ReadCatalogue resets it, and with no window the call counts as cancelled. DoEvents lets the
    ''' window process input between nodes.
    ''' </summary>
    Private Function SetState(ByRef Value As Int64, ByRef statestr As String) As Boolean
        If m_Cancel = True Then
            Return False
        End If
        If (Not m_PWWindow Is Nothing) Then
            m_Cancel = (Not m_PWWindow.OnProgress(Value / m_MaxVal * 100, statestr))
        Else
            m_Cancel = True
        End If
        Application.DoEvents()
        Return (Not m_Cancel)
    End Function

    Private m_Cancel As Boolean
    Private m_LoadStarted As Boolean

    Private Sub ReadCatalogue()
        Try
            TraceIn()
            m_Cancel = False
            Dim DevCol As IPACTwareDeviceCollection
            Dim DevInt As IPACTwareDeviceInt
            Dim CatNode As IPACTwareCatalogueNode
            Dim Blob As String
            Dim CNEl As XmlElement
            Dim DevID As String
            Dim DevEl As XmlElement
            Dim Cntr As Int64
            Dim NodeEl As XmlElement

            DevCol = PWBOInt.DeviceObjects
            m_CatalogueNodeCol = New Collection
            NodeEl = m_Xml.GetFirstElement("PACTwareCatalogue/Nodes")
            If NodeEl Is Nothing Then
                Max = m_Xml.ChildNodes.Count
            Else
                Max = NodeEl.ChildNodes.Count
            End If
            CNEl = m_Xml.GetFirstChildElement(NodeEl)
            Cntr = 0
            Do While Not CNEl Is Nothing
                Cntr += 1
                ' A cancel in the progress window ends the load with the nodes read so far.
                If Not SetState(Cntr, "") Then Exit Do
                ' A device id that the device collection cannot resolve throws; the catch turns it
                ' into Nothing so that node is skipped.
                DevID = m_Xml.GetInformationByElement(CNEl, CXML_DEVICEOBJECTID)
                Try
                    DevInt = DevCol.Item(DevID)
                Catch exi As Exception
                    DevInt = Nothing
                End Try

                If Not DevInt Is Nothing Then
                    DevEl = m_Xml.GetFirstElement("NodeData", CNEl)
                    Blob = m_Xml.GetInformation("Data", DevEl)
                    ' The blob is the string the node's GetData produced when SaveCatalogue wrote
                    ' it.
                    CatNode = DevInt.CreateCatalogueNodeFromBlob(Blob)
                    If Not CatNode Is Nothing Then
                        Me.Add(CatNode)
                    End If
                End If
                CNEl = m_Xml.GetNextElement(CNEl)
            Loop
            ' Cleared before Unload so that UnloadValid lets the window close.
            m_LoadStarted = False
            m_PWWindow.Unload()

            TraceOut()
        Catch ex As Exception
            ' Even after an error the window is unloaded, otherwise UnloadValid would keep
            ' refusing to close it.
            ShowExeption(ex)
            Try
                m_LoadStarted = False
                m_PWWindow.Unload()
            Catch exi As Exception
                'Do Nothing
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' The node must also implement IPACTwareDescriptor; its id becomes the collection key.
    ''' </summary>
    Friend Overloads Sub Add(ByVal CatalogueNode As IPACTwareCatalogueNode)
        Dim Desc As IPACTwareDescriptor

        Desc = CatalogueNode
        m_CatalogueNodeCol.Add(CatalogueNode, Desc.id)
    End Sub

    ''' <summary>
    ''' Removal goes by id, so an id not in the collection throws.
    ''' </summary>
    Friend Overloads Sub Remove(ByVal CatalogueNode As IPACTwareCatalogueNode)
        Dim Desc As IPACTwareDescriptor

        Desc = CatalogueNode
        m_CatalogueNodeCol.Remove(Desc.id)
    End Sub

    ''' <summary>
    ''' Writes a PACTware header carrying the kernel id, the kernel version as CreatorVersion and
    ''' the catalogue version, then a Nodes element with one child per node holding its id, version,
    ''' device object id and data.
    ''' </summary>
    Friend Sub SaveCatalogue()
        Dim xdoc As New XmlDocument
        Dim ParentEl As XmlElement
        Dim sect As XmlElement
        Dim CatNode As IPACTwareCatalogueNode
        Dim attr As XmlAttribute
        Dim Desc As IPACTwareDescriptor
        Dim Cntr As Int64
        Dim pdat As IPACTwarePersistentData
        Dim DataEl As XmlElement
        Dim data As String
        Desc = PWBO
        ParentEl = xdoc.CreateElement(CCAT_ROOT)
        xdoc.AppendChild(ParentEl)
        sect = xdoc.CreateElement(CCAT_MAIN)
        attr = xdoc.CreateAttribute("Id")
        attr.Value = Desc.id
        sect.Attributes.Append(attr)
        attr = xdoc.CreateAttribute(CCAT_CREATORVERSION)
        attr.Value = CType(Desc, IPACTwareInfomation).version
        sect.Attributes.Append(attr)
        attr = xdoc.CreateAttribute(CCAT_VERSION)
        attr.Value = CCATALOGUE_VERSION
        sect.Attributes.Append(attr)
        ParentEl.AppendChild(sect)
        sect = xdoc.CreateElement("Nodes")
        ParentEl.AppendChild(sect)
        ParentEl = sect

        For Cntr = 1 To m_CatalogueNodeCol.Count
            CatNode = m_CatalogueNodeCol(Cntr)
            Desc = CatNode
            ' Elements are named Node1, Node2 and so on; Str puts a leading space before positive
            ' numbers, which Trim removes.
            sect = xdoc.CreateElement("Node" & Trim(Str(Cntr)))
            ParentEl.AppendChild(sect)
            attr = xdoc.CreateAttribute("Id")
            attr.Value = Desc.id
            sect.Attributes.Append(attr)
            attr = xdoc.CreateAttribute(CCAT_VERSION)
            attr.Value = CType(Desc, IPACTwareInfomation).version
            sect.Attributes.Append(attr)
            ' Desc is reused here for the device object so that its id can be stored.
            Desc = CatNode.DeviceObject
            attr = xdoc.CreateAttribute(CXML_DEVICEOBJECTID)
            attr.Value = Desc.id
            sect.Attributes.Append(attr)
            pdat = CatNode

            data = pdat.GetData
            DataEl = xdoc.CreateElement("NodeData")
            attr = xdoc.CreateAttribute("Data")
            attr.Value = data
            DataEl.Attributes.Append(attr)
            sect.AppendChild(DataEl)
        Next

        ' The file is opened only once the whole document is built, so a node that throws above
        ' leaves it neither open nor emptied.
        ' Passing Nothing as the encoding makes the writer use UTF-8.
        Dim xw As New XmlTextWriter(PACTware.Path & "PACTWARE.CAT", Nothing)
        xw.Formatting = Formatting.Indented
        xw.Indentation = 2
        xdoc.Save(xw)
        xw.Close()
    End Sub

    ''' <summary>
    ''' Returns False when the file cannot be loaded, its version does not match, or the progress
    ''' window call returns an empty string.
    ''' </summary>
    Friend Function LoadCatalogue() As Boolean
        Dim erg As Boolean = True
        Dim ver As String
        m_Xml = New clsXml

        Try
            m_Xml.Load(PACTware.Path & "PACTWARE.CAT")
        Catch ex As Exception
            erg = False
        End Try
        If erg = True Then
            ver = m_Xml.GetInformation("PACTwareCatalogue/PACTware/Version")
            erg = (ver = CCATALOGUE_VERSION)
        End If
        If erg = True Then
            ' Set before the window shows, so that it cannot close while ReadCatalogue runs.
            m_LoadStarted = True
            ver = PWPOUiKernel.ShowProgressWindow(Me, "Lade Gerätekatalog")
            erg = (ver <> "")
        End If
        m_Xml = Nothing
        Return erg
    End Function

    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return "{3BB26ABA-F49F-4264-B610-39E402402986}"
        End Get
    End Property

#Region "IPACTwareCatalogueNodeCollection Members"

    Public ReadOnly Property Count() As Integer Implements IPACTwareCatalogueNodeCollection.Count
        Get
            Return m_CatalogueNodeCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Index goes straight to the Visual Basic Collection: an integer is a 1-based position, a
    ''' string is a descriptor id.
    ''' </summary>
    Public Function Item(ByVal index As Object) As IPACTwareCatalogueNode Implements IPACTwareCatalogueNodeCollection.Item
        Return m_CatalogueNodeCol.Item(index)
    End Function

#End Region

#Region "IPACTwareWindowEvents implementieren"

    ''' <summary>
    ''' The window is kept for progress reports and unloading before reading starts.
    ''' </summary>
    Sub OnLoad(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnLoad
        m_PWWindow = wnd
        ReadCatalogue()
    End Sub


    Sub OnUnload(ByVal wnd As IPACTwareWindow) Implements IPACTwareWindowEvents.OnUnload
    End Sub

    Function UnloadValid(ByVal wnd As IPACTwareWindow) As Boolean Implements IPACTwareWindowEvents.UnloadValid
        If m_LoadStarted = True Then Return False

        Return True
    End Function

#End Region

End Class
