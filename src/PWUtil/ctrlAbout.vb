Imports PWID

''' <summary>
''' Names an object for PUITAbout, from its IPACTwareInfomation: name, version and company; OK
''' closes the window. Add-ins and catalogue nodes answer "ctrlAbout" for it.
''' </summary>
Public Class ctrlAbout
    Inherits ctrlPWBase

    ''' <summary>
    ''' Refers to the same object as m_PWEvent, cast to the window interface; it is used to set the
    ''' caption and to close the window.
    ''' </summary>
    Private m_PWWindow As IPACTwareWindow
    Private m_PWEvent As IPACTwareControlEvents
    Private lblInfo As New Label
    Private WithEvents btOK As New Button

    Public Sub New()
        MyBase.New()
        lblInfo.Dock = DockStyle.Fill
        btOK.Text = "&OK"
        btOK.Dock = DockStyle.Bottom
        Me.Controls.Add(lblInfo)
        Me.Controls.Add(btOK)
        Me.Size = New Size(300, 100)
    End Sub

    Public Overrides Function IPACTwareControl_Initialise(ByVal eventsink As IPACTwareControlEvents, ByVal srcobj As IPACTwareDescriptor, ByVal typ As PACTwareEnumUserinterfaceType, ByVal typinfo As String) As Boolean
        Dim blnRet As Boolean = False
        Dim poInfo As IPACTwareInfomation
        Try
            Call TraceIn()
            m_PWEvent = eventsink
            ' The cast throws if the event sink is not a window; the Catch then reports the error
            ' and Initialise returns False.
            m_PWWindow = CType(eventsink, IPACTwareWindow)
            ' srcobj must also carry information; the name, version and company shown in the label
            ' all come from it.
            poInfo = CType(srcobj, IPACTwareInfomation)
            m_PWWindow.Caption = poInfo.Name
            lblInfo.Text = poInfo.Name & vbCrLf & "Version " & poInfo.version & vbCrLf & poInfo.Company
            blnRet = True
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return blnRet
    End Function

    Public Overrides Function IPACTwareControl_Unload() As Boolean
        Try
            Call TraceIn()
            ' Notifies the host before the references are dropped; Unload returns True even if
            ' this call throws.
            m_PWEvent.OnUnload()
            m_PWEvent = Nothing
            m_PWWindow = Nothing
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
        Return True
    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Try
            Call TraceIn()
            ' OK closes nothing itself; it asks the host window to unload.
            m_PWWindow.Unload()
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
End Class
