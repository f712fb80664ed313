' Shows the kernel's device catalogue as four alternative trees (by type, by vendor, by group and
' by protocol) and a list of the catalogue entries that match the node chosen in the active tree.
' RefreshCataloague rebuilds all four trees from m_PWBO.Catalogue, sorting each entry into driver,
' gateway or device by whether it has required and/or supported protocols. Tree_AfterSelect turns
' the selected node's Tag and its parent's Tag into vendor, group, protocol and type filters and
' refills lsvModule. Selecting a list item writes the entry into m_PWBO.SelectedCatalogueNode, and
' OnSelectCatalogueNode mirrors kernel selections back into the vendor tree and the list under the
' m_inprogress guard. IPACTwareControl_Initialise must run before anything else, because it sets
' m_Source, m_PWBO and m_Language, which every other member uses.
Imports PWUtil
Imports PWID

''' <summary>
''' Receives action and kernel events once IPACTwareControl_Initialise has registered it with m_PWBO
''' on both interfaces; IPACTwareControl_Unload removes both registrations.
''' </summary>
Public Class ctrlDeviceCatalogue
    Implements IPACTwareActionEvents
    Implements IPACTwareKernelEvents

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Column 0 holds the catalogue entry name (Items.Add(pwcatnode.Name) in Tree_AfterSelect),
        ' so the list is kept in ascending name order.
        lsvModule.Sorter(0, System.Windows.Forms.SortOrder.Ascending)

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " CMessages "

    '  Messages 
    '  ************************************************************************************************
    Const CINTERFACE As Integer = 0
    ''' <summary>
    ''' Together with CINTERFACE, these are fixed indices into imgTree. The first CMAXIMAGE (6)
    ''' images form the built-in set, and every image added later (vendor icons, entry icons) sits
    ''' above index 5. The same indices also address m_UserFlags.
    ''' </summary>
    Const CDEVICE As Integer = 1
    Const CGATEWAY As Integer = 2
    Const CBLOCK As Integer = 3
    Const CGROUP As Integer = 4
    Const CPACTWARE As Integer = 5
    Const CMAXIMAGE As Integer = 6

    ''' <summary>
    ''' Node kinds stored in TreeNode.Tag, compared in Tree_AfterSelect and used as indices into
    ''' m_TypeDescriptionStr. The three category values 0 to 2 coincide with the image indices
    ''' CINTERFACE, CDEVICE and CGATEWAY.
    ''' </summary>
    Const CTYPE_INTERFACE As Integer = 0
    Const CTYPE_DEVICE As Integer = 1
    Const CTYPE_GATEWAY As Integer = 2
    Const CTYPE_BLOCK As Integer = 3
    Const CTYPE_GROUP As Integer = 4
    Const CTYPE_COMPANY As Integer = 5
    Const CTYPE_PROTOCOL As Integer = 6

    ''' <summary>
    ''' Set to False in IPACTwareControl_Initialise and to True once SetLanguage has rebuilt the
    ''' trees.
    ''' </summary>
    Dim m_CatalogueRefreshed As Boolean
    Dim m_DriverStr As String
    Dim m_DeviceStr As String
    Dim m_GatewayStr As String
    ''' <summary>
    ''' Sized 0 to CTYPE_PROTOCOL (seven slots). SetLanguage fills slots 0 to 5, and SetTreeInfo
    ''' reads a slot by the selected node's Tag for every tree except the protocol tree.
    ''' </summary>
    Dim m_TypeDescriptionStr(CTYPE_PROTOCOL) As String

    Dim m_PWWindow As PWID.IPACTwareWindow
    Dim m_PWEvent As PWID.IPACTwareControlEvents
    Dim m_Source As clsAddin
    Dim m_PWBO As PWID.IPACTwareKernel
    ''' <summary>
    ''' Maps a catalogue entry's descriptor id to the imgTree index of its own icon. It is recreated
    ''' on every refresh, because the images it points to are trimmed away at that point.
    ''' </summary>
    Dim m_ImageMapCol As Collection
    Dim m_SortedColumn As Object = -1
    ''' <summary>
    ''' Rectangle of system drag size centred on the last left-button press. It is Nothing (an empty
    ''' rectangle) when no left press is pending, and moving outside it starts a drag.
    ''' </summary>
    Dim m_DragBox As Rectangle
    Dim m_Language As PWUtil.clsControlLanguageHelper
    Dim m_NameStr As String
    ''' <summary>
    ''' Maps a protocol's name, which is the text shown in treeProtocoll, back to its Id so
    ''' Tree_AfterSelect can filter by Id.
    ''' </summary>
    Dim m_ColProt As PWUtil.clsCollection
    ''' <summary>
    ''' Six role flags indexed by the image constants and set from m_PWBO.UserRole in Initialise.
    ''' The CBLOCK flag gates adding and dragging entries, and the CGROUP flag shows the show-hidden
    ''' panel.
    ''' </summary>
    Dim m_UserFlags(5) As Boolean

#End Region

#Region " Shared Code "


    ''' <summary>
    ''' Fills lblPath with the node's full path (also as tooltip) and lblDesc with the localized
    ''' type text, prefixed by the node's own or its parent's text. Example: the child "Gateway(s)"
    ''' (Tag 2) under vendor node "X" gives "X Gateway(s)", and a top-level group node "G" gives "G"
    ''' followed by the group description.
    ''' </summary>
    Private Sub SetTreeInfo(ByVal tree As System.Windows.Forms.TreeView)
        Dim sktyp, skText As String
        Dim tn As System.Windows.Forms.TreeNode

        If tree.SelectedNode Is Nothing Then Exit Sub
        tn = tree.SelectedNode

        lblPath.Text = " " & tn.FullPath
        ToolTip.SetToolTip(lblPath, tn.FullPath)
        ' Protocol-tree nodes carry CTYPE_PROTOCOL, whose description slot is not filled by
        ' SetLanguage, so that tree shows an empty description.
        If tree Is treeProtocoll Then
            sktyp = ""
        Else
            sktyp = m_TypeDescriptionStr(CInt(tn.Tag))

            If tn.Parent Is Nothing Then
                If tn.Tag = CTYPE_COMPANY Or tn.Tag = CTYPE_GROUP Then
                    sktyp = tn.Text & " " & sktyp
                End If
            Else
                If tn.Tag = CTYPE_GROUP Then
                    sktyp = tn.Text & " " & sktyp
                End If
                sktyp = tn.Parent.Text & " " & sktyp
            End If
        End If
        lblDesc.Text = sktyp

        tn = Nothing

    End Sub

    ''' <summary>
    ''' When force is True, the list selection is written into the kernel, and an empty selection
    ''' clears both the kernel selection and lblModule. When force is False, the kernel and
    ''' lblModule are left untouched, even if an item is selected, which only updates the label.
    ''' </summary>
    Private Sub SetSelectedModule(ByVal force As Boolean)
        Dim cat As PWID.IPACTwareCatalogueNode

        If lsvModule.SelectedItems.Count > 0 Then
            ' Tag holds the IPACTwareCatalogueNode stored by Tree_AfterSelect.
            cat = lsvModule.SelectedItems(0).Tag
            lblModule.Text = cat.Description
            If force Then
                m_PWBO.SelectedCatalogueNode = cat
            End If
        Else
            If force Then
                m_PWBO.SelectedCatalogueNode = Nothing
                lblModule.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads all localized strings from the section named after this control's type, with German
    ''' defaults. By default it then rebuilds the trees, because node texts such as m_DriverStr are
    ''' copied into the trees when they are built and would otherwise keep the old language.
    ''' </summary>
    Private Sub SetLanguage(Optional ByVal refreshcatalogueflag As Boolean = True)
        Dim sktyp As String
        Dim secn As String
        Dim bdefa As String

        ' Lets the language helper relabel the form's own controls before the catalogue strings
        ' are read.
        m_Language.Update()

        sktyp = TypeName(Me)

        'PACTware Interface
        m_DriverStr = m_Source.MainLanguage.GetString(sktyp, "Driver", "Treiber")
        m_DeviceStr = m_Source.MainLanguage.GetString(sktyp, "Device", "Gerät")
        m_GatewayStr = m_Source.MainLanguage.GetString(sktyp, "Gateway", "Gateway")

        'Type
        m_TypeDescriptionStr(CTYPE_INTERFACE) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_INTERFACE)), "Treiber")
        m_TypeDescriptionStr(CTYPE_DEVICE) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_DEVICE)), "Gerät(e)")
        m_TypeDescriptionStr(CTYPE_GATEWAY) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_GATEWAY)), "Gateway(s)")
        m_TypeDescriptionStr(CTYPE_BLOCK) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_BLOCK)), "Blockgerät(e)")
        m_TypeDescriptionStr(CTYPE_GROUP) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_GROUP)), "DTM Komponente(n)")
        m_TypeDescriptionStr(CTYPE_COMPANY) = m_Source.MainLanguage.GetString(sktyp, "Type" & Trim(Str(CTYPE_COMPANY)), "DTM Komponente(n)")

        ' This is the value that IPACTwareInfomation_Name later returns.
        m_NameStr = CType(m_Source, PWID.IPACTwareInfomation).Name

        If refreshcatalogueflag Then
            RefreshCataloague()
            m_CatalogueRefreshed = True
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds all four trees from the kernel catalogue. An entry with required and supported
    ''' protocols is a gateway, one with only required protocols is a device, and one with only
    ''' supported protocols is a driver (interface); an entry with neither falls into no category.
    ''' Private entries are always skipped, and invisible ones are included only while chkShowHidden
    ''' is checked. At the end the vendor tab and its first node are selected, which refills the
    ''' list.
    ''' </summary>
    Private Sub RefreshCataloague()
        Dim pwcatnode As PWID.IPACTwareCatalogueNode
        Dim colgrp As PWUtil.clsCollection
        Dim colprot As PWUtil.clsCollection
        Dim colsub As PWUtil.clsCollection
        Dim colcat As PWUtil.clsCollection
        Dim pwcat As PWID.IPACTwareCatalogueNodeCollection
        Dim IDriver As Long
        Dim Igate As Long
        Dim IDevice As Long
        Dim bfound As Boolean
        Dim sk As String
        Dim skid As String
        Dim itag As Long
        Dim iIndex As Integer
        Dim img As System.Drawing.Image
        Dim i As Long
        Dim j As Integer
        Dim k As Integer
        Dim iven As System.Collections.IEnumerator
        Dim tnchild As System.Windows.Forms.TreeNode
        Dim tnpar As System.Windows.Forms.TreeNode
        Dim pro As PWID.IPACTwareProtocol
        Dim prc As PWID.IPACTwareProtocolCollection
        Dim skpro As String
        Dim bshow As Boolean
        Dim inifile As String
        Dim iniset As String

        Try

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Index values from the previous refresh become invalid once the images below are
            ' trimmed, so the map starts empty.
            m_ImageMapCol = New Collection

            Dim image As System.Windows.Forms.ImageList.ImageCollection
            image = imgTree.Images
            ' Drops every vendor and entry icon added by earlier refreshes, leaving the six
            ' built-in images, so repeated refreshes do not grow the image list.
            Do While image.Count > CMAXIMAGE
                image.RemoveAt(CMAXIMAGE)
            Loop
            image = Nothing

            pwcat = m_PWBO.Catalogue

            bshow = chkShowHidden.Checked

            treeTyp.SuspendLayout()
            With treeTyp.Nodes
                .Clear()
                Igate = 0
                IDevice = 0
                IDriver = 0
                ' Only whether each kind occurs matters, so the scan stops once all three counters
                ' are non-zero. The node tags match the classification in Tree_AfterSelect.
                For i = 1 To pwcat.Count
                    pwcatnode = pwcat.Item(i)
                    ' The same visibility filter is applied in every tree and in Tree_AfterSelect,
                    ' so trees and list agree on which entries exist.
                    If Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                        If pwcatnode.RequiredProtocols.Count > 0 Then
                            If pwcatnode.SupportedProtocols.Count > 0 Then
                                Igate = Igate + 1
                            Else
                                IDevice = IDevice + 1
                            End If
                        ElseIf pwcatnode.SupportedProtocols.Count > 0 Then
                            IDriver = IDriver + 1
                        End If
                        If Igate > 0 And IDevice > 0 And IDriver > 0 Then
                            Exit For
                        End If
                    End If
                Next
                ' Adds one top-level node per category that occurs. The order of the Add calls
                ' does not matter, because Sorted = True orders the nodes by text.
                If IDriver > 0 Then
                    tnchild = .Add(m_DriverStr)
                    With tnchild
                        .ImageIndex = CINTERFACE
                        .SelectedImageIndex = CINTERFACE
                        .Tag = CTYPE_INTERFACE
                    End With
                End If
                If Igate > 0 Then
                    tnchild = .Add(m_GatewayStr)
                    With tnchild
                        .ImageIndex = CGATEWAY
                        .SelectedImageIndex = CGATEWAY
                        .Tag = CTYPE_GATEWAY
                    End With
                End If
                If IDevice > 0 Then
                    tnchild = .Add(m_DeviceStr)
                    With tnchild
                        .ImageIndex = CDEVICE
                        .SelectedImageIndex = CDEVICE
                        .Tag = CTYPE_DEVICE
                    End With
                End If

            End With
            treeTyp.Sorted = True
            treeTyp.ResumeLayout()

            treeCompany.SuspendLayout()
            With treeCompany.Nodes
                .Clear()
                'From Company
                colcat = New PWUtil.clsCollection
                ' Vendor tree: one top-level node per distinct vendor, each with child nodes for
                ' the categories that occur among that vendor's visible entries.
                For i = 1 To pwcat.Count
                    pwcatnode = pwcat.Item(i)
                    If Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                        'Device Vendor                 
                        bfound = colcat.Add(pwcatnode.Vendor, pwcatnode.Vendor)
                        ' A vendor node is created only when colcat.Add returns True for this
                        ' vendor key, so each vendor appears once.
                        If bfound Then
                            sk = pwcatnode.Vendor
                            tnchild = .Add(sk)

                            ' The vendor icon file name is looked up in ICONS\ICONS.INI under the
                            ' PACTware path, section VENDORICONS, keyed by vendor name. If there
                            ' is no entry or the file fails to load, the node falls back to the
                            ' CPACTWARE icon.
                            inifile = m_Source.PACTware.Path & "ICONS\ICONS.INI"
                            iniset = "VENDORICONS"

                            skid = PWUtil.clsInifile.GetSettingIni(inifile, iniset, pwcatnode.Vendor, "")
                            If skid <> "" Then
                                Try
                                    img = Drawing.Image.FromFile(m_Source.PACTware.Path & "ICONS\" & skid)
                                    imgTree.Images.Add(img)
                                    ' The image just added is the last one, so its index is Count
                                    ' - 1.
                                    iIndex = imgTree.Images.Count - 1
                                Catch ex As Exception
                                    iIndex = CPACTWARE
                                End Try
                            Else
                                iIndex = CPACTWARE
                            End If

                            With tnchild
                                .ImageIndex = iIndex
                                .SelectedImageIndex = iIndex
                                .Tag = CTYPE_COMPANY
                            End With

                            tnpar = tnchild

                            colsub = New PWUtil.clsCollection
                            colgrp = New PWUtil.clsCollection
                            IDevice = 0
                            IDriver = 0
                            Igate = 0
                            ' Scanning from i onward is enough, because an earlier entry of the
                            ' same vendor would already have created this vendor's node.
                            For j = i To pwcat.Count
                                pwcatnode = pwcat.Item(j)
                                If pwcatnode.Vendor = sk And Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                                    colsub.Add(pwcatnode.Group, pwcatnode.Group)

                                    colprot = New PWUtil.clsCollection
                                    prc = pwcatnode.RequiredProtocols
                                    For k = 1 To prc.Count
                                        skpro = prc.Item(k).Name
                                        colgrp.Add(prc.Item(k), skpro)
                                    Next
                                    prc = pwcatnode.SupportedProtocols
                                    For k = 1 To prc.Count
                                        skpro = prc.Item(k).Name
                                        colgrp.Add(prc.Item(k), skpro)
                                    Next

                                    ' Same three-way classification as the type tree; the loop
                                    ' stops early once all three categories have been seen for
                                    ' this vendor.
                                    If pwcatnode.RequiredProtocols.Count > 0 Then
                                        If pwcatnode.SupportedProtocols.Count > 0 Then
                                            Igate = Igate + 1
                                        Else
                                            IDevice = IDevice + 1
                                        End If
                                    ElseIf pwcatnode.SupportedProtocols.Count > 0 Then
                                        IDriver = IDriver + 1
                                    End If
                                    If Igate > 0 And IDevice > 0 And IDriver > 0 Then
                                        Exit For
                                    End If

                                End If
                            Next


                            With tnpar.Nodes

                                If IDriver > 0 Then
                                    tnchild = .Add(m_DriverStr)
                                    With tnchild
                                        .ImageIndex = CINTERFACE
                                        .SelectedImageIndex = CINTERFACE
                                        .Tag = CTYPE_INTERFACE
                                    End With
                                End If
                                If Igate > 0 Then
                                    tnchild = .Add(m_GatewayStr)
                                    With tnchild
                                        .ImageIndex = CGATEWAY
                                        .SelectedImageIndex = CGATEWAY
                                        .Tag = CTYPE_GATEWAY
                                    End With
                                End If
                                If IDevice > 0 Then
                                    tnchild = .Add(m_DeviceStr)
                                    With tnchild
                                        .ImageIndex = CDEVICE
                                        .SelectedImageIndex = CDEVICE
                                        .Tag = CTYPE_DEVICE
                                    End With
                                End If

                            End With
                        End If
                    End If

                Next
            End With
            treeCompany.Sorted = True
            treeCompany.ResumeLayout()

            ' Protocol tree: one top-level node per distinct protocol Id found among the visible
            ' entries' required and supported protocols, with child nodes for the categories that
            ' use it.
            treeProtocoll.SuspendLayout()
            With treeProtocoll.Nodes
                .Clear()
                'From Company
                colprot = New PWUtil.clsCollection
                For i = 1 To pwcat.Count
                    pwcatnode = pwcat.Item(i)
                    If Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                        For j = 1 To pwcatnode.RequiredProtocols.Count
                            pro = pwcatnode.RequiredProtocols.Item(j)
                            colprot.Add(pro, pro.Id)
                        Next
                        For j = 1 To pwcatnode.SupportedProtocols.Count
                            pro = pwcatnode.SupportedProtocols.Item(j)
                            colprot.Add(pro, pro.Id)
                        Next
                    End If
                Next


                ' Rebuilt together with the tree, so each protocol node text can be resolved to an
                ' Id in Tree_AfterSelect.
                m_ColProt = New PWUtil.clsCollection
                For i = 1 To colprot.Count
                    pro = colprot.Item(i)

                    m_ColProt.Add(pro.Id, pro.Name)

                    tnchild = .Add(pro.Name)
                    With tnchild
                        .ImageIndex = CPACTWARE
                        .SelectedImageIndex = CPACTWARE
                        .Tag = CTYPE_PROTOCOL
                    End With

                    tnpar = tnchild

                    IDevice = 0
                    IDriver = 0
                    Igate = 0

                    ' Counts, for this protocol, the entries that require it and the entries that
                    ' support it. Example: an entry requiring P1 and supporting P2 is counted as a
                    ' gateway under P1 (it also supports a protocol) and again as a gateway under
                    ' P2 (it also requires a protocol).
                    For j = 1 To pwcat.Count
                        pwcatnode = pwcat.Item(j)

                        bfound = False
                        For k = 1 To pwcatnode.RequiredProtocols.Count
                            If pro.Id = pwcatnode.RequiredProtocols.Item(k).Id Then
                                bfound = True
                                Exit For
                            End If
                        Next
                        ' An entry that requires this protocol is a gateway if it supports any
                        ' protocol, otherwise a device.
                        If bfound And Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                            If pwcatnode.SupportedProtocols.Count > 0 Then
                                Igate = Igate + 1
                            Else
                                IDevice = IDevice + 1
                            End If
                        End If

                        ' The supported-protocol check runs only for entries not already counted
                        ' as requiring this protocol, so each entry is counted at most once per
                        ' protocol. An entry found only in SupportedProtocols is a gateway if it
                        ' requires any protocol, otherwise a driver.
                        If (pwcatnode.RequiredProtocols.Count = 0 Or Not bfound) And Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                            For k = 1 To pwcatnode.SupportedProtocols.Count
                                If pro.Id = pwcatnode.SupportedProtocols.Item(k).Id Then

                                    If pwcatnode.RequiredProtocols.Count > 0 Then
                                        Igate = Igate + 1
                                    Else
                                        IDriver = IDriver + 1
                                    End If

                                    Exit For
                                End If
                            Next
                        End If

                    Next

                    With tnpar.Nodes

                        If IDriver > 0 Then
                            tnchild = .Add(m_DriverStr)
                            With tnchild
                                .ImageIndex = CINTERFACE
                                .SelectedImageIndex = CINTERFACE
                                .Tag = CTYPE_INTERFACE
                            End With
                        End If
                        If Igate > 0 Then
                            tnchild = .Add(m_GatewayStr)
                            With tnchild
                                .ImageIndex = CGATEWAY
                                .SelectedImageIndex = CGATEWAY
                                .Tag = CTYPE_GATEWAY
                            End With
                        End If
                        If IDevice > 0 Then
                            tnchild = .Add(m_DeviceStr)
                            With tnchild
                                .ImageIndex = CDEVICE
                                .SelectedImageIndex = CDEVICE
                                .Tag = CTYPE_DEVICE
                            End With
                        End If

                    End With
                Next

            End With
            treeProtocoll.Sorted = True
            treeProtocoll.ResumeLayout()

            ' Group tree: besides one node per distinct group with category children, this pass
            ' registers each visible entry's own icon in imgTree and m_ImageMapCol, which
            ' Tree_AfterSelect uses for list item images.
            treeGroup.SuspendLayout()
            With treeGroup.Nodes
                .Clear()
                'From Group
                colgrp = New PWUtil.clsCollection
                For i = 1 To pwcat.Count
                    pwcatnode = pwcat.Item(i)
                    If Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                        'Image
                        If Not pwcatnode.Icon Is Nothing Then
                            imgTree.Images.Add(pwcatnode.Icon)
                            itag = imgTree.Images.Count - 1
                            ' The map is keyed by the entry's descriptor id and holds the image
                            ' index.
                            m_ImageMapCol.Add(itag, CType(pwcatnode, PWID.IPACTwareDescriptor).id)
                        End If

                        'Group
                        bfound = colgrp.Add(pwcatnode.Group, pwcatnode.Group)
                        If bfound Then
                            skid = pwcatnode.Group
                            tnchild = .Add(skid)
                            With tnchild
                                .ImageIndex = CGROUP
                                .SelectedImageIndex = CGROUP
                                .Tag = CTYPE_GROUP
                            End With

                            tnpar = tnchild

                            IDevice = 0
                            IDriver = 0
                            Igate = 0
                            ' As in the vendor tree, entries before i cannot belong to a group
                            ' first seen at i.
                            For j = i To pwcat.Count
                                pwcatnode = pwcat.Item(j)
                                If pwcatnode.Group = skid And Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then
                                    If pwcatnode.RequiredProtocols.Count > 0 Then
                                        If pwcatnode.SupportedProtocols.Count > 0 Then
                                            Igate = Igate + 1
                                        Else
                                            IDevice = IDevice + 1
                                        End If
                                    ElseIf pwcatnode.SupportedProtocols.Count > 0 Then
                                        IDriver = IDriver + 1
                                    End If
                                    If Igate > 0 And IDevice > 0 And IDriver > 0 Then
                                        Exit For
                                    End If

                                End If
                            Next

                            With tnpar.Nodes

                                If IDriver > 0 Then
                                    tnchild = .Add(m_DriverStr)
                                    With tnchild
                                        .ImageIndex = CINTERFACE
                                        .SelectedImageIndex = CINTERFACE
                                        .Tag = CTYPE_INTERFACE
                                    End With
                                End If
                                If Igate > 0 Then
                                    tnchild = .Add(m_GatewayStr)
                                    With tnchild
                                        .ImageIndex = CGATEWAY
                                        .SelectedImageIndex = CGATEWAY
                                        .Tag = CTYPE_GATEWAY
                                    End With
                                End If
                                If IDevice > 0 Then
                                    tnchild = .Add(m_DeviceStr)
                                    With tnchild
                                        .ImageIndex = CDEVICE
                                        .SelectedImageIndex = CDEVICE
                                        .Tag = CTYPE_DEVICE
                                    End With
                                End If

                            End With
                        End If
                    End If
                Next
            End With
            treeGroup.Sorted = True
            treeGroup.ResumeLayout()

            ' Selecting the first vendor node raises AfterSelect, which fills the list for it.
            ' Without any vendor node, the list, the kernel selection and both labels are cleared
            ' instead.
            tabSort.SelectedIndex = 0
            If (treeCompany.GetNodeCount(False) > 0) Then
                ' Because the tree is sorted, the first enumerated node is the alphabetically
                ' first vendor.
                iven = treeCompany.Nodes.GetEnumerator
                iven.MoveNext()
                treeCompany.SelectedNode = iven.Current
            Else
                lsvModule.Items.Clear()
                SetSelectedModule(True)
                lblDesc.Text = ""
                lblPath.Text = ""
            End If

            Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            ' A failure part-way leaves the trees that were already rebuilt in place; only the
            ' cursor is restored before the exception is reported.
            Cursor.Current = System.Windows.Forms.Cursors.Default
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Derives menu states from the kernel's selected catalogue and project nodes. Info is enabled
    ''' only when the catalogue node offers a non-empty editor ProgId. Add is disabled without a
    ''' catalogue node. With no project node, Add is enabled only for an entry without required
    ''' protocols. With a project node, Add is enabled when any required protocol Id of the entry
    ''' equals a supported protocol Id of the project node's catalogue object.
    ''' </summary>
    Private Sub SetMenuState()
        Dim pwcatnode As PWID.IPACTwareCatalogueNode
        Dim pwproj As PWID.IPACTwareProjectNode
        Dim bsel As Boolean
        Dim ipro As Integer
        Dim i As Integer
        Dim k As Integer
        Dim ctlinfo As PWID.IPACTwareControlInformation
        Dim skeid As String
        Dim ex As Exception

        pwcatnode = m_PWBO.SelectedCatalogueNode
        pwproj = m_PWBO.SelectedProjectNode

        'Info        
        bsel = False
        If Not pwcatnode Is Nothing Then
            Try
                ' If the catalogue node cannot be converted to IPACTwareControlInformation, the
                ' conversion throws and Info stays disabled.
                ctlinfo = pwcatnode
            Catch ex
                ctlinfo = Nothing
            End Try
            If Not ctlinfo Is Nothing Then
                skeid = ctlinfo.GetUserInterfaceProgId(PWID.PACTwareEnumUserinterfaceType.pacEditor, "")
                bsel = (skeid <> "")
            End If
        End If
        mnModuleInfo.Enabled = bsel

        'Add
        bsel = True
        If pwcatnode Is Nothing Then
            bsel = False
        ElseIf pwproj Is Nothing Then
            If pwcatnode.RequiredProtocols.Count > 0 Then
                bsel = False
            End If
        Else
            ' Example: a device requiring P1 below a project node whose catalogue object supports
            ' P1 and P2 enables Add, while the same device below a node supporting only P2 does
            ' not.
            bsel = False
            For ipro = 1 To pwcatnode.RequiredProtocols.Count
                For k = 1 To pwproj.CatalogueObject.SupportedProtocols.Count
                    If pwcatnode.RequiredProtocols.Item(ipro).Id = pwproj.CatalogueObject.SupportedProtocols.Item(k).Id Then
                        bsel = True
                        Exit For
                    End If
                Next
                If bsel Then
                    Exit For
                End If
            Next
        End If
        mnModuleAdd.Enabled = bsel

    End Sub

#End Region

#Region " IPACTwareDescriptor "

    ''' <summary>
    ''' Fixed GUID string used as this control's descriptor id.
    ''' </summary>
    Public Overrides ReadOnly Property IPACTwareDescriptor_id() As String
        Get
            Return "{BE1C0D03-51CB-4727-8CE7-3ABE197A13A2}"
        End Get
    End Property

#End Region

#Region " IPACTwareInformation "

    Public Overrides ReadOnly Property IPACTwareInfomation_Name() As String
        Get
            Return m_NameStr
        End Get
    End Property

#End Region

#Region " IPACTwareActionEvents "

    ''' <summary>
    ''' Only traced; action state changes do not affect this view.
    ''' </summary>
    Public Sub OnChangeState(ByVal id As String, ByVal state As Boolean) Implements PWID.IPACTwareActionEvents.OnChangeState
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try

    End Sub

#End Region

#Region " IPACTwareKernelEvents "

    Public Sub OnNewProject(ByVal success As Boolean) Implements PWID.IPACTwareKernelEvents.OnNewProject
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnOpenProject(ByVal success As Boolean) Implements PWID.IPACTwareKernelEvents.OnOpenProject
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    Public Sub OnSaveProject() Implements PWID.IPACTwareKernelEvents.OnSaveProject
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the trees after every catalogue scan, whatever the value of success.
    ''' </summary>
    Public Sub OnScanDeviceCatalgue(ByVal success As Boolean) Implements PWID.IPACTwareKernelEvents.OnScanDeviceCatalgue
        Try
            modDebug.TraceIn()
            RefreshCataloague()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Always reports True, so this view never objects to a catalogue scan.
    ''' </summary>
    Public Function ScanDeviceCatalogueValid() As Boolean Implements PWID.IPACTwareKernelEvents.ScanDeviceCatalogueValid
        Dim retval As Boolean = False

        Try
            modDebug.TraceIn()
            retval = True

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try

        Return retval

    End Function

#End Region

#Region " IPACTwareControl "

    ''' <summary>
    ''' The order matters: m_Source must be set before m_PWBO and m_Language are derived from it,
    ''' and all three before SetLanguage rebuilds the trees from m_PWBO.Catalogue. The event sink is
    ''' stored twice, once as control events and once as window.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, _
              ByVal srcobj As IPACTwareDescriptor, _
              ByVal typ As PACTwareEnumUserinterfaceType, _
              ByVal typinfo As String) As Boolean

        m_PWEvent = eventsink
        m_PWWindow = eventsink
        m_Source = srcobj
        m_PWBO = m_Source.PWPOUiKernel.PACTwareKernel
        m_Language = New clsControlLanguageHelper(m_Source.MainLanguage, Me, ToolTip)
        m_CatalogueRefreshed = False
        ' The kernel has loaded the catalogue before any view opens, so the trees are built here
        ' from it; a catalogue scan, a language change or the hidden-devices check box rebuild them.
        SetLanguage()

        ' Registration comes after the first build, and Unload removes both sinks again.
        CType(m_PWBO, PWID.IPACTwareAction).AddEventSink(Me)
        m_PWBO.AddEventSink(Me)

        ' Each flag compares the role numerically with a threshold from UserRightsEnum, so a
        ' higher role value grants every flag whose threshold it reaches.
        m_UserFlags(CINTERFACE) = (m_PWBO.UserRole >= UserRightsEnum.prComissioner)
        m_UserFlags(CDEVICE) = (m_PWBO.UserRole >= UserRightsEnum.prModifier)
        m_UserFlags(CGATEWAY) = (m_PWBO.UserRole >= UserRightsEnum.prEngineer)
        m_UserFlags(CBLOCK) = (m_PWBO.UserRole >= UserRightsEnum.prInstallator)
        m_UserFlags(CGROUP) = (m_PWBO.UserRole >= UserRightsEnum.prAdministrator)

        ' This is only the initial state: SetMenuState later sets mnModuleAdd.Enabled from the
        ' selection alone, so mnModuleAdd_Click checks the CBLOCK flag again.
        mnModuleAdd.Enabled = m_UserFlags(CBLOCK)

        pnlShowHidden.Visible = m_UserFlags(CGROUP)

        Return True

    End Function

    ''' <summary>
    ''' The window is notified before references are dropped. m_PWBO is kept so that both event
    ''' sinks can still be removed.
    ''' </summary>
    Public Overrides Function IPACTwareControl_Unload() As Boolean
        m_PWEvent.OnUnload()
        m_PWEvent = Nothing
        m_PWWindow = Nothing
        m_Source = Nothing
        CType(m_PWBO, PWID.IPACTwareAction).RemoveEventSink(Me)
        m_PWBO.RemoveEventSink(Me)
        Return True
    End Function

    ''' <summary>
    ''' The getter reads the LCID from the shared language object. The setter switches it and calls
    ''' SetLanguage, which relabels the controls and rebuilds the trees.
    ''' </summary>
    Public Overrides Property IPACTwareControl_Language() As Integer
        Get
            Return m_Source.MainLanguage.SelectedLCID
        End Get
        Set(ByVal Value As Integer)
            Try
                modDebug.TraceIn()

                m_Source.MainLanguage.SetLanguageLcid(Value, False)
                SetLanguage()

                modDebug.TraceOut()
            Catch ex As Exception
                modDebug.ShowExeption(ex)
            End Try

        End Set
    End Property


#End Region

#Region " IPACTwareControlEvents "

    ''' <summary>
    ''' Re-entrancy guard: selecting a tree node and a list item here raises AfterSelect and
    ''' SelectedIndexChanged, which write m_PWBO.SelectedCatalogueNode again.
    ''' </summary>
    Dim m_inprogress As Boolean
    Public Sub OnSelectCatalogueNode(ByVal catnode As PWID.IPACTwareCatalogueNode) Implements PWID.IPACTwareKernelEvents.OnSelectCatalogueNode
        Dim itm As System.Windows.Forms.ListViewItem
        Dim nod As System.Windows.Forms.TreeNode

        Try
            modDebug.TraceIn()

            If m_inprogress Then
                Exit Sub
            End If
            m_inprogress = True

            Dim bsel As Boolean
            bsel = False
            If lsvModule.SelectedItems.Count > 0 Then
                ' If the list already has this entry selected (same object reference), nothing
                ' needs to be reselected.
                bsel = (lsvModule.SelectedItems(0).Tag Is catnode)
            End If

            If Not bsel And Not catnode Is Nothing Then

                'Select in list
                tabSort.SelectedTab = TabPageCompany
                For Each nod In treeCompany.Nodes
                    If nod.Text = catnode.Vendor Then
                        treeCompany.SelectedNode = nod
                        Exit For
                    End If
                Next

                For Each itm In lsvModule.Items
                    If itm.Tag Is catnode Then
                        itm.Selected = True
                        Exit For
                    End If
                Next

            End If

            ' Menus are recomputed for every catalogue selection, including a Nothing selection.
            SetMenuState()

            m_inprogress = False

            modDebug.TraceOut()
        Catch ex As Exception
            m_inprogress = False
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A new project node changes only whether Add is possible, via the protocol match in
    ''' SetMenuState.
    ''' </summary>
    Public Sub OnSelectProjectNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareKernelEvents.OnSelectProjectNode
        Try
            modDebug.TraceIn()

            SetMenuState()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only traced; clipboard selection does not affect this view.
    ''' </summary>
    Public Sub OnSelectClipboardNode(ByVal node As PWID.IPACTwareProjectNode) Implements PWID.IPACTwareKernelEvents.OnSelectClipboardNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

#End Region

#Region " Tree "

    ''' <summary>
    ''' Turns the selected node into filters and refills the module list. A top-level node sets a
    ''' vendor, group or protocol filter, or a category type. A child node sets a category type from
    ''' its own Tag and a vendor, group or protocol filter from its parent's Tag. Example: the child
    ''' "Gateway(s)" under vendor "X" gives typ = 2 and vendorStr = "X", so the list shows X's
    ''' visible entries that both require and support protocols.
    ''' </summary>
    Private Sub Tree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeTyp.AfterSelect, _
        treeCompany.AfterSelect, treeGroup.AfterSelect, treeProtocoll.AfterSelect
        Dim desc As String
        Dim cattyp As Long
        Dim typ As Long
        Dim itm As System.Windows.Forms.ListViewItem
        Dim GroupStr As String
        Dim iIndex As Long
        Dim pwcatnode As PWID.IPACTwareCatalogueNode
        Dim pwcollection As PWID.IPACTwareCatalogueNodeCollection
        Dim vendorStr As String
        Dim i As Integer
        Dim j As Integer
        Dim cnt As Integer
        Dim tn As System.Windows.Forms.TreeView
        Dim bshow As Boolean
        Dim protostr As String
        Dim bfound As Boolean
        Dim ex As Exception

        ' tabSort_Click calls this handler directly with e = Nothing; e is never read.
        tn = sender
        If tn.SelectedNode Is Nothing Then
            Exit Sub
        End If

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        bshow = chkShowHidden.Checked

        SetTreeInfo(tn)

        '  Filter 
        '  ********************************************************************************************
        typ = -1
        vendorStr = ""
        GroupStr = ""
        protostr = ""
        With tn.SelectedNode
            If .Parent Is Nothing Then
                If .Tag = CTYPE_COMPANY Then
                    vendorStr = .Text
                ElseIf .Tag = CTYPE_GROUP Then
                    GroupStr = .Text
                ElseIf .Tag = CTYPE_PROTOCOL Then
                    ' m_ColProt turns the displayed protocol name back into the protocol Id used
                    ' for matching below.
                    protostr = m_ColProt.Item(.Text)
                Else
                    typ = .Tag
                End If
            Else
                If .Tag = CTYPE_GROUP Then
                    GroupStr = .Text
                ElseIf .Tag = CTYPE_PROTOCOL Then
                    protostr = m_ColProt.Item(.Text)
                Else
                    typ = .Tag
                End If

                If .Parent.Tag = CTYPE_COMPANY Then
                    vendorStr = .Parent.Text
                ElseIf .Parent.Tag = CTYPE_GROUP Then
                    GroupStr = .Parent.Text
                ElseIf .Parent.Tag = CTYPE_PROTOCOL Then
                    protostr = m_ColProt.Item(.Parent.Text)
                End If

            End If

        End With

        pwcollection = m_PWBO.Catalogue
        lsvModule.SuspendLayout()
        lsvModule.Items.Clear()
        For i = 1 To pwcollection.Count
            pwcatnode = pwcollection.Item(i)
            bfound = False
            If Not pwcatnode.PrivateNode And ((pwcatnode.Visible) Or bshow) Then

                ' A protocol filter matches an entry that supports or requires the protocol.
                If protostr <> "" Then
                    For j = 1 To pwcatnode.SupportedProtocols.Count
                        If pwcatnode.SupportedProtocols.Item(j).Id = protostr Then
                            bfound = True
                            Exit For
                        End If
                    Next
                    If Not bfound Then
                        For j = 1 To pwcatnode.RequiredProtocols.Count
                            If pwcatnode.RequiredProtocols.Item(j).Id = protostr Then
                                bfound = True
                                Exit For
                            End If
                        Next
                    End If
                Else
                    bfound = True
                End If

                If bfound Then
                    bfound = False
                    ' Vendor names are compared case-insensitively, group names exactly. An empty
                    ' filter string lets every value pass.
                    If (vendorStr = "" Or String.Compare(vendorStr, pwcatnode.Vendor, True) = 0) And (GroupStr = "" Or GroupStr = pwcatnode.Group) Then
                        cattyp = -1
                        If pwcatnode.RequiredProtocols.Count > 0 Then
                            If pwcatnode.SupportedProtocols.Count > 0 Then
                                cattyp = CTYPE_GATEWAY
                            Else
                                cattyp = CTYPE_DEVICE
                            End If
                        ElseIf pwcatnode.SupportedProtocols.Count > 0 Then
                            cattyp = CTYPE_INTERFACE
                        End If
                        ' An entry in no category (cattyp = -1) passes any type filter, so an
                        ' entry without protocols is listed under every category node of its
                        ' vendor or group.
                        If typ >= 0 And cattyp >= 0 Then
                            If cattyp = typ Then
                                bfound = True
                            End If
                        Else
                            bfound = True
                        End If
                    End If
                End If
            End If
            If bfound Then
                itm = lsvModule.Items.Add(pwcatnode.Name)
                Try
                    ' The lookup throws when the entry had no icon of its own. The catch then
                    ' picks the built-in icon of its category, and uncategorized entries get the
                    ' device icon.
                    iIndex = m_ImageMapCol.Item(CType(pwcatnode, PWID.IPACTwareDescriptor).id)
                Catch ex
                    Select Case cattyp
                        Case CTYPE_INTERFACE
                            iIndex = CINTERFACE
                        Case CTYPE_GATEWAY
                            iIndex = CGATEWAY
                        Case Else
                            iIndex = CDEVICE
                    End Select
                End Try
                itm.ImageIndex = iIndex
                desc = ""
                ' The sub-item lists the required protocol names separated by "; ", for example
                ' "P1; P2".
                For j = 1 To pwcatnode.RequiredProtocols.Count
                    If j > 1 Then
                        desc = desc & "; "
                    End If
                    desc = desc & pwcatnode.RequiredProtocols.Item(j).Name
                Next
                itm.SubItems.Add(desc)
                itm.SubItems.Add(pwcatnode.Vendor)
                itm.SubItems.Add(pwcatnode.Group)

                ' The entry object in Tag is used by SetSelectedModule, drag and drop and the
                ' reference comparisons in OnSelectCatalogueNode.
                itm.Tag = pwcatnode
            End If
        Next
        lsvModule.ResumeLayout(False)
        ' Selecting the first item raises SelectedIndexChanged, which writes it to the kernel.
        ' When nothing matches, the kernel selection is left as it was, because Clear only led to
        ' SetSelectedModule(False).
        If lsvModule.Items.Count > 0 Then
            lsvModule.Items.Item(0).Selected = True
        End If

        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Selects the node under the pointer on any mouse button, so a right click also changes the
    ''' selection and refills the list.
    ''' </summary>
    Private Sub TreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeTyp.MouseDown, _
        treeProtocoll.MouseDown, treeGroup.MouseDown, treeCompany.MouseDown
        Dim tree As System.Windows.Forms.TreeView
        Dim tn As System.Windows.Forms.TreeNode

        tree = sender

        tn = tree.GetNodeAt(New Point(e.X, e.Y))
        If Not tn Is Nothing Then
            tree.SelectedNode = tn
        End If

    End Sub

#End Region

#Region " Menu "

    '  Module List
    '  ************************************************************************************************ 
    Private Sub lsvModule_SelectedIndexChanged(ByVal sender As Object, _
                 ByVal e As System.EventArgs) _
              Handles lsvModule.SelectedIndexChanged
        ' Passes True only while an item is selected, so losing the selection does not clear the
        ' kernel selection.
        SetSelectedModule(lsvModule.SelectedItems.Count > 0)
    End Sub

    Private Sub lsvModule_DoubleClick(ByVal sender As Object, _
                              ByVal e As System.EventArgs) _
                Handles lsvModule.DoubleClick
        ' Double-clicking goes through the same role and selection checks as the Add menu.
        mnModuleAdd_Click(sender, e)
    End Sub

    Private Sub lsvModule_MouseMove(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.MouseEventArgs) _
                        Handles lsvModule.MouseMove
        Dim itm As System.Windows.Forms.ListViewItem
        Dim cat As PWID.IPACTwareCatalogueNode

        ' Dragging entries follows the same role flag that allows adding them.
        If m_UserFlags(CBLOCK) Then
            Select Case e.Button
                Case MouseButtons.Left
                    ' The drag starts only after a left press has set the box and the pointer has
                    ' left it. It carries the entry's descriptor id string with the Move effect.
                    If Not m_DragBox = Nothing And Not m_DragBox.Contains(e.X, e.Y) Then

                        itm = lsvModule.GetItemAt(e.X, e.Y)
                        If Not itm Is Nothing Then
                            cat = itm.Tag
                            lsvModule.DoDragDrop(CObj(CType(cat, PWID.IPACTwareDescriptor).id), DragDropEffects.Move)
                        End If
                    End If
            End Select
        End If
    End Sub

    Private Sub lsvModule_MouseUp(ByVal sender As Object, _
                                  ByVal e As System.Windows.Forms.MouseEventArgs) _
                        Handles lsvModule.MouseUp
        ' Clearing the box means further moves need a new press before another drag can start.
        m_DragBox = Nothing
    End Sub

    Private Sub lsvModule_MouseDown(ByVal sender As Object, _
                              ByVal e As System.Windows.Forms.MouseEventArgs) _
                Handles lsvModule.MouseDown
        Select Case e.Button
            Case MouseButtons.Left
                ' Example: with a 4 by 4 drag size and a press at (100, 50), the box spans (98,
                ' 48) to (102, 52).
                m_DragBox = New Rectangle(New Point(e.X - (SystemInformation.DragSize.Width / 2), e.Y - (SystemInformation.DragSize.Height / 2)), SystemInformation.DragSize)
            Case Else
                m_DragBox = Nothing
        End Select
    End Sub

    '  Info
    '  ************************************************************************************************ 
    Private Sub mnModuleInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnModuleInfo.Click
        Dim ex As Exception

        Try
            modDebug.TraceIn()

            ' Opens the editor for the kernel's selected catalogue node as a modal window, the
            ' same user interface type whose ProgId SetMenuState checks.
            m_Source.PWPOUiKernel.ShowModalWindow(m_PWBO.SelectedCatalogueNode, PWID.PACTwareEnumUserinterfaceType.pacEditor, "")

            modDebug.TraceOut()
        Catch ex
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    '  Add
    '  ************************************************************************************************ 
    Private Sub mnModuleAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnModuleAdd.Click
        Dim ex As Exception
        Dim parid As String

        Try
            modDebug.TraceIn()

            ' parid stays empty when no project node is selected.
            parid = ""
            If m_UserFlags(CBLOCK) Then
                If Not m_PWBO.SelectedCatalogueNode Is Nothing Then
                    If Not m_PWBO.SelectedProjectNode Is Nothing Then
                        parid = CType(m_PWBO.SelectedProjectNode, PWID.IPACTwareDescriptor).id
                    End If
                    ' Passes the parent id, an empty string, the catalogue entry's descriptor id
                    ' and a fresh GUID from clsGuid.GetGuid.
                    m_PWBO.Project.AddProjectNode(parid, "", CType(m_PWBO.SelectedCatalogueNode, PWID.IPACTwareDescriptor).id, PWUtil.clsGuid.GetGuid)
                End If
            End If

            modDebug.TraceOut()
        Catch ex
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    '  Hidden
    '  ************************************************************************************************ 
    Private Sub chkShowHidden_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowHidden.CheckedChanged
        Dim ex As Exception

        Try
            modDebug.TraceIn()

            ' The check box is read only while the trees are built, so a full rebuild is needed
            ' for it to take effect.
            RefreshCataloague()

            modDebug.TraceOut()
        Catch ex
            modDebug.ShowExeption(ex)
        End Try

    End Sub

    '  Sort
    '  ************************************************************************************************ 
    Private Sub tabSort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabSort.Click
        Dim nod As System.Windows.Forms.TreeNode
        Dim ive As System.Collections.IEnumerator
        Dim tn As System.Windows.Forms.TreeView
        Dim ex As Exception

        Try
            modDebug.TraceIn()

            ' Tab indices 0 to 3 map to the vendor, type, group and protocol trees. Any other
            ' index leaves tn as Nothing, and the resulting exception is reported by the Catch.
            Select Case tabSort.SelectedIndex
                Case 0
                    tn = treeCompany
                Case 1
                    tn = treeTyp
                Case 2
                    tn = treeGroup
                Case 3
                    tn = treeProtocoll
            End Select

            ' If the tree has no selection yet, its first node is selected, which raises
            ' AfterSelect. Otherwise the handler is called directly so the list follows this
            ' tree's existing selection. An empty tree just clears the list.
            If tn.GetNodeCount(False) > 0 Then
                ive = tn.Nodes.GetEnumerator
                ive.MoveNext()
                If tn.SelectedNode Is Nothing Then
                    tn.SelectedNode = ive.Current
                Else
                    Tree_AfterSelect(tn, Nothing)
                End If
            Else
                lsvModule.Items.Clear()
            End If


            modDebug.TraceOut()
        Catch ex
            modDebug.ShowExeption(ex)
        End Try

    End Sub

#End Region

End Class
