''' <summary>
''' The driver-specific entry of the device menu (UT_CONTROL_DTM_SPECIFIC): the driver's values
''' as in ctrlParameter, read only.
''' </summary>
Public Class ctrlProperties
    Inherits ctrlParameter

    Public Sub New()
        MyBase.New()
        Try
            TraceIn()
            m_Grid.ReadOnly = True
            TraceOut(Nothing)
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
