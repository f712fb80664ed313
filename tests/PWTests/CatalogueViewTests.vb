''' <summary>
''' The device catalogue (PWCATALOGUE) opened from the View menu, over the stand-in drivers: its four trees,
''' the list they filter, the selection shared with the kernel, and the locked devices.
''' </summary>
Public Class CatalogueViewTests

    Private Shared Function Lines(ByVal nodes As TreeNodeCollection, Optional ByVal indent As String = "") As String()
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {indent & n.Text}.Concat(Lines(n.Nodes, indent & "  "))).ToArray
    End Function

    ''' <summary>
    ''' Item texts of the catalogue's list in their shown order.
    ''' </summary>
    Private Shared Function Listed(ByVal catalogue As Control) As String()
        Return Find(Of ListView)(catalogue, "lsvModule").Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray
    End Function

    ''' <summary>
    ''' Clicks the tab of the tree, as the user does before choosing in it.
    ''' </summary>
    Private Shared Function ShowTree(ByVal catalogue As Control, ByVal index As Integer, ByVal name As String) As TreeView
        Dim tabSort As TabControl = Find(Of TabControl)(catalogue, "tabSort")
        tabSort.SelectedIndex = index
        ' Setting SelectedIndex by code does not fire the tab control's Click, so OnClick is
        ' raised directly, as a user's click on the tab would.
        Raise(tabSort, "OnClick", EventArgs.Empty)
        Return Find(Of TreeView)(catalogue, name)
    End Function

    <Fact>
    Public Sub TreesAndListShowDrivers()
        Dim main As TestMain = StartProgram()
        Try
            Dim catalogue As PWCATALOGUE.ctrlDeviceCatalogue = OpenView(Of PWCATALOGUE.ctrlDeviceCatalogue)(main, "Gerätekatalog")
            ' By these four trees, Gateway covers pw-channel, Treiber covers pw-comm and Gerät
            ' covers pw-sensor and pw-valve; the protocol tree files pw-channel under both
            ' protocols it touches.
            Assert.Equal({"PW Stand-in", "  Gateway", "  Gerät", "  Treiber"}, Lines(Find(Of TreeView)(catalogue, "treeCompany").Nodes))
            Assert.Equal({"Gateway", "Gerät", "Treiber"}, Lines(Find(Of TreeView)(catalogue, "treeTyp").Nodes))
            Assert.Equal({"Kommunikation", "  Gateway", "  Treiber", "Sensor", "  Gerät", "Stellglied", "  Gerät"}, Lines(Find(Of TreeView)(catalogue, "treeGroup").Nodes))
            Assert.Equal({"Feldbus der Feldgeraete", "  Gateway", "  Gerät", "Kanal eines Kommunikationstreibers", "  Gateway", "  Treiber"}, Lines(Find(Of TreeView)(catalogue, "treeProtocoll").Nodes))
            ' With no node chosen, the list holds every driver in name order.
            Assert.Equal({"pw-channel", "pw-comm", "pw-sensor", "pw-valve"}, Listed(catalogue))
            ' Before any choice, the kernel's selection is the list's first entry.
            Assert.Equal("pw-channel", main.Kernel.SelectedCatalogueNode.Name)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A tree node lists what fits it (its parent's filter included); a list selection goes to the
    ''' kernel, and the kernel's selection to the list.
    ''' </summary>
    <Fact>
    Public Sub TreeNodeFiltersListAndSelectionIsSharedWithKernel()
        Dim main As TestMain = StartProgram()
        Try
            Dim catalogue As PWCATALOGUE.ctrlDeviceCatalogue = OpenView(Of PWCATALOGUE.ctrlDeviceCatalogue)(main, "Gerätekatalog")
            Dim treeTyp As TreeView = ShowTree(catalogue, 1, "treeTyp")
            ' Nodes(1) is "Gerät", as the order checked in TreesAndListShowDrivers shows.
            treeTyp.SelectedNode = treeTyp.Nodes(1)
            Assert.Equal({"pw-sensor", "pw-valve"}, Listed(catalogue))
            Dim treeGroup As TreeView = ShowTree(catalogue, 2, "treeGroup")
            ' Kommunikation → Treiber: pw-channel belongs to the group too, but the child node's
            ' type filter leaves only pw-comm.
            treeGroup.SelectedNode = treeGroup.Nodes(0).Nodes(1)
            Assert.Equal({"pw-comm"}, Listed(catalogue))
            Dim treeProtocoll As TreeView = ShowTree(catalogue, 3, "treeProtocoll")
            ' The fieldbus protocol holds the channel and both field devices, so only pw-comm
            ' drops out.
            treeProtocoll.SelectedNode = treeProtocoll.Nodes(0)
            Assert.Equal({"pw-channel", "pw-sensor", "pw-valve"}, Listed(catalogue))

            Dim lsv As ListView = Find(Of ListView)(catalogue, "lsvModule")
            ' In the list filtered above, position 1 is pw-sensor.
            lsv.Items(1).Selected = True
            Assert.Equal("pw-sensor", main.Kernel.SelectedCatalogueNode.Name)
            main.Kernel.SelectedCatalogueNode = CType(lsv.Items(2).Tag, IPACTwareCatalogueNode)
            Assert.Equal({"pw-valve"}, lsv.SelectedItems.Cast(Of ListViewItem).Select(Function(i) i.Text))
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Only the administrator has the box; ticked, it lists the locked (hidden) devices as well.
    ''' </summary>
    <Fact>
    Public Sub LockedDevicesShownForAdministratorOnly()
        Dim strRole As String = Setting("UserRole", "4")
        Dim main As TestMain = StartProgram()
        Dim valve As IPACTwareCatalogueNode = Nothing
        Try
            Dim catalogue As PWCATALOGUE.ctrlDeviceCatalogue = OpenView(Of PWCATALOGUE.ctrlDeviceCatalogue)(main, "Gerätekatalog")
            Dim chk As CheckBox = Find(Of CheckBox)(catalogue, "chkShowHidden")
            Assert.True(Find(Of Panel)(catalogue, "pnlShowHidden").Visible)
            ' Position 3 of the full, name-ordered list is pw-valve.
            valve = CType(Find(Of ListView)(catalogue, "lsvModule").Items(3).Tag, IPACTwareCatalogueNode)
            valve.Visible = False
            chk.Checked = True
            Assert.Equal({"pw-channel", "pw-comm", "pw-sensor", "pw-valve"}, Listed(catalogue))
            chk.Checked = False
            ' Unticking the box hides the node made invisible above.
            Assert.Equal({"pw-channel", "pw-comm", "pw-sensor"}, Listed(catalogue))
            ' Visible is set back before the restart, so the second run's catalogue and later
            ' tests see the valve.
            valve.Visible = True
            main.Close()

            ' The same view under a non-administrator role with an empty password must hide the
            ' box.
            main = StartProgram("Planungs Ingenieur", "")
            Assert.False(Find(Of Panel)(OpenView(Of PWCATALOGUE.ctrlDeviceCatalogue)(main, "Gerätekatalog"), "pnlShowHidden").Visible)
        Finally
            If Not valve Is Nothing Then valve.Visible = True
            main.Close()
            ' Puts back the role read at the start, so later tests run under their usual role.
            SetSetting("UserRole", strRole)
        End Try
    End Sub
End Class
