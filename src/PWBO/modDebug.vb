''' <summary>
''' Trace and error reports of the kernel. Lines go to the kernel's log (PWBOLog) and unhandled
''' exceptions to its error list (PWBOError).
''' </summary>
Friend Module modDebug

    Public Const PROT_INFO As Integer = 0
    Public Const PROT_ERROR As Integer = 1
    Public Const PROT_TRACE As Integer = 2

    ''' <summary>
    ''' The typ values that ShowData is called with by name.
    ''' </summary>
    Public Enum TraceLevels
        ' The other sink registrations report the same case with PROT_ERROR.
        dbWarning = PROT_ERROR
    End Enum

    Private m_DebugClass As New PWUtil.clsDebug
    Private m_StackDepth As Integer = 0

    ''' <summary>
    ''' StackFrame(1) is the method that called this one. Falls back to a message box when PWBOError
    ''' is Nothing or Add throws. The outer Catch keeps error reporting from throwing.
    ''' </summary>
    Public Sub ShowExeption(ByVal exp As Exception)
        Try
            Dim caller As System.Reflection.MethodBase = New System.Diagnostics.StackFrame(1).GetMethod
            Dim strMsg As String = "!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & vbNewLine & _
                                   "METHOD: " & caller.ReflectedType.Name & "->" & caller.Name & vbNewLine & _
                                   "ERROR : " & exp.ToString
            Dim blnWritten As Boolean = False

            Call ShowData(PROT_ERROR, "ERROR: " & exp.Message)

            If Not PWBOError Is Nothing Then
                Try
                    PWBOError.Add(m_DebugClass, strMsg)
                    blnWritten = True
                Catch
                End Try
            End If

            If Not blnWritten Then
                MsgBox(strMsg, MsgBoxStyle.Information)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The log gets the text unindented. An unknown typ is logged as LOG_INFO.
    ''' </summary>
    Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)
        Try
            If Not PWBOLog Is Nothing Then
                Dim msgtyp As PWID.PACTwareEnumLogTyp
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
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Logs "+Class-&gt;Method" for the caller and then deepens the indentation for its nested
    ''' output.
    ''' </summary>
    Public Sub TraceIn()
        Try
            Dim caller As System.Reflection.MethodBase = New System.Diagnostics.StackFrame(1).GetMethod
            Call ShowData(PROT_TRACE, "+" & caller.ReflectedType.Name & "->" & caller.Name)
            m_StackDepth += 1
        Catch
        End Try
    End Sub

    Public Sub TraceOut(Optional ByVal debugtime As PWUtil.clsTimeMeasure = Nothing)
        Try
            Dim caller As System.Reflection.MethodBase = New System.Diagnostics.StackFrame(1).GetMethod
            Dim strText As String = caller.ReflectedType.Name & "->" & caller.Name
            ' The clamp keeps an unmatched TraceOut from giving Space a negative count.
            m_StackDepth -= 1
            If m_StackDepth < 0 Then m_StackDepth = 0
            If Not debugtime Is Nothing Then
                strText = strText & " (" & debugtime.ToString & ")"
            End If
            Call ShowData(PROT_TRACE, "-" & strText)
        Catch
        End Try
    End Sub

End Module
