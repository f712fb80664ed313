''' <summary>
''' The old project format (.PW): the extension picks its loader, which reads an Access database
''' through OleDb's Jet provider; here the provider is missing and the import fails.
''' </summary>
Public Class ImportPWTests

    ''' <summary>
    ''' A .PW file in either case goes to the old loader, even one the .PW3 loader would read; its
    ''' failure is reported, the project loses its name (so it is not saved over the old file) and
    ''' keeps its nodes.
    ''' </summary>
    <Theory>
    <InlineData("alt.PW")>
    <InlineData("alt.pw")>
    Public Sub OldProjectGoesToOldLoaderWhichFailsWithoutJet(ByVal name As String)
        Dim strFolder As String = NewTempFolder()
        Dim strMsg As String = ""
        Dim main As TestMain = StartProgram()
        Try
            AddSensor(main)
            Assert.True(main.Action.SaveProject(IO.Path.Combine(strFolder, "neu.PW3")))
            IO.File.Copy(IO.Path.Combine(strFolder, "neu.PW3"), IO.Path.Combine(strFolder, name))
            WhenShown("ctrlErrorMsg", Sub(c)
                                          strMsg = Find(Of TextBox)(c, "txtMsg").Text
                                          Click(c, "btOK")
                                      End Sub)
            Assert.False(main.Action.OpenProject(IO.Path.Combine(strFolder, name), PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Assert.Contains("clsLoadProjectPW2", strMsg)
            Assert.Contains("OleDb", strMsg)
            Assert.Equal("", main.Kernel.Project.Name)
            Assert.Equal(4, main.Kernel.Project.Collection.Count)
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Saving under an old project's name (any case) asks for a .PW3 name instead of writing the
    ''' old file.
    ''' </summary>
    <Fact>
    Public Sub SavingUnderOldNameAsksForNewName()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "alt.pw")
        Dim blnAsked As Boolean
        Dim main As TestMain = StartProgram()
        Try
            WhenShown("DialogForm", Sub(c)
                                        blnAsked = True
                                        CType(c, Form).Close()
                                    End Sub)
            Assert.False(main.Action.SaveProject(strFile))
            Assert.True(blnAsked)
            Assert.False(IO.File.Exists(strFile))
        Finally
            main.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates a node of the catalogue entry nicname under parent from a blob as the import writes
    ''' it, with the further keys and values given; returns the node.
    ''' </summary>
    Private Function FromBlob(ByVal main As TestMain, ByVal parent As IPACTwareDescriptor, ByVal nicname As String, ByVal ParamArray keys() As Object) As IPACTwareProjectNode
        Dim stm As New IO.MemoryStream
        Dim rw As New Resources.ResXResourceWriter(stm)
        Dim strId As String = Guid.NewGuid.ToString
        rw.AddResource("Version", "1")
        rw.AddResource("Vendor", "PW Stand-in")
        rw.AddResource("Id", strId)
        rw.AddResource("Nicname", nicname)
        For i As Integer = 0 To UBound(keys) Step 2
            rw.AddResource(CStr(keys(i)), keys(i + 1))
        Next
        rw.Generate()
        Assert.True(CType(main.Kernel.Catalogue.Item(1).DeviceObject, IPACTwareDeviceInt).CreateNodeFromBlob(parent, Text.Encoding.UTF8.GetString(stm.ToArray)))
        Return main.Kernel.Project.GetProjectNode(strId)
    End Function

    ''' <summary>
    ''' A single channel, as the import writes it, is hidden: its device shows under the
    ''' communication driver, also after Save and Open.
    ''' </summary>
    <Fact>
    Public Sub SingleChannelStaysHiddenAfterSaveAndOpen()
        Dim strFile As String = IO.Path.Combine(NewTempFolder(), "alt.PW3")
        Dim main As TestMain = StartProgram()
        Try
            Dim tree As TreeView = ProjectTree(main)
            FromBlob(main, FromBlob(main, FromBlob(main, Nothing, "pw-comm"), "pw-channel", "SingleChannel", True, "ParDataChannelNumber", 1), "pw-sensor")
            Pump()
            Assert.Equal("HOST PC|  pw-comm|    pw-sensor", TreeText(tree))
            Assert.True(main.Action.SaveProject(strFile))
            Assert.True(main.Action.NewProject("", PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Assert.True(main.Action.OpenProject(strFile, PACTwareEnumSaveMode.PWSM_INTERACTIVE))
            Pump()
            Assert.Equal("HOST PC|  pw-comm|    pw-sensor", TreeText(tree))
            Assert.Equal(1, CObj(NodesOf(main, "pw-channel")(0).ObjectPointer).Parameter.Item("ChannelNumber").value)
        Finally
            main.Close()
        End Try
    End Sub
End Class
