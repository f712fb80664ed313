''' <summary>
''' Time since construction, for trace lines.
''' </summary>
Public Class clsTimeMeasure
	Private m_Start As Date = Now

	Public Overrides Function ToString() As String
		Return CStr(CLng(Now.Subtract(m_Start).TotalMilliseconds)) & " ms"
	End Function
End Class
