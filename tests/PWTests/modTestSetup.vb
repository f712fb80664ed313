<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the installer stand-in, run once for the test folder; the program started
''' as a user would start it; dialogs answered once they show.
''' </summary>
Public Module modTestSetup
    Public ReadOnly ProgramPath As String = AppDomain.CurrentDomain.BaseDirectory

    Sub New()
        PWSetup.modSetup.Install(ProgramPath)
    End Sub

    Public Function NewTempFolder() As String
        Dim strPath As String = IO.Path.Combine(IO.Path.GetTempPath, "pwtest-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(strPath)
        Return strPath
    End Function

    ''' <summary>
    ''' Starts the program and logs in; the main window is open when this returns, unless the
    ''' login failed.
    ''' </summary>
    Public Function StartProgram(Optional ByVal role As String = "Administrator", Optional ByVal password As String = PWSetup.modSetup.CADMINPASSWORD) As TestMain
        Dim main As New TestMain
        WhenShown(Of PWUA.ctrlUserLogin)(Sub(c) Login(c, role, password))
        main.Show()
        Return main
    End Function

    Public Sub Login(ByVal login As Control, ByVal role As String, ByVal password As String)
        Dim cmb As ComboBox = Find(Of ComboBox)(login, "cmbUser")
        cmb.SelectedIndex = cmb.FindStringExact(role)
        Find(Of TextBox)(login, "txtPassword").Text = password
        Click(login, "btOk")
    End Sub

    Public Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' Clicks the entry of the main window's menu with this caption (without its "&amp;").
    ''' </summary>
    Public Sub ClickMenu(ByVal main As Form, ByVal menu As String, ByVal entry As String)
        For Each top As ToolStripMenuItem In main.MainMenuStrip.Items
            If top.Text.Replace("&", "") = menu Then
                For Each item As ToolStripItem In top.DropDownItems
                    If item.Text.Replace("&", "") = entry Then
                        item.PerformClick()
                        Return
                    End If
                Next
            End If
        Next
        Throw New ArgumentException(menu & " > " & entry)
    End Sub

    Public Sub Click(ByVal parent As Control, ByVal name As String)
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    ''' <summary>
    ''' Runs action once a visible window holds a control of type T; a modal dialog's own message
    ''' loop runs it.
    ''' </summary>
    Public Sub WhenShown(Of T As Control)(ByVal action As Action(Of T))
        WhenShown(GetType(T).Name, Sub(c) action(CType(c, T)))
    End Sub

    ''' <summary>
    ''' As WhenShown(Of T), for a control or form whose class has this name.
    ''' </summary>
    Public Sub WhenShown(ByVal typeName As String, ByVal action As Action(Of Control))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms
                                     Dim ctl As Control = FindByTypeName(frm, typeName)
                                     If frm.Visible And Not ctl Is Nothing Then
                                         tmr.Stop()
                                         tmr.Dispose()
                                         action(ctl)
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    Private Function FindByTypeName(ByVal parent As Control, ByVal typeName As String) As Control
        If parent.GetType.Name = typeName Then Return parent
        For Each ctl As Control In parent.Controls
            Dim inner As Control = FindByTypeName(ctl, typeName)
            If Not inner Is Nothing Then Return inner
        Next
        Return Nothing
    End Function
End Module

''' <summary>
''' The main window with its message boxes recorded and answered: by the queued answers, else Yes
''' where the box asks, else OK. The save question on closing is answered with CloseAnswer.
''' </summary>
Public Class TestMain
    Inherits PWPO.frmMain

    Public Messages As New List(Of String)
    Public Answers As New Queue(Of PACTwareEnumMessageReturn)
    Public CloseAnswer As String = "Verwerfen"

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        Using tmr As Timer = Answering("ctrlChanged", Sub(c) AnswerChanged(c, CloseAnswer))
            MyBase.OnFormClosing(e)
        End Using
    End Sub

    Public Overrides Function ShowMessageBox(ByVal owner As Object, ByVal text As String, ByVal title As String, ByVal buttons As PACTwareEnumMessageTypes) As PACTwareEnumMessageReturn
        Messages.Add(text)
        If Answers.Count > 0 Then Return Answers.Dequeue()
        If (buttons And PACTwareEnumMessageTypes.YESNO) <> 0 Then Return PACTwareEnumMessageReturn.YES
        Return PACTwareEnumMessageReturn.OK
    End Function

    Public ReadOnly Property Kernel() As IPACTwareKernel
        Get
            Return PACTwareKernel()
        End Get
    End Property

    Public ReadOnly Property Action() As IPACTwareAction
        Get
            Return CType(PACTwareKernel(), IPACTwareAction)
        End Get
    End Property
End Class
