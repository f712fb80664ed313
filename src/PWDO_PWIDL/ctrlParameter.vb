''' <summary>
''' The parameter window of a device node: it lists its driver's parameters (name, value).
''' A changed value goes back to the driver and marks the node as changed. The node is the
''' kernel's project node selected when the window opens (SelectedProjectNode).
''' </summary>
Public Class ctrlParameter
    Inherits ctrlPWBase

    Protected WithEvents m_Grid As New DataGridView
    Private m_Node As clsProjectNode
    Private m_EventSink As IPACTwareControlEvents

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Dim blnRet As Boolean = False
        Try
            TraceIn()
            m_EventSink = eventsink
            m_Node = CType(PWBO.SelectedProjectNode, clsProjectNode)
            m_Node.AddWindow(CType(eventsink, IPACTwareWindow))
            CType(eventsink, IPACTwareWindow).Caption = m_Node.Caption
            For Each par As WelraTo.PACTwareParameter In m_Node.Dtm.Parameter
                m_Grid.Rows.Add(par.name, par.value)
            Next
            blnRet = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Try
            TraceIn()
            m_Node.RemoveWindow(CType(m_EventSink, IPACTwareWindow))
            m_EventSink.OnUnload()
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The text entered is converted to the type of the old value and handed to the driver.
    ''' </summary>
    Private Sub m_Grid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles m_Grid.CellEndEdit
        Dim par As WelraTo.PACTwareParameter
        Try
            TraceIn()
            par = m_Node.Dtm.Parameter(m_Grid.Rows(e.RowIndex).Cells(0).Value)
            par.value = Convert.ChangeType(m_Grid.Rows(e.RowIndex).Cells(1).Value, par.value.GetType)
            m_Node.Dtm.Parameter = m_Node.Dtm.Parameter
            m_Node.SetChangeFlag(True)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Public Sub New()
        MyBase.New()
        Try
            TraceIn()
            m_Grid.Dock = DockStyle.Fill
            m_Grid.AllowUserToAddRows = False
            m_Grid.AllowUserToDeleteRows = False
            m_Grid.Columns.Add("Name", MainLanguage.GetString("ctrlParameter", "Name", "Name"))
            m_Grid.Columns.Add("Value", MainLanguage.GetString("ctrlParameter", "Value", "Wert"))
            m_Grid.Columns(0).ReadOnly = True
            Controls.Add(m_Grid)
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
