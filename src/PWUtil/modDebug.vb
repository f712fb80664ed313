Imports System.Diagnostics
Imports System.Reflection

''' <summary>
''' Trace and error reports of the parts that have no modDebug of their own. Lines go to the
''' kernel's log and errors to its error list, once the kernel has set PWBOLog and PWBOError.
''' </summary>
Public Module modDebug

	Public Const PROT_INFO As Integer = 0
	Public Const PROT_ERROR As Integer = 1
	Public Const PROT_TRACE As Integer = 2

	Private m_DebugClass As New clsDebug
	Private m_StackDepth As Integer = 0

	''' <summary>
	''' Without an error list the report goes to the trace listeners.
	''' </summary>
	Public Sub ShowExeption(ByVal exp As Exception)
		Try
			Dim caller As MethodBase = New StackFrame(1).GetMethod
			Dim msg As String = "!!!!! Unhandled PACTware Exception !!!!" & vbNewLine & vbNewLine & _
			                    "METHOD: " & caller.ReflectedType.Name & "->" & caller.Name & vbNewLine & _
			                    "ERROR : " & exp.ToString

			Call ShowData(PROT_ERROR, "ERROR: " & exp.Message)
			If PWBOError Is Nothing Then
				Trace.WriteLine(msg)
			Else
				PWBOError.Add(m_DebugClass, msg)
			End If
		Catch
		End Try
	End Sub

	Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)
		Dim msgtyp As PWID.PACTwareEnumLogTyp
		If PWBOLog Is Nothing Then Exit Sub
		Select Case typ
			Case PROT_ERROR
				msgtyp = PWID.PACTwareEnumLogTyp.LOG_ERROR
			Case PROT_TRACE
				msgtyp = PWID.PACTwareEnumLogTyp.LOG_TRACE
			Case Else
				msgtyp = PWID.PACTwareEnumLogTyp.LOG_INFO
		End Select
		Try
			PWBOLog.Add(m_DebugClass, msgtyp, datastr)
		Catch
		End Try
	End Sub

	Public Sub TraceIn()
		Try
			Dim caller As MethodBase = New StackFrame(1).GetMethod
			Call ShowData(PROT_TRACE, "+" & caller.ReflectedType.Name & "->" & caller.Name)
			m_StackDepth += 1
		Catch
		End Try
	End Sub

	Public Sub TraceOut(Optional ByVal debugtime As clsTimeMeasure = Nothing)
		Try
			Dim caller As MethodBase = New StackFrame(1).GetMethod
			Dim str As String = caller.ReflectedType.Name & "->" & caller.Name
			m_StackDepth -= 1
			If m_StackDepth < 0 Then m_StackDepth = 0
			If Not debugtime Is Nothing Then
				str = str & " (" & debugtime.ToString & ")"
			End If
			Call ShowData(PROT_TRACE, "-" & str)
		Catch
		End Try
	End Sub

End Module
