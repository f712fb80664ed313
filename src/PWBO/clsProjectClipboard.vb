''' <summary>
''' Holds one copied tree of project nodes as a clipboard, behind the same project interfaces as a
''' real project. AddProjectNode(node) empties the collection first and tells every registered event
''' sink about each removal. It then wraps the given node and all of its descendants in clipboard
''' nodes, telling the sinks about each addition. Finally it points the global selected clipboard
''' node at the first entry. Event sinks are kept in m_CallbackCol, keyed by their descriptor Id.
''' Many other interface members only trace entry and exit and return a fixed value.
''' </summary>
Public Class clsProjectClipboard
    Inherits PWUtil.clsPWBase
    Implements PWID.IPACTwareProject, PWID.IPACTwareProjectInt


#Region "Dimensions"
    Private m_ProjectCollectionInt As clsProjectNodeCollection
    ''' <summary>
    ''' Same object as m_ProjectCollectionInt, set in New; this interface view is used for Count and
    ''' Item lookups, while Add and Remove go through the concrete field.
    ''' </summary>
    Private m_ProjectCollection As PWID.IPACTwareProjectNodeCollection
    Private m_ProjectName As String
    ''' <summary>
    ''' Keyed by each sink's descriptor Id; AddEventSink treats a False return or an exception from
    ''' Add as a sink already registered under that Id.
    ''' </summary>
    Private m_CallbackCol As New PWUtil.clsCollection
#End Region


#Region "Private Methods"
    ''' <summary>
    ''' Returns True when a catalogue node may sit under parentnod. With no parent, only a node that
    ''' requires no protocols qualifies. With a parent, at least one required protocol Id must match
    ''' one of the parent's supported protocol Ids; e.g. required {A} and supported {B, A} gives
    ''' True when ix reaches 2. A node that requires no protocols gives False when a parent is
    ''' given, because the inner loop never runs.
    ''' </summary>
    Private Function IsValidParent(ByVal catalognod As PWID.IPACTwareCatalogueNode, ByVal parentnod As PWID.IPACTwareProjectNode)
        Dim res As Boolean = False
        Dim protcolrequ As PWID.IPACTwareProtocolCollection = Nothing
        Dim protcolsupp As PWID.IPACTwareProtocolCollection = Nothing

        If parentnod Is Nothing Then
            res = (catalognod.RequiredProtocols.Count = 0)
        Else
            protcolrequ = catalognod.RequiredProtocols
            protcolsupp = parentnod.CatalogueObject.SupportedProtocols

            res = False
            For ix As Long = 1 To protcolsupp.Count
                For n As Long = 1 To protcolrequ.Count
                    If protcolsupp.Item(ix).Id = protcolrequ.Item(n).Id Then
                        res = True
                        Exit For
                    End If
                Next
                ' The inner Exit For leaves only the inner loop, so this stops the outer scan at
                ' the first match.
                If res Then Exit For
            Next
        End If
        Return res
    End Function

    ''' <summary>
    ''' Wraps node under clipparent, adds the wrapper, notifies each sink, then recurses into the
    ''' children with the new wrapper as their parent. Every parent therefore goes into the
    ''' collection before its descendants.
    ''' </summary>
    Private Sub AddClipboardNode(ByVal node As PWID.IPACTwareProjectNode, ByVal clipparent As PWID.IPACTwareProjectNode)

        Dim callback As PWID.IPACTwareProjectEvents
        Dim nod As clsProjectNodeClipboard
        Dim i As Integer

        nod = New clsProjectNodeClipboard(node, clipparent)
        ' The wrapper is added before the sinks are notified, so a sink that looks up the Id
        ' through GetProjectNode during the callback can find it.
        m_ProjectCollectionInt.Add(nod)

        For i = 1 To m_CallbackCol.Count
            callback = CType(m_CallbackCol.Item(i), PWID.IPACTwareProjectEvents)
            ' The reported Id is that of the new clipboard wrapper, not of the source node; the
            ' first argument comes from PWUtil.clsGuid.GetGuid.
            callback.OnAddProjectNode(PWUtil.clsGuid.GetGuid, CType(nod, PWID.IPACTwareDescriptor).Id)
        Next

        For i = 1 To node.Childs.Count
            AddClipboardNode(node.Childs.Item(i), nod)
        Next
    End Sub
