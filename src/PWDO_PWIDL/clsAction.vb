' Queues node actions for a project tree and carries them out. AddAction appends an action record
' and at once runs DoAction, which takes the oldest queued record and dispatches on its type to
' create a node, create one from stored resource data, or delete one. Creation builds or obtains a
' COM configuration DTM, fills its parameters from "ParData" entries of ResXml, wraps it in a
' clsProjectNode, attaches it to the parent's topology and DTM child list, notifies every callback
' in the PWDO callback collection, and makes it PWBO's selected node. Deletion asks the parent
' topology for permission, detaches the DTM from its parent, releases it and notifies callbacks.
' RemoveUnusedDtms, LoadNewChildDtms and UpdateChildDtms reconcile a node's child nodes with its
' DTM's ChildDTMs collection.
Imports PWID
Imports WelraTo

Public Class clsAction

    Private m_Timer As Threading.Timer
    ''' <summary>
    ''' Pending clsActionData records in arrival order, a 1-based VB Collection created in New;
    ''' DoAction always takes Item(1) and removes it before dispatching.
    ''' </summary>
    Private m_ActionCol As Collection

    ''' <summary>
    ''' Appends the record, then processes exactly one queued record, the oldest, and returns that
    ''' action's success. Because each call adds one entry and DoAction removes one, the processed
    ''' record is normally the one just added.
    ''' </summary>
    Public Function AddAction(ByVal actiondata As clsActionData) As Boolean
        m_ActionCol.Add(actiondata)
        AddAction = DoAction(Me)
    End Function

    ''' <summary>
    ''' Returns False without doing anything when the queue is Nothing or empty. The record is
    ''' removed from the queue before its handler runs, so a handler that fails or raises never
    ''' leaves it queued for a retry.
    ''' </summary>
    Private Shared Function DoAction(ByVal state As Object) As Boolean
        Dim action As clsAction = state
        Dim actiondata As clsActionData
        Dim success As Boolean = False

        If action.m_ActionCol Is Nothing Then
            Exit Function
        End If

        If action.m_ActionCol.Count = 0 Then
            Exit Function
        End If

        actiondata = action.m_ActionCol.Item(1)
        action.m_ActionCol.Remove(1)
        ' Preset to True so an ActionType matched by none of the Case branches reports success.
        success = True
        Select Case actiondata.ActionType
            Case clsActionData.PWIDL_ACTION_ITEM.ID_CREATE_NODE
                success = CreateNode(action, actiondata)
            Case clsActionData.PWIDL_ACTION_ITEM.ID_DELETE_NODE
                success = DeleteNode(action, actiondata)
            Case clsActionData.PWIDL_ACTION_ITEM.ID_CREATE_NODE_FROMBLOB
                success = CreateNodeFromBlob(action, actiondata)
        End Select
        DoAction = success
    End Function

    ''' <summary>
    ''' Rebuilds a node from saved resource data, with ResXml supplying ChangeDate, CreationDate,
    ''' Comment, SingleChannel and the "ParData" parameters. Unlike CreateNode it skips the
    ''' AddChildValid check, always instantiates the class with CreateObject without calling Create,
    ''' and links the DTM to its parent DTM only after the project node exists, also setting
    ''' ParentDTM. It returns True only when every step completes.
    ''' </summary>
    Private Shared Function CreateNodeFromBlob(ByVal action As clsAction, ByVal actiondata As clsActionData) As Boolean
        Dim callbackcol As PWUtil.clsCollection
        Dim eventsrc As PWID.IPACTwareDeviceEvents
        Dim creationdate As DateTime
        Dim dtmcomment As String
        Dim resultOk As Boolean
        Dim changedate As DateTime
        Dim configdtm As PACTwareConfigDTM
        Dim retval As Integer
        Dim found As Boolean
        Dim i As Integer
        Dim idstr As String
        Dim cataloguenode As clsCatalogueNode
        Dim [object] As DictionaryEntry
        Dim parname As String
        Dim parameter As PACTwareParameter
        Dim parentdtm As PACTwareConfigDTM
        Dim parameters As PACTwareParameters
        Dim parenttopology As PWID.IPACTwareProjectNodeTopology
        Dim projectnode As clsProjectNode
        On Error GoTo errh
        CreateNodeFromBlob = False

        callbackcol = CType(PWDO, clsPWDO).CallbackCol
        parenttopology = Nothing
        ' Assigning the parent to an interface variable raises when the parent does not implement
        ' IPACTwareProjectNodeTopology; Resume Next then leaves parenttopology as Nothing, and the
        ' topology notification below is skipped.
        On Error Resume Next
        parenttopology = actiondata.ParentNode
        On Error GoTo errh
        parentdtm = Nothing
        If Not actiondata.ParentNode Is Nothing Then
            parentdtm = actiondata.ParentNode.ObjectPointer
        End If
        idstr = actiondata.Id
        cataloguenode = actiondata.CatalogueNode

        ' Now is passed as the default for a missing date, and an empty string for a missing
        ' comment.
        changedate = CDate(PWUtil.modResXml.GetEntry(actiondata.ResXml, "ChangeDate", Now))
        creationdate = CDate(PWUtil.modResXml.GetEntry(actiondata.ResXml, "CreationDate", Now))
        dtmcomment = CStr(PWUtil.modResXml.GetEntry(actiondata.ResXml, "Comment", ""))

        configdtm = CreateObject(cataloguenode.Classname)
        With configdtm
            .typename = cataloguenode.Nicname
            .SetDefaultParameters()
            ' Only the low byte of the LCID is kept, e.g. &H0409 And &HFF gives &H09. Language is
            ' assigned both before and after the parameters are rewritten.
            .Language = MainLanguage.SelectedLCID And &HFF

            parameters = .Parameter
            For Each [object] In actiondata.ResXml
                ' Keys starting with "ParData" carry one parameter each, and the rest of the
                ' key is its name. "ParDataRange" sets "Range". Known names are overwritten
                ' and unknown names are appended.
                If Left([object].Key, Len("ParData")) = "ParData" Then
                    found = False
                    parname = Mid([object].Key, Len("ParData") + 1)
                    For Each parameter In parameters
                        If parname = parameter.name Then
                            parameter.value = [object].Value
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        parameters.Add(parname, [object].Value)
                    End If
                End If
            Next
            ' Assigns the edited collection back through the Parameter property, so the DTM
            ' receives the merged set.
            .Parameter = parameters
            .Language = MainLanguage.SelectedLCID And &HFF
        End With

        ' No event sink is attached while the clsProjectNode is being built; PWIDLEvent is
        ' connected only once the node exists.
        configdtm.DTMEvent = Nothing
        projectnode = New clsProjectNode(configdtm, actiondata.CatalogueNode, actiondata.ParentNode, idstr, changedate, creationdate, dtmcomment)
        ' A single channel is hidden before anyone is told of it; its children show under its parent.
        projectnode.Visible = Not CBool(PWUtil.modResXml.GetEntry(actiondata.ResXml, "SingleChannel", False))
        configdtm.DTMEvent = PWIDLEvent

        ' Order of steps: parent topology first, then the parent DTM's child list, then callbacks,
        ' then pruning of the parent's children, then selection.
        If Not parenttopology Is Nothing Then
            parenttopology.OnAddChild(projectnode)
        End If

        If Not parentdtm Is Nothing Then
            parentdtm.ChildDTMs.Add(configdtm)
            configdtm.ParentDTM = parentdtm
            ' Assigning ChildDTMs to itself sends the updated collection back through the property
            ' setter after the Add.
            parentdtm.ChildDTMs = parentdtm.ChildDTMs
        End If

        ' callbackcol is 1-based, and each registered IPACTwareDeviceEvents receives OnCreateNode
        ' with the new node.
        For i = 1 To callbackcol.Count
            eventsrc = callbackcol.Item(i)
            eventsrc.OnCreateNode(projectnode)
        Next i

        If Not actiondata.ParentNode Is Nothing Then
            ' Run after the new node is announced, so it drops those of the parent's child nodes
            ' whose DTM is no longer in the parent DTM's ChildDTMs.
            RemoveUnusedDtms(actiondata.ParentNode)
        End If

        PWBO.SelectedProjectNode = projectnode

        CreateNodeFromBlob = True
        Exit Function
errh:
        ' Codes 445 and 13 resume at the statement after the one that failed, so the rest of the
        ' body still runs. -2147217404 notifies callbacks with Nothing without logging. Any other
        ' code is logged to PWBOError and callbacks get Nothing. Both non-resumed cases return
        ' False.
        retval = Err.Number
        If (Err.Number <> 445) And (Err.Number <> 13) And (Err.Number <> -2147217404) Then
            PWBOError.Add(PWDO, Trim(Str(Err.Number)) & " - " & Err.Description)
            For i = 1 To callbackcol.Count
                eventsrc = callbackcol.Item(i)
                eventsrc.OnCreateNode(Nothing)
            Next i
        ElseIf Err.Number = -2147217404 Then
            For i = 1 To callbackcol.Count
                eventsrc = callbackcol.Item(i)
                eventsrc.OnCreateNode(Nothing)
            Next i
        Else
            Resume Next
        End If

        CreateNodeFromBlob = False
    End Function

    ''' <summary>
    ''' When idstr is empty, LoadNewChildDtms adds nodes for DTMs that the new DTM already holds;
    ''' DoAction never passes idstr, so that step always runs from the queue. restore is True
    ''' whenever ResXml is present.
    ''' </summary>
    Private Shared Function CreateNode(ByVal action As clsAction, ByVal actiondata As clsActionData, Optional ByVal idstr As String = "") As Boolean
        Dim callbackcol As PWUtil.clsCollection
        Dim eventsrc As PWID.IPACTwareDeviceEvents
        Dim creationdate As DateTime
        Dim dtmcomment As String
        Dim resultOk As Boolean
        Dim changedate As DateTime
        Dim configdtm As PACTwareConfigDTM
        Dim retval As Integer
        Dim found As Boolean
        Dim i As Short
        Dim cataloguepath As String
        Dim cataloguenode As clsCatalogueNode
        Dim [object] As DictionaryEntry
        Dim dtmname, parname As String
        Dim parameter As PACTwareParameter
        Dim parentdtm As PACTwareConfigDTM
        Dim parameters As PACTwareParameters
        Dim addchild As Boolean
        Dim parenttopology As PWID.IPACTwareProjectNodeTopology
        Dim projectnode As clsProjectNode
        Dim descriptionkey As String
        Dim restore As Boolean
        Dim showMsg As Boolean = True
        CreateNode = False
        restore = Not actiondata.ResXml Is Nothing

        cataloguenode = CType(actiondata.CatalogueNode, clsCatalogueNode)
        parenttopology = Nothing
        On Error Resume Next
        parenttopology = actiondata.ParentNode
        ' Handling is switched off here, so an error from AddChildValid reaches the caller instead
        ' of errh. A refusal returns False before any callback is told.
        On Error GoTo 0
        If Not parenttopology Is Nothing Then
            If Not parenttopology.AddChildValid(cataloguenode) Then Exit Function
        End If

        On Error GoTo errh
        callbackcol = CType(PWDO, clsPWDO).CallbackCol
        addchild = True
        parentdtm = Nothing
        If Not actiondata.ParentNode Is Nothing Then
            parentdtm = actiondata.ParentNode.ObjectPointer
        End If

        dtmname = cataloguenode.Nicname
        ' An empty Classname skips DTM creation and parameter handling entirely.
        If cataloguenode.Classname <> "" Then
            configdtm = Nothing
            ' Parsed as (Not parentdtm Is Nothing) And (Not restore). Restored nodes
            ' therefore never go through the parent's AddChild.
            If Not parentdtm Is Nothing And Not restore Then
                parameters = Nothing
                ' A clipboard node's DTM parameters are handed to AddChild. If the fallback path
                ' below creates the DTM, those parameters are copied onto it one by one.
                If Not (actiondata.ClipboardNode Is Nothing) Then
                    parameters = CType(actiondata.ClipboardNode.ObjectPointer, PACTwareConfigDTM).Parameter
                End If
                retval = 0
                ' When the parent DTM's AddChild yields the child, addchild becomes False so the
                ' child is not appended to parentdtm.ChildDTMs a second time. A Nothing result
                ' shows message 1200 with the display name and returns False.
                configdtm = parentdtm.AddChild(cataloguenode.Classname, cataloguenode.Nicname, parameters)
                If retval = 0 Then
                    If configdtm Is Nothing Then
                        If showMsg Then
                            ShowMessage(1200, PWID.PACTwareEnumMessageTypes.MsgErrorOK, 0, dtmname)
                        End If
                        CreateNode = False
                        Exit Function
                    Else
                        addchild = False
                    End If
                End If
                If Not configdtm Is Nothing Then
                    With configdtm
                        descriptionkey = ""
                        ' If resource string 200 is non-empty and differs from the class name,
                        ' resource string 201 becomes dtmname.
                        descriptionkey = .LoadResString(200)
                        If descriptionkey <> "" And descriptionkey <> cataloguenode.Classname Then
                            dtmname = .LoadResString(201)
                        End If
                    End With
                End If
            End If

            ' Reached when there is no parent DTM, when restoring, or when AddChild produced
            ' nothing. If Create returns False, the object is released and the function returns
            ' False before any node or callback exists.
            If configdtm Is Nothing Then
                configdtm = CreateObject(cataloguenode.Classname)
                If configdtm Is Nothing Then
                    CreateNode = False
                    Exit Function
                End If
                On Error GoTo errh
                configdtm.typename = cataloguenode.Nicname
                retval = 0
                If Not configdtm.Create(parentdtm) Then
                    If retval = 0 Then
                        ReleaseComDtm(configdtm)
                        configdtm = Nothing
                        CreateNode = False
                        Exit Function
                    End If
                End If
                If Not parameters Is Nothing Then
                    With configdtm
                        If .Parameter Is Nothing Then .SetDefaultParameters()
                        ' Each parameter is copied by name under Resume Next, so a name the new
                        ' DTM lacks is skipped rather than aborting the creation.
                        On Error Resume Next
                        For Each parameter In parameters
                            .Parameter(parameter.name).value = parameter.value
                        Next
                        On Error GoTo errh
                        ' many parameter needn't to be set...
                    End With
                End If
            End If

            With configdtm
                If .Parameter Is Nothing Then .SetDefaultParameters()

                ' On restore, dates and comment come from ResXml and the ParData entries are
                ' merged exactly as in CreateNodeFromBlob. Otherwise the node is stamped with the
                ' current time and an empty comment.
                If Not actiondata.ResXml Is Nothing Then

                    changedate = CDate(PWUtil.modResXml.GetEntry(actiondata.ResXml, "ChangeDate", Now))
                    creationdate = CDate(PWUtil.modResXml.GetEntry(actiondata.ResXml, "CreationDate", Now))
                    dtmcomment = CStr(PWUtil.modResXml.GetEntry(actiondata.ResXml, "Comment", ""))

                    parameters = .Parameter
                    For Each [object] In actiondata.ResXml
                        If Left([object].Key, Len("ParData")) = "ParData" Then
                            found = False
                            parname = Mid([object].Key, Len("ParData") + 1)
                            For Each parameter In parameters
                                If parname = parameter.name Then
                                    parameter.value = [object].Value
                                    found = True
                                    Exit For
                                End If
                            Next
                            If Not found Then
                                parameters.Add(parname, [object].Value)
                            End If
                        End If
                    Next
                Else
                    changedate = Now()
                    creationdate = Now()
                    dtmcomment = ""
                End If
                ' Assigning Parameter to itself sends the merged collection through the property
                ' setter.
                .Parameter = .Parameter
                .Language = MainLanguage.SelectedLCID And &HFF
                ' Not binds tighter than And, so this reads as addchild and a parent DTM exists.
                If addchild And Not parentdtm Is Nothing Then
                    parentdtm.ChildDTMs.Add(configdtm)
                End If
                ' For nodes with a class name, errors from this point onward propagate to the
                ' caller instead of reaching errh.
                On Error GoTo 0
            End With
        End If

        ' Same pattern as in CreateNodeFromBlob: the event sink is detached while the project node
        ' is constructed.
        configdtm.DTMEvent = Nothing
        projectnode = New clsProjectNode(configdtm, actiondata.CatalogueNode, actiondata.ParentNode, idstr, changedate, creationdate, dtmcomment)
        configdtm.DTMEvent = PWIDLEvent

        If Not parenttopology Is Nothing Then
            parenttopology.OnAddChild(projectnode)
        End If

        For i = 1 To callbackcol.Count
            eventsrc = callbackcol.Item(i)
            eventsrc.OnCreateNode(projectnode)
        Next i

        ' interconnect as the new node knows all dtms.
        If idstr = "" Then
            LoadNewChildDtms(projectnode)
        End If

        ' we need only remove the parent's unused dtms,
        ' given node has still no child
        If Not actiondata.ParentNode Is Nothing Then
            RemoveUnusedDtms(actiondata.ParentNode)
        End If

        PWBO.SelectedProjectNode = projectnode
        CreateNode = True
        Exit Function
