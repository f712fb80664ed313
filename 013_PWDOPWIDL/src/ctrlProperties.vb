''' <summary>
''' Der treiberspezifische Eintrag des Gerätemenüs (UT_CONTROL_DTM_SPECIFIC): die Werte des
''' Treibers wie in ctrlParameter, nur zum Lesen.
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