#End Region

#Region "IPACTwareProjectEvents"
    ''' <summary>
    ''' Returns True when the sink was registered.
    ''' </summary>
    Public Function AddEventSink(ByVal sink As PWID.IPACTwareProjectEvents) As Boolean Implements PWID.IPACTwareProject.AddEventSink
        Dim res As Boolean = True
        Dim desc As PWID.IPACTwareDescriptor

        Try
            modDebug.TraceIn()

            ' The sink must also implement IPACTwareDescriptor, since its Id is the collection
            ' key.
            desc = CType(sink, PWID.IPACTwareDescriptor)

            Try
                res = m_CallbackCol.Add(sink, desc.Id)
            Catch ex As System.Exception
                res = False
            End Try

            If Not res Then
                modDebug.ShowData(modDebug.TraceLevels.dbWarning, "Eventsink already defined! (" & desc.Id & ")")
            End If

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Unregisters a sink by its descriptor Id.
    ''' </summary>
    Public Function RemoveEventSink(ByVal sink As PWID.IPACTwareProjectEvents) As Boolean Implements PWID.IPACTwareProject.RemoveEventSink
        Dim res As Boolean = True
        Dim desc As PWID.IPACTwareDescriptor

        Try
            modDebug.TraceIn()

            desc = CType(sink, PWID.IPACTwareDescriptor)

            Try
                ' Removing an Id that is not registered throws; the exception is swallowed here.
                m_CallbackCol.Remove(desc.Id)
                res = True
            Catch ex As System.Exception
            End Try

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try

        Return res
    End Function
