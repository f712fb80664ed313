Imports WelraTo

''' <summary>
''' The callback object that every device driver gets as DTMEvent (global PWIDLEvent). It finds
''' the project node of the reporting driver and passes on changes and log texts.
''' </summary>
Public Class clsPACTwareEvent
    Implements QuaneVelEvent

    ''' <summary>
    ''' The project node that holds the driver, or Nothing.
    ''' </summary>
    Private Function FindNode(ByVal dtm As PACTwareConfigDTM) As clsProjectNode
        Dim nodeRet As clsProjectNode = Nothing
        Dim lngPos As Integer
        Dim projcol As IPACTwareProjectNodeCollection
        Try
            TraceIn()
            ' Searches the project's whole node collection, 1-based, not only the children of one
            ' node.
            projcol = PWBO.Project.Collection
            For lngPos = 1 To projcol.Count
                ' The TypeOf test comes first because the CType below would throw on a node of
                ' another class; such nodes are skipped.
                If TypeOf projcol.Item(lngPos) Is clsProjectNode Then
                    ' The first node whose driver IsCOMEqual reports equal to dtm is taken, and
                    ' Exit For ends the scan there.
                    If IsCOMEqual(CType(projcol.Item(lngPos), clsProjectNode).Dtm, dtm) Then
                        nodeRet = CType(projcol.Item(lngPos), clsProjectNode)
                        Exit For
                    End If
                End If
            Next
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        ' Stays Nothing when no node matches or when the search throws.
        Return nodeRet
    End Function

    ''' <summary>
    ''' The driver's parameters have changed: the node counts as changed.
    ''' </summary>
    Public Sub Change(ByVal dtm As PACTwareConfigDTM) Implements _QuaneVelEvent.Change
        Dim node As clsProjectNode
        Try
            TraceIn()
            node = FindNode(dtm)
            ' A driver that no node holds is ignored. SetChangeFlag also stamps the change date
            ' and tells the node's sinks.
            If Not node Is Nothing Then
                node.SetChangeFlag(True)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only traced; a busy report changes no state here.
    ''' </summary>
    Public Sub Busy(ByVal dtm As PACTwareConfigDTM) Implements _QuaneVelEvent.Busy
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Function StateChanged(ByVal dtm As PACTwareConfigDTM, ByVal newstate As Integer) As Integer Implements _QuaneVelEvent.StateChanged
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        ' The driver gets 0 in every case, also after an exception.
        Return 0
    End Function

    Public Function ConnectRequest(ByVal dtm As PACTwareConfigDTM) As Boolean Implements _QuaneVelEvent.ConnectRequest
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        ' Every connect request is answered with False.
        Return False
    End Function

    ''' <summary>
    ''' The driver's log texts go to the kernel's log, errors as LOG_ERROR.
    ''' </summary>
    Public Sub Protocoll(ByVal dtm As PACTwareConfigDTM, ByVal typ As Integer, ByVal data As String) Implements _QuaneVelEvent.Protocoll
        Try
            TraceIn()
            ' Only these two ids count as errors; any other typ, known or not, is logged as
            ' LOG_INFO. The dtm argument is not used, so the entry is logged under the device
            ' object PWDO and not under a node.
            If typ = ProtocollID.PW_DTM_ERROR Or typ = ProtocollID.PW_COMM_ERROR Then
                ' If PWBOLog is Nothing this call throws, and ShowExeption reports the exception
                ' instead of the driver's text.
                PWBOLog.Add(PWDO, PACTwareEnumLogTyp.LOG_ERROR, data)
            Else
                PWBOLog.Add(PWDO, PACTwareEnumLogTyp.LOG_INFO, data)
            End If
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ShowWindow, RemoveWindow and IsWindowLoaded only trace and answer False, so no window of the
    ''' driver is ever reported as shown, removed or loaded.
    ''' </summary>
    Public Function ShowWindow(ByVal dtm As PACTwareConfigDTM, ByVal typid As Object) As Boolean Implements _QuaneVelEvent.ShowWindow
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return False
    End Function

    Public Function RemoveWindow(ByVal dtm As PACTwareConfigDTM, ByVal typid As Object) As Boolean Implements _QuaneVelEvent.RemoveWindow
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return False
    End Function

    Public Function IsWindowLoaded(ByVal dtm As PACTwareConfigDTM, ByVal typid As Object) As Boolean Implements _QuaneVelEvent.IsWindowLoaded
        Try
            TraceIn()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return False
    End Function

End Class
