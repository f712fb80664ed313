' Routes diagnostic output for the assembly. ShowData is the single sink: it sets up module state
' on first use, writes to an optional late-bound tracer object, and adds the message to PWBOLog
' when present. TraceIn and TraceOut read their caller from the stack and log entry and exit
' lines, sharing a depth counter that indents tracer output. ShowExeption reports a caught
' exception through ShowData and PWBOError, falling back to a message box when the error list is
' absent or fails.
Option Explicit On 
Imports System
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports PWUtil
Imports PWID

Friend Module modDebug
    Public Const PROT_INFO As Integer = 0
    Public Const PROT_ERROR As Integer = 1
    Public Const PROT_TRACE As Integer = 2

    Private m_Name As String
    Private m_DebugClass As clsDebug
    ''' <summary>
    ''' Late-bound tracer; while Nothing, ShowData skips it, and any call failure resets it to
    ''' Nothing so later messages skip it too.
    ''' </summary>
    Private m_TracObj As Object = Nothing

    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Indent width for tracer output, raised by TraceIn, lowered by TraceOut and never allowed
    ''' below zero.
    ''' </summary>
    Private m_StackDepth As Integer = 0

    Private Sub Initialize()
        Dim ret As Integer

        ' Runs its setup only once; the flag is set before the tracer attempt, so a failed attempt
        ' is not retried.
        If m_Initialized Then Exit Sub
        m_Name = System.Reflection.Assembly.GetCallingAssembly.FullName
        ' Keeps the assembly's full name up to the first comma, i.e. its simple name, as the
        ' tracer label.
        m_Name = clsStringUtil.NextString(m_Name, ",")

        m_DebugClass = New clsDebug
        m_Initialized = True

        ret = 0 'FindWindow (user32) does not exist here, so there is no tracer window
        If ret = 0 Then Exit Sub

        Try
            m_TracObj = CreateObject("FSDebugTrace.clsDebugTrace")
        Catch
            m_TracObj = Nothing
        End Try

    End Sub

    Public Sub ShowExeption(ByVal exp As Exception)
        Dim hasPWDebug As Boolean
        Dim thisStack As StackFrame
        Dim thisMethod As System.Reflection.MethodBase

        ' The outer empty Catch keeps reporting from ever throwing back into the caller's own
        ' Catch block.
        Try
            ' Frame 1 is the method whose Catch called ShowExeption, so that method is named in
            ' the report.
            thisStack = New StackFrame(1) 'get the method that has called me
            hasPWDebug = True
            thisMethod = thisStack.GetMethod
            ShowData(PROT_ERROR, "ERROR: " & exp.Message)
            If PWBOError IsNot Nothing Then
                Try
                    PWBOError.Add(m_DebugClass, _
                                    "!!!!! Unhandled PACTware Exception !!!!" & vbCrLf & vbCrLf & _
                                    "METHOD: " & thisMethod.ReflectedType.Name & "->" & thisMethod.Name & vbCrLf & _
                                    "ERROR : " & exp.ToString)
                Catch
                    hasPWDebug = False
                End Try
            Else
                hasPWDebug = False
            End If

            If Not hasPWDebug Then
                MsgBox("!!!!! Unhandled PACTware Exception !!!!" & vbCrLf & vbCrLf & _
                       "METHOD: " & thisMethod.ReflectedType.Name & "->" & thisMethod.Name & vbCrLf & _
                       "ERROR : " & exp.ToString, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            End If
        Catch
        End Try
    End Sub

    Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)
        Dim pwTyp As PACTwareEnumLogTyp

        Initialize()
        Try
            If m_TracObj IsNot Nothing Then
                ' Only tracer output is indented, by m_StackDepth spaces; PWBOLog receives the
                ' bare text.
                Call m_TracObj.ShowData(m_Name, typ, Space(m_StackDepth) & datastr)
            End If
        Catch
            m_TracObj = Nothing
        End Try

        If PWBOLog IsNot Nothing Then
            ' Maps the PROT_ levels to log types; any other value, for example 5, is logged as
            ' Info.
            Select Case typ
                Case PROT_ERROR
                    pwTyp = PACTwareEnumLogTyp.Error
                Case PROT_TRACE
                    pwTyp = PACTwareEnumLogTyp.Trace
                Case Else
                    pwTyp = PACTwareEnumLogTyp.Info
            End Select
            PWBOLog.Add(m_DebugClass, pwTyp, datastr)
        End If

    End Sub

    Public Sub TraceIn()
        Dim data As String
        Dim thisMethod As System.Reflection.MethodBase
        Dim thisStack As StackFrame

        Try
            ' Depth rises after the entry line is written and TraceOut lowers it before writing,
            ' so paired lines align: from depth 0, "+A->M" and "-A->M" both get no indent, and
            ' calls between them get one space.
            thisStack = New StackFrame(1)
            thisMethod = thisStack.GetMethod
            data = "+" & thisMethod.ReflectedType.Name & "->" & thisMethod.Name
            ShowData(PROT_TRACE, data)
            m_StackDepth += 1
        Catch
        End Try
    End Sub

    Public Sub TraceOut(Optional ByVal debugtime As clsTimeMeasure = Nothing)
        Dim data As String
        Dim thisMethod As System.Reflection.MethodBase
        Dim thisStack As StackFrame

        Try
            thisStack = New StackFrame(1)
            m_StackDepth -= 1
            ' Clamps at zero so an unmatched TraceOut cannot drive later indents negative.
            If m_StackDepth < 0 Then m_StackDepth = 0
            thisMethod = thisStack.GetMethod
            data = thisMethod.ReflectedType.Name & "->" & thisMethod.Name
            If debugtime IsNot Nothing Then
                data += " (" & debugtime.ToString & ")"
            End If
            Call ShowData(PROT_TRACE, "-" & data)
        Catch
        End Try
    End Sub

End Module
