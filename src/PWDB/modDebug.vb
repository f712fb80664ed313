' Tracing and error reporting helpers shared across the assembly. ShowData initializes the module
' on first use, sends each message to an external trace object when one exists, and adds it to
' PWBOLog. TraceIn and TraceOut find their caller from the stack, log entry and exit, and move an
' indent depth. ShowExeption reports a failure to PWBOError, or shows a message box when that
' fails.
Option Explicit On

Imports System.Diagnostics
Imports System.Reflection

Module modDebug

    ''' <summary>
    ''' Taken from the calling assembly's full name, cut at the first comma by NextString; sent with
    ''' every trace message.
    ''' </summary>
    Private m_Name As String

    Public Const PROT_INFO As Integer = 0
    Public Const PROT_ERROR As Integer = 1
    Public Const PROT_TRACE As Integer = 2

    Private m_DebugClass As PWUtil.clsDebug
    Private m_TracObj As Object = Nothing
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Number of spaces put before trace output; TraceIn raises it, TraceOut lowers it, and it
    ''' never drops below zero.
    ''' </summary>
    Private m_StackDepth As Integer = 0

    Private Sub Initialize()

        If m_Initialized Then Exit Sub

        m_Name = System.Reflection.Assembly.GetCallingAssembly.FullName
        m_Name = PWUtil.clsStringUtil.NextString(m_Name, ",")

        ' Instantioiern der Debug Klasse 
        m_DebugClass = New PWUtil.clsDebug
        ' Set before the tracer check, so the process scan runs once even when no tracer window is
        ' found.
        m_Initialized = True

        ' The trace object is created only when a process with this exact window title is running.
        If Not Array.Exists(Process.GetProcesses(), Function(p As Process) p.MainWindowTitle = "SELBERO Debug Tracer") Then Exit Sub

        Try
            ' Late-bound COM creation; any failure simply leaves tracing to the log.
            m_TracObj = CreateObject("FSDebugTrace.clsDebugTrace")
        Catch
            m_TracObj = Nothing
        End Try

    End Sub

    Public Sub ShowExeption(ByVal exp As Exception)
        Try
            ' Frame 1 is the method that called ShowExeption, named in the report.
            Dim frame As New StackFrame(1)
            Dim bWritten As Boolean = True
            Dim caller As MethodBase = frame.GetMethod

            Call ShowData(modDebug.PROT_ERROR, "ERROR: " & exp.Message)

            If Not PWBOError Is Nothing Then
                Try
                    PWBOError.Add(m_DebugClass, "!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & _
                              vbNewLine & _
                              "METHOD: " & caller.ReflectedType.Name & "->" & caller.Name & vbNewLine & _
                              "ERROR : " & exp.ToString)
                Catch
                    bWritten = False
                End Try
            Else
                bWritten = False
            End If

            ' Falls back to a message box when PWBOError is Nothing or its Add throws.
            If bWritten = False Then
                MsgBox("!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & _
                            vbNewLine & _
                            "METHOD: " & caller.ReflectedType.Name & "->" & caller.Name & vbNewLine & _
                            "ERROR : " & exp.ToString, MsgBoxStyle.Information)
            End If

        Catch
        End Try

    End Sub

    Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)

        Initialize()

        Try
            If Not m_TracObj Is Nothing Then
                ' Late-bound call; after one failure the trace object is dropped for the rest of
                ' the process.
                m_TracObj.ShowData(m_Name, typ, Space(m_StackDepth) & datastr)
            End If
        Catch
            m_TracObj = Nothing
        End Try

        If Not PWBOLog Is Nothing Then
            Dim msgtyp As PWID.PACTwareEnumLogTyp
            ' Unknown type values are logged as info.
            Select Case typ
                Case PROT_ERROR
                    msgtyp = PWID.PACTwareEnumLogTyp.LOG_ERROR
                Case PROT_TRACE
                    msgtyp = PWID.PACTwareEnumLogTyp.LOG_TRACE
                Case Else
                    msgtyp = PWID.PACTwareEnumLogTyp.LOG_INFO
            End Select


            PWBOLog.Add(m_DebugClass, msgtyp, datastr)
        End If
    End Sub


    Public Sub TraceIn()
        Try
            ' Depth rises after the message, so the entry line prints at the caller's outer
            ' indent.
            Dim frame As New StackFrame(1)
            Dim caller As MethodBase = frame.GetMethod

            Call ShowData(modDebug.PROT_TRACE, "+" & caller.ReflectedType.Name & "->" & caller.Name)
            m_StackDepth += 1
        Catch
        End Try
    End Sub

    Public Sub TraceOut(Optional ByVal debugtime As PWUtil.clsTimeMeasure = Nothing)
        Try
            Dim frame As New StackFrame(1)
            ' Depth falls before printing, so the exit line lines up with its matching entry line.
            m_StackDepth -= 1

            If m_StackDepth < 0 Then m_StackDepth = 0

            Dim caller As MethodBase = frame.GetMethod

            Dim str As String = caller.ReflectedType.Name & "->" & caller.Name

            ' An optional time measurement is appended in parentheses.
            If Not debugtime Is Nothing Then
                str = str & " (" & debugtime.ToString & ")"
            End If

            Call ShowData(modDebug.PROT_TRACE, "-" & str)

        Catch
        End Try
    End Sub

End Module