#End Region
#Region "IPACTwareProjectInt"

    ''' <summary>
    ''' Only traces and returns True; none of the ids are used.
    ''' </summary>
    Public Function AddProjectNode(ByVal parentid As String, ByVal clipboardid As String, ByVal catalogueid As String, ByVal refid As String) As Boolean Implements PWID.IPACTwareProjectInt.AddProjectNode
        Dim res As Boolean = True
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    Public ReadOnly Property Collection() As PWID.IPACTwareProjectNodeCollection Implements PWID.IPACTwareProjectInt.Collection
        Get
            ' Exposes the clipboard entries as filled by AddProjectNode(node).
            Return m_ProjectCollection
        End Get
    End Property

    ''' <summary>
    ''' Only traces and returns False.
    ''' </summary>
    Public Function ConnectNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProjectInt.ConnectNode
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    Public Function DisconnectNode(ByVal id As String) As Boolean Implements PWID.IPACTwareProjectInt.DisconnectNode
        Dim res As Boolean = True
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Always reports no changes.
    ''' </summary>
    Public ReadOnly Property Changed() As Boolean Implements PWID.IPACTwareProjectInt.Changed
        Get
            Return False
        End Get
    End Property

    Public Function DownloadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProjectInt.DownloadNode
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Looks the node up by id; an unknown id throws inside the inner Try, so the caller gets
    ''' Nothing.
    ''' </summary>
    Public Function GetProjectNode(ByVal id As String) As PWID.IPACTwareProjectNode Implements PWID.IPACTwareProjectInt.GetProjectNode
        Dim res As PWID.IPACTwareProjectNode = Nothing

        Try
            modDebug.TraceIn()

            Try
                res = m_ProjectCollection.Item(id)
            Catch ex As System.Exception
            End Try

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Only traces and returns Nothing, whatever the tag.
    ''' </summary>
    Public Function GetProjectNodeByTag(ByVal Tagname As String) As PWID.IPACTwareProjectNode Implements PWID.IPACTwareProjectInt.GetProjectNodeByTag
        Dim res As PWID.IPACTwareProjectNode = Nothing
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Only traces and returns False; UnLockProject returns True.
    ''' </summary>
    Public Function LockProject() As Boolean Implements PWID.IPACTwareProjectInt.LockProject
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Fixed name marking this project as the clipboard.
    ''' </summary>
    Public ReadOnly Property Name() As String Implements PWID.IPACTwareProjectInt.Name
        Get
            Return "<CLIPBOARD>"
        End Get
    End Property

    ''' <summary>
    ''' Only traces; nothing is released.
    ''' </summary>
    Public Sub ReleaseProjectNode(ByVal id As String) Implements PWID.IPACTwareProjectInt.ReleaseProjectNode
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only traces and returns True; nothing is removed.
    ''' </summary>
    Public Function RemoveProjectNode(ByVal id As String, ByVal refid As String) As Boolean Implements PWID.IPACTwareProjectInt.RemoveProjectNode
        Dim res As Boolean = True
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    Public Function UnLockProject() As Boolean Implements PWID.IPACTwareProjectInt.UnLockProject
        Dim res As Boolean = True
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Only traces and returns False.
    ''' </summary>
    Public Function UploadNode(ByVal id As String, ByVal childsflag As Boolean) As Boolean Implements PWID.IPACTwareProjectInt.UploadNode
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Only traces and returns False; nothing is moved.
    ''' </summary>
    Public Function MoveProjectNode(ByVal id As String, ByVal newparentid As String) As Boolean Implements PWID.IPACTwareProjectInt.MoveProjectNode
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Only traces and returns False.
    ''' </summary>
    Public Function SaveProjectNode(ByVal id As String) As Boolean Implements PWID.IPACTwareProjectInt.SaveProjectNode
        Dim res As Boolean = False
        Try
            modDebug.TraceIn()

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Replaces the whole clipboard content with a copy of node and its subtree. Passing Nothing
    ''' just empties it. Returns True unless an exception escapes.
    ''' </summary>
    Public Function AddProjectNode(ByVal node As PWID.IPACTwareProjectNode) As Boolean Implements PWID.IPACTwareProjectInt.AddProjectNode
        Dim res As Boolean = False
        Dim callback As PWID.IPACTwareProjectEvents
        Dim i As Integer
        Dim ix As Integer

        Try
            modDebug.TraceIn()

            ' Runs backwards so that removing entry ix does not shift the entries still to be
            ' visited; with Count 3 it removes 3, then 2, then 1.
            For ix = m_ProjectCollection.Count To 1 Step -1
                For i = 1 To m_CallbackCol.Count
                    callback = CType(m_CallbackCol.Item(i), PWID.IPACTwareProjectEvents)
                    ' Sinks hear of each removal while the node can still be read from the
                    ' collection.
                    callback.OnRemoveProjectNode(PWUtil.clsGuid.GetGuid, CType(m_ProjectCollection.Item(ix), PWID.IPACTwareDescriptor).Id)
                Next
                m_ProjectCollectionInt.Remove(m_ProjectCollection.Item(ix))
            Next

            If Not node Is Nothing Then
                AddClipboardNode(node, Nothing)
            End If
            ' Selection follows the content: the first entry when something was copied, otherwise
            ' Nothing.
            If m_ProjectCollection.Count > 0 Then
                modGlobalVariables.PWBO.SelectedClipboardNode = m_ProjectCollection.Item(1)
            Else
                modGlobalVariables.PWBO.SelectedClipboardNode = Nothing
            End If
            res = True

            modDebug.TraceOut()
        Catch ex As System.Exception
            modDebug.ShowExeption(ex)
        End Try

        Return res
    End Function
#End Region
#Region "Creator/Destructor"
    ''' <summary>
    ''' Both collection fields refer to the same object, so additions and removals through
    ''' m_ProjectCollectionInt show up in m_ProjectCollection and Collection.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_ProjectCollectionInt = New clsProjectNodeCollection
        m_ProjectCollection = m_ProjectCollectionInt
    End Sub
#End Region


End Class