errh:
        ' Same classification as in CreateNodeFromBlob. Resume Next for 445 and 13 continues right
        ' after the failing statement, and otherwise False is returned.
        retval = Err.Number
        ' if the node is a dummydtm then an information about a second
        ' added dummy node which shows the same address has been initiated within PWIL_DEVICE
        ' NOTE: linkproject shows their dtms as connected; if such a device is connected than
        ' a device protocol error will appear
        If (retval <> 445) And (retval <> 13) And (Err.Number <> -2147217404) Then
            PWBOError.Add(PWDO, Trim(Str(Err.Number)) & " - " & Err.Description)
            For i = 1 To callbackcol.Count
                eventsrc = callbackcol.Item(i)
                eventsrc.OnCreateNode(Nothing)
            Next i
        ElseIf Err.Number = -2147217404 Then
            ' means no additional frontends found
            For i = 1 To callbackcol.Count
                eventsrc = callbackcol.Item(i)
                eventsrc.OnCreateNode(Nothing)
            Next i
        Else
            Resume Next
        End If
        CreateNode = False
    End Function


    ' deletes a node (possibly recursively)
    Private Shared Function DeleteNode(ByVal action As clsAction, ByVal actiondata As clsActionData) As Boolean

        Dim tmpdeleteaction As clsActionData
        Dim callbackcol As PWUtil.clsCollection
        Dim eventsrc As PWID.IPACTwareDeviceEvents
        Dim projectnode As PWID.IPACTwareProjectNode
        Dim projectnodes As PWID.IPACTwareProjectNodeCollection
        Dim value As Boolean
        Dim configdtm, parentdtm As PACTwareConfigDTM
        Dim errstrg As String
        Dim errnr As Long
        Dim SourceOfError As String
        Dim escapeSuccess, deleteSuccess As Boolean
        Dim i As Long
        Dim parenttopology As PWID.IPACTwareProjectNodeTopology
        Dim node As PWID.IPACTwareProjectNode

        ' Returns escapeSuccess. That is False when the parent topology refuses removal, or when
        ' RemoveChild raised any error other than 445 or 13; in those cases no Escape, topology
        ' update, termination or callback happens.
        DeleteNode = False
        escapeSuccess = False

        ' node is parent node, now collect its childs and delete them first then delete the node
        ' get all childs and add them to the collection of delete actions
        node = actiondata.ProjectNode
        parenttopology = Nothing
        On Error Resume Next
        ' Only the first parent is used. A root node, or a parent that is not a topology, leaves
        ' parenttopology as Nothing and parentdtm unset.
        parenttopology = node.Parents.Item(1)
        On Error GoTo 0
        If Not parenttopology Is Nothing Then
            If Not parenttopology.RemoveChildValid(node) Then Exit Function
            parentdtm = CType(parenttopology, clsProjectNode).Dtm
        End If
        configdtm = node.ObjectPointer
        ' The node's windows are closed before its DTM is detached from anything.
        CType(node, clsProjectNode).CloseNodeWindows()

        If Not parentdtm Is Nothing Then
            On Error Resume Next

            ' deleting connected dtms would result in medarbeiter error within child dtm dll
            ' of FDT & CommDTM
            escapeSuccess = True

            ' Errors are captured into errnr rather than jumping. No error leads to the final
            ' Else, 445 or 13 lead to manual cleanup, and any other code aborts the delete. In
            ' both non-aborting branches deleteSuccess ends True whatever RemoveChild returned.
            deleteSuccess = parentdtm.RemoveChild(configdtm)
            With Err
                errnr = .Number
                errstrg = .Description
                SourceOfError = .Source
            End With
            On Error GoTo 0
            If (errnr <> 0) And (errnr <> 445) And (errnr <> 13) Then
                ' Error -2147217404 depends on idl
                ' This session: only RemoveChild did not work..., did not work
                ' if child dtm were executed in a different thread/apartment than
                ' main dtm -> error -2147011102
                ' Right now: child deletion is not recognized by interfaces (child
                ' dtm are not removed from collection and removeChild throws error.
                escapeSuccess = False
            ElseIf (errnr = 445) Or (errnr = 13) Then
                ' deleted by parent
                ' NOTE 05.07.07: Removing all DeleteAction Processes from collection would sound straight, however we assume that a vb dummy node cannot have child nodes, so we just remove what we found: a leaf
                For i = configdtm.ChildDTMs.Count To 1 Step -1
                    configdtm.ChildDTMs.Remove(i)
                Next

                projectnodes = node.Childs
                ' The node's Childs are 1-based and walked from the end. Each child is deleted through a
                ' nested DeleteNode, which removes its own children first.
                For i = projectnodes.Count To 1 Step -1
                    projectnode = projectnodes.Item(i)
                    tmpdeleteaction = New clsActionData(clsActionData.PWIDL_ACTION_ITEM.ID_DELETE_NODE, Nothing, Nothing, Nothing, projectnode, "", Nothing)
                    Call DeleteNode(action, tmpdeleteaction)
                Next
                ' The parent's list is cleaned by object reference once all the children are gone.
                parentdtm.ChildDTMs.Remove(configdtm)
                escapeSuccess = True
                deleteSuccess = True
            Else
                escapeSuccess = True
                deleteSuccess = True
            End If
        Else
            ' A node without a parent DTM goes straight to the cleanup below.
            escapeSuccess = True
            deleteSuccess = True
        End If

        If escapeSuccess Then
            If deleteSuccess Then
                ' if the call Escape is the last call, then its allowd to cause an error
                On Error Resume Next
                ' it cannot be problem if the dtm does not recognize the function 'Escape'
                configdtm.Escape(configdtm, "PACTWARE_DELETE_DTM", 0)
                On Error GoTo 0
            End If
            If Not parenttopology Is Nothing Then
                parenttopology.OnRemoveChild(node)
                ' When the deleted node's catalogue object supports the import/export use case,
                ' the parent's child nodes are re-synced with its DTM's ChildDTMs after removal.
                If node.CatalogueObject.UseCaseSupported(PWID.PACTwareEnumDeviceUseCase.PACTwareEnumDeviceUseCaseImportExportDevDat) Then
                    UpdateChildDtms(parenttopology)
                End If
            End If
            ' Order of steps: terminate the node, register the DTM with PWDO's garbage list,
            ' release the COM object, then send OnDeleteNode with the already terminated node.
            CType(node, clsProjectNode).Terminate()
            CType(PWDO, clsPWDO).AddObjGarbagePtr(configdtm)
            ReleaseComDtm(configdtm)
            configdtm = Nothing
            callbackcol = CType(PWDO, clsPWDO).CallbackCol
            For i = 1 To callbackcol.Count
                eventsrc = callbackcol.Item(i)
                eventsrc.OnDeleteNode(node)
            Next i
        End If

        DeleteNode = escapeSuccess

    End Function

    ''' <summary>
    ''' Collects the node's child nodes keyed by descriptor id and crosses off each one whose DTM is
    ''' COM-equal to an entry of the node DTM's ChildDTMs. Every node left over is disconnected and
    ''' removed from the project. For example, with children A, B and C and ChildDTMs holding only
    ''' the DTMs of A and C, B is removed.
    ''' </summary>
    Friend Shared Sub RemoveUnusedDtms(ByVal projnode As clsProjectNode)
        Dim childdtms As PACTwareConfigDTMs
        ' dtms which build in-between children. These dtms can be deleted.
        Dim otherdtms As New PWUtil.clsCollection
        Dim configdtm As PACTwareConfigDTM
        Dim childdtm As PACTwareConfigDTM
        Dim childnodes As PWID.IPACTwareProjectNodeCollection
        Dim id As Integer
        Dim idstr As String
        Dim i, j As Integer

        childnodes = CType(projnode, PWID.IPACTwareProjectNode).Childs

        ' delete all nodes which exist within gui but not within dtm
        ' find out dtms which are childs of a child but not direct child itself...
        For id = 1 To childnodes.Count
            otherdtms.Add(childnodes.Item(id), CType(childnodes.Item(id), PWID.IPACTwareDescriptor).id)
        Next id
        childnodes = Nothing

        childdtms = projnode.Dtm.ChildDTMs
        For Each configdtm In childdtms
            For i = 1 To otherdtms.Count
                ' Children that are not clsProjectNode take their DTM from the node's DummyDtmCol,
                ' looked up by the child's id.
                If TypeOf otherdtms.Item(i) Is clsProjectNode Then
                    childdtm = CType(otherdtms.Item(i), clsProjectNode).Dtm
                Else
                    childdtm = CType(projnode.DummyDtmCol.Item(CType(otherdtms.Item(i), PWID.IPACTwareDescriptor).id), PACTwareConfigDTM)
                End If
                If Not childdtm Is Nothing Then
                    If IsCOMEqual(childdtm, configdtm) Then
                        ' Exit For right after Remove stops the loop before the shifted indices
                        ' could skip an entry, and ends the search for this DTM at its first
                        ' match.
                        otherdtms.Remove(i)
                        Exit For
                    End If
                End If
            Next i
        Next configdtm

        ' all children dtms have already been added. each modificiation
        ' would cause an event which again calls 'create node'
        For i = 1 To otherdtms.Count
            idstr = CType(otherdtms.Item(i), PWID.IPACTwareDescriptor).id
            ' Each node is disconnected before removal, and every removal call gets a freshly
            ' generated GUID.
            PWBO.Project.DisconnectNode(idstr)
            PWBO.Project.RemoveProjectNode(idstr, PWUtil.clsGuid.GetGuid)
        Next i
    End Sub

    ' same, but only adds
    Friend Shared Sub LoadNewChildDtms(ByVal projnode As clsProjectNode)
        Dim id As Long
        Dim nicname As String
        Dim callbackcol As PWUtil.clsCollection
        Dim cataloguenodeobject As PWID.IPACTwareCatalogueNode
        Dim cataloguenode As clsCatalogueNode
        Dim eventsrc As PWID.IPACTwareDeviceEvents
        Dim eventsrc2 As PWID.IPACTwareProjectNodeEvents
        Dim configdtm As PACTwareConfigDTM
        Dim child As clsProjectNode
        Dim parenttopology As PWID.IPACTwareProjectNodeTopology = projnode

        For Each configdtm In projnode.Dtm.ChildDTMs

            nicname = configdtm.LoadResString(201)
            For id = 1 To PWBO.Catalogue.Count()
                cataloguenodeobject = PWBO.Catalogue.Item(id)
                If TypeOf cataloguenodeobject Is clsCatalogueNode Then
                    cataloguenode = cataloguenodeobject
                    ' On a match Exit For keeps this catalogue node; otherwise it is reset, so a
                    ' non-matching entry is not used.
                    If cataloguenode.Nicname = nicname Then
                        Exit For
                    End If
                    cataloguenode = Nothing
                End If
            Next

            If Not cataloguenode Is Nothing Then
                child = New clsProjectNode(configdtm, cataloguenode, projnode, "", Now, Now, "")

                ' The event sink is attached after the node is built, as in the create paths.
                configdtm.DTMEvent = PWIDLEvent
                parenttopology.OnAddChild(child)
                callbackcol = CType(PWDO, clsPWDO).CallbackCol
                For id = 1 To callbackcol.Count
                    eventsrc = callbackcol.Item(id)
                    eventsrc.OnCreateNode(child)
                Next id

                child.SetChangeFlag(True)
                ' Connected DTMs are reported online only to the new child's callback collection,
                ' not to the PWDO callbacks.
                If configdtm.Connected Then
                    callbackcol = child.CallbackCol
                    For id = 1 To callbackcol.Count
                        eventsrc2 = callbackcol.Item(id)
                        eventsrc2.OnOnlineState(child, PWID.PACTwareEnumNodeOnlineState.PACTwareEnumNodeOnlineStateOnlineConnected)
                    Next
                End If
            End If

        Next configdtm

    End Sub

    ''' <summary>
    ''' Adds nodes only for child DTMs that no existing clsProjectNode child holds, judged by COM
    ''' identity. A DTM whose resource string 201 raises or is empty, or whose name matches no
    ''' catalogue entry, is skipped. Unlike LoadNewChildDtms, it sets no change flag, event sink or
    ''' online state.
    ''' </summary>
    Friend Shared Sub UpdateChildDtms(ByVal projnode As clsProjectNode)
        Dim found As Boolean
        Dim id As Long
        Dim nicname As String
        Dim callbackcol As PWUtil.clsCollection
        Dim cataloguenodeobject As PWID.IPACTwareCatalogueNode
        Dim cataloguenode As clsCatalogueNode
        Dim eventsrc As PWID.IPACTwareDeviceEvents
        Dim configdtm As PACTwareConfigDTM
        Dim currentChildnode As clsProjectNode
        Dim child As clsProjectNode
        Dim parenttopology As PWID.IPACTwareProjectNodeTopology = projnode
        Dim parentNode As PWID.IPACTwareProjectNode = projnode

        For Each configdtm In projnode.Dtm.ChildDTMs

            found = False
            For id = 1 To parentNode.Childs.Count
                If TypeOf parentNode.Childs.Item(id) Is clsProjectNode Then
                    currentChildnode = parentNode.Childs.Item(id)
                    If IsCOMEqual(currentChildnode.Dtm, configdtm) Then
                        found = True
                        Exit For
                    End If
                End If
            Next

            If Not found Then
                Try
                    nicname = configdtm.LoadResString(201)
                Catch
                    nicname = ""
                End Try
                If nicname <> "" Then
                    For id = 1 To PWBO.Catalogue.Count
                        cataloguenodeobject = PWBO.Catalogue.Item(id)
                        If TypeOf cataloguenodeobject Is clsCatalogueNode Then
                            cataloguenode = cataloguenodeobject
                            If cataloguenode.Nicname = nicname Then
                                Exit For
                            End If
                            cataloguenode = Nothing
                        End If
                    Next
                Else
                    cataloguenode = Nothing
                End If
                If Not cataloguenode Is Nothing Then
                    child = New clsProjectNode(configdtm, cataloguenode, projnode, "", Now, Now, "")
                    parenttopology.OnAddChild(child)
                    callbackcol = CType(PWDO, clsPWDO).CallbackCol
                    For id = 1 To callbackcol.Count
                        eventsrc = callbackcol.Item(id)
                        eventsrc.OnCreateNode(child)
                    Next id
                End If
            End If

        Next configdtm

    End Sub

    ''' <summary>
    ''' Creates the empty queue; AddAction adds to m_ActionCol without checking for Nothing, so it
    ''' relies on this.
    ''' </summary>
    Public Sub New()
        m_ActionCol = New Collection
    End Sub

End Class
