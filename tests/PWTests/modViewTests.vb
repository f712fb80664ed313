Imports System.Reflection

''' <summary>
''' What the view tests share (beside modDeviceTest's): views found in the main window, windows
''' answered for as long as they keep coming, the file dialog answered with a name, the context
''' menus shown, and the settings the views keep in HKCU.
''' </summary>
Public Module modViewTests
    Public Const CREGPATH As String = "Software\PACTware\PACTware 3.0\"

    ''' <summary>
    ''' Clicks the View menu entry, unless the view is open already (a second click closes the
    ''' monitors), and returns the view's control of type T.
    ''' </summary>
    Public Function OpenView(Of T As Control)(ByVal main As Form, ByVal entry As String) As T
        If FindOf(Of T)(main) Is Nothing Then ClickMenu(main, "Ansicht", entry)
        Application.DoEvents()
        Return FindOf(Of T)(main)
    End Function

    Public Function FindOf(Of T As Control)(ByVal parent As Control) As T
        For Each ctl As Control In parent.Controls
            If TypeOf ctl Is T Then Return CType(ctl, T)
            Dim inner As T = FindOf(Of T)(ctl)
            If Not inner Is Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs action for every window holding a control of this class name that shows until the
    ''' returned timer is disposed.
    ''' </summary>
    Public Function Answering(ByVal typeName As String, ByVal action As Action(Of Control)) As Timer
        Dim tmr As New Timer With {.Interval = 50}
        Dim colDone As New List(Of Control)
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                     Dim ctl As Control = FindByName(frm, typeName)
                                     If frm.Visible And Not ctl Is Nothing AndAlso Not colDone.Contains(ctl) Then
                                         colDone.Add(ctl)
                                         action(ctl)
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Return tmr
    End Function

    Private Function FindByName(ByVal parent As Control, ByVal typeName As String) As Control
        If parent.GetType.Name = typeName Then Return parent
        For Each ctl As Control In parent.Controls
            Dim inner As Control = FindByName(ctl, typeName)
            If Not inner Is Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clicks the button of the kernel's save-changes window (ctrlChanged) with this text.
    ''' </summary>
    Public Sub AnswerChanged(ByVal changed As Control, ByVal button As String)
        changed.Controls.OfType(Of Button).Single(Function(b) b.Text = button).PerformClick()
    End Sub

    ''' <summary>
    ''' Answers the next file dialog (Mono's) with this file name.
    ''' </summary>
    Public Sub WhenFileDialog(ByVal fileName As String)
        WhenShown("DialogForm", Sub(frm)
                                    frm.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) And c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                    CType(frm, Form).AcceptButton.PerformClick()
                                End Sub)
    End Sub

    ''' <summary>
    ''' The context menus on the screen now (Mono keeps every tool strip in ToolStripManager).
    ''' </summary>
    Public Function ShownMenus() As ContextMenuStrip()
        Dim col As IEnumerable = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), IEnumerable)
        Return col.Cast(Of WeakReference).Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) Not m Is Nothing AndAlso m.Visible).ToArray
    End Function

    Public Function Setting(ByVal key As String, ByVal defval As String) As String
        Return clsRegistry.GetSettingExt(CREGPATH, "Settings", key, defval)
    End Function

    Public Sub SetSetting(ByVal key As String, ByVal value As String)
        clsRegistry.SaveSettingExt(CREGPATH, "Settings", key, value)
    End Sub
End Module
