''' <summary>
''' Info über das Add-in: name, version and company of the source add-in; "Schließen" closes the
''' window, and the host then calls Unload.
''' </summary>
Public Class ctrlAbout
    Inherits ctrlPWBase

    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents
    Private lblInfo As New Label
    Private WithEvents btClose As New Button

    Public Sub New()
        MyBase.New()
        Me.Name = "ctrlAbout"
        Me.Size = New Size(300, 120)
        lblInfo.SetBounds(12, 12, 276, 64)
        btClose.SetBounds(213, 85, 75, 23)
        Me.Controls.AddRange(New Control() {lblInfo, btClose})
    End Sub

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Dim blnRet As Boolean = False
        Dim info As IPACTwareInfomation
        Dim lang As clsLanguage
        Try
            TraceIn()
            m_PWEvent = eventsink
            m_PWWindow = CType(eventsink, IPACTwareWindow)
            info = CType(srcobj, IPACTwareInfomation)
            lang = CType(srcobj, clsAddin).MainLanguage
            m_PWWindow.Caption = info.Name
            lblInfo.Text = info.Name & vbCrLf & lang.GetString(Me.Name, "Version", "Version") & " " & info.version & vbCrLf & info.Company
            btClose.Text = lang.GetString(Me.Name, "btClose", "&Schließen")
            blnRet = True
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Try
            TraceIn()
            m_PWEvent.OnUnload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return True
    End Function

    Private Sub btClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btClose.Click
        Try
            TraceIn()
            m_PWWindow.Unload()
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub
End Class
