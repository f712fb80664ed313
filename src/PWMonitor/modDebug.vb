''' <summary>
''' Routes diagnostic messages to an optional late-bound tracer object and to the shared logbook,
''' and reports unhandled exceptions. ShowData is the common sink: it initializes module state
''' lazily, indents tracer output by m_StackDepth and maps message kinds to log types. TraceIn and
''' TraceOut bracket a method, naming its caller through the stack frame and raising or lowering the
''' indentation depth. They should be called in pairs.
''' </summary>
Module modDebug

    Public Const PROT_INFO = 0
    Public Const PROT_ERROR = 1
    Public Const PROT_TRACE = 2

    Private m_Name As String
    Private m_DebugClass As PWUtil.clsDebug



    Private m_TracObj As Object = Nothing
    Private m_Initialized As Boolean = False
    Private m_StackDepth As Integer = 0

    Private Sub Initialize()

        If m_Initialized Then Return

        ' The caller here is ShowData in this module, so this yields the module's own assembly.
        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly
        m_Name = ass.FullName
        ' An assembly full name begins with its simple name followed by comma-separated version
        ' and culture parts; splitting at the comma gives the label passed to the tracer.
        m_Name = PWUtil.clsStringUtil.NextString(m_Name, ",", "", False)

        m_DebugClass = New PWUtil.clsDebug
        ' The flag is set before the tracer lookup, so the early return below does not make setup
        ' repeat on every ShowData call.
        m_Initialized = True

        Dim pClass As Int32 = 0
        Dim CheckStr As String = "SELBERO Debug Tracer"

        Dim hwnd As Int32 = 0 'FindWindow (user32) does not exist here, so there is no tracer window
        If hwnd = 0 Then Return

        Try '--- Debug Trace Object
            ' Late-bound COM creation; if it fails, messages go to the logbook only.
            m_TracObj = CreateObject("FSDebugTrace.clsDebugTrace")
        Catch
            m_TracObj = Nothing
        End Try

    End Sub

    Public Sub ShowExeption(ByVal exp As Exception)

        ' The outer Try swallows any exception, including one from a missing ReflectedType, so
        ' error reporting does not throw into its caller.
        Try
            ' Frame 1 is the method that called ShowExeption, and it is reported as the failing
            ' method.
            Dim st As New StackFrame(1)

            ' This stays True only if the error reached the shared error collector; otherwise a
            ' message box is shown instead.
            Dim usebo As Boolean = True

            Dim mb As System.Reflection.MethodBase = st.GetMethod

            ShowData(PROT_ERROR, "ERROR: " & exp.Message)
            '--- handle exception
            If Not modGlobalVariables.PWBOError Is Nothing Then
                Try
                    modGlobalVariables.PWBOError.Add(m_DebugClass, "!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & vbNewLine & "METHOD: " & mb.ReflectedType.Name & "->" & mb.Name & vbNewLine & "ERROR : " & exp.ToString)
                Catch eH As Exception
                    usebo = False
                End Try
            Else
                usebo = False
            End If

            If Not usebo Then
                MsgBox("!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & vbNewLine & "METHOD: " & mb.ReflectedType.Name & "->" & mb.Name & vbNewLine & "ERROR : " & exp.ToString, MsgBoxStyle.Information)
            End If

        Catch

        End Try
    End Sub

    Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)

        Initialize()

        Try

            If Not m_TracObj Is Nothing Then
                ' Output is indented one space per open TraceIn, so a depth of 2 adds two spaces.
                ' Any failure drops the tracer for the rest of the run.
                m_TracObj.ShowData(m_Name, typ, Space(m_StackDepth) & datastr)
            End If

        Catch
            m_TracObj = Nothing
        End Try

        '--- append to logbook
        If Not modGlobalVariables.PWBOLog Is Nothing Then
            Dim logtyp As PWID.PACTwareEnumLogTyp
            ' Trace entries are logged as warnings, and unknown codes fall through to info.
            Select Case typ
                Case PROT_ERROR
                    logtyp = PWID.PACTwareEnumLogTyp.Errormsg
                Case PROT_TRACE
                    logtyp = PWID.PACTwareEnumLogTyp.Warning
                Case Else
                    logtyp = PWID.PACTwareEnumLogTyp.Infomsg
            End Select
            ' The logbook receives the text without the stack-depth indentation.
            modGlobalVariables.PWBOLog.Add(m_DebugClass, logtyp, datastr)
        End If

    End Sub

    Public Sub TraceIn()
        Try
            Dim st As New StackFrame(1)
            '--- Methodobjekt ermitteln
            Dim mb As System.Reflection.MethodBase = st.GetMethod
            ShowData(PROT_TRACE, "+" & mb.ReflectedType.Name & "->" & mb.Name)
            ' Depth rises only after the entry line is written, so the "+" line sits at the
            ' caller's outer level.
            m_StackDepth += 1
        Catch

        End Try
    End Sub


    Public Sub TraceOut(Optional ByVal debugtime As PWUtil.clsTimeMeasure = Nothing)

        Try
            Dim st As New StackFrame(1)

            ' Depth is lowered before writing so the "-" line lines up with its "+" line, and it
            ' is clamped at 0 so an unmatched TraceOut cannot make it negative.
            m_StackDepth -= 1
            If m_StackDepth < 0 Then m_StackDepth = 0

            '--- Methodobjekt ermitteln
            Dim mb As System.Reflection.MethodBase = st.GetMethod
            Dim acstr As String = mb.ReflectedType.Name & "->" & mb.Name
            If Not debugtime Is Nothing Then
                ' If a time measure is passed, its text is appended in parentheses after the
                ' method name.
                acstr = acstr & " (" & debugtime.ToString & ")"
            End If

            ShowData(PROT_TRACE, "-" & acstr)
        Catch

        End Try
    End Sub

End Module
