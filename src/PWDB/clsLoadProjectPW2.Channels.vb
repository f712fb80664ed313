Partial Friend Class clsLoadProjectPW2

#Region "Create channel nodes"
    ''' <summary>
    ''' Creates under the communication node id one channel node for each protocol its catalogue
    ''' entry supports. The channel is the private catalogue entry of the same vendor that requires
    ''' this protocol; without such an entry no channel is made. A single channel is hidden, and its
    ''' children then show directly under the communication node. The rows of the file find their
    ''' channel through ChannelNumber as an index into Childs.
    ''' </summary>
    Private Sub CreateChannelNodes(ByVal id As String)
        Dim hNode As PWID.IPACTwareProjectNode
        Dim hCatNodeCol As PWID.IPACTwareCatalogueNodeCollection
        Dim hCatNode, hCat, hChannelCat As PWID.IPACTwareCatalogueNode
        Dim hProtocol As PWID.IPACTwareProtocol
        Dim lngChannel, lngCat, lngProt As Integer
        Dim strChannelId As String

        Try
            TraceIn()

            hNode = PWBO.Project.GetProjectNode(id)
            If Not hNode Is Nothing Then
                hCatNode = hNode.CatalogueObject
                hCatNodeCol = PWBO.Catalogue
                ' Show channel nodes only when there is more than one
                m_ChannelVisible = hCatNode.SupportedProtocols.Count > 1

                For lngChannel = 1 To hCatNode.SupportedProtocols.Count
                    hProtocol = hCatNode.SupportedProtocols.Item(lngChannel)

                    ' Find the channel's catalogue entry
                    hChannelCat = Nothing
                    For lngCat = 1 To hCatNodeCol.Count
                        hCat = hCatNodeCol.Item(lngCat)
                        If hCat.PrivateNode And UCase(hCat.Vendor) = UCase(hCatNode.Vendor) Then
                            For lngProt = 1 To hCat.RequiredProtocols.Count
                                If hCat.RequiredProtocols.Item(lngProt).Id = hProtocol.Id Then hChannelCat = hCat
                            Next
                        End If
                        If Not hChannelCat Is Nothing Then Exit For
                    Next

                    If Not hChannelCat Is Nothing Then
                        ' Describe and create the channel node
                        Dim ms As New System.IO.MemoryStream
                        Dim rw As New System.Resources.ResXResourceWriter(ms)

                        strChannelId = PWUtil.clsGuid.GetGuid
                        rw.AddResource(CNODE_VERSION, "1")
                        rw.AddResource(CNODE_VENDOR, hChannelCat.Vendor)
                        rw.AddResource(CNODE_ID, strChannelId)
                        rw.AddResource(CNODE_NICNAME, PWUtil.modResXml.GetEntry(New System.Resources.ResXResourceReader(New System.IO.StringReader(CType(hChannelCat, PWID.IPACTwarePersistentData).GetData)), CNODE_NICNAME, ""))
                        rw.AddResource(CNODE_TYPE, CNODETYPE_CHANNEL)
                        rw.AddResource(CNODE_NAME, hChannelCat.Name)
                        rw.AddResource(CNODE_SINGLECHANNEL, Not m_ChannelVisible)
                        rw.AddResource(CNODE_PROTOCOLL, hProtocol.Name)
                        rw.AddResource(CNODE_PROTOCOLLID, hProtocol.Id)
                        ' Its position in Childs, by which the import finds a device's channel
                        rw.AddResource(CNODE_PAR_DATA & "ChannelNumber", hNode.Childs.Count + 1)
                        rw.Generate()

                        CType(hChannelCat.DeviceObject, PWID.IPACTwareDeviceInt).CreateNodeFromBlob(hNode, System.Text.Encoding.UTF8.GetString(ms.ToArray))
                    End If
                Next
            End If

            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
#End Region

End Class
