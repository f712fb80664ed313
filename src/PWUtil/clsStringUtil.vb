''' <summary>
''' String helpers for token lists and message texts.
''' </summary>
Public Class clsStringUtil

	''' <summary>
	''' Returns the text up to the first sep and removes it, with the sep, from text; without a sep
	''' the whole text is returned and text becomes "". rest receives what remains of text. With
	''' trimflag both parts are trimmed.
	''' </summary>
	Public Shared Function NextString(ByRef text As String, ByVal sep As String, Optional ByRef rest As String = "", Optional ByVal trimflag As Boolean = False) As String
		Dim strRet As String
		Dim lngPos As Integer

		lngPos = InStr(text, sep)
		If lngPos = 0 Or sep = "" Then
			strRet = text
			text = ""
		Else
			strRet = Left(text, lngPos - 1)
			text = Mid(text, lngPos + Len(sep))
		End If
		If trimflag Then
			strRet = Trim(strRet)
			text = Trim(text)
		End If
		rest = text
		Return strRet
	End Function

	''' <summary>
	''' Hex digits of value, padded on the left with the characters of fmt to its length:
	''' 28 and "00000000" give "0000001C".
	''' </summary>
	Public Shared Function FormatHexString(ByVal value As Integer, ByVal fmt As String) As String
		Dim strHex As String = Hex(value)
		If Len(strHex) >= Len(fmt) Then Return strHex
		Return Left(fmt, Len(fmt) - Len(strHex)) & strHex
	End Function

	''' <summary>
	''' Replaces each "%s" in text, in order, with the next entry of the "|"-separated list fstr.
	''' </summary>
	Public Shared Function FillString(ByVal text As String, ByVal fstr As String) As String
		Dim lngPos As Integer
		Dim strValue As String

		lngPos = InStr(text, "%s")
		While lngPos > 0 And fstr <> ""
			strValue = NextString(fstr, "|")
			text = Left(text, lngPos - 1) & strValue & Mid(text, lngPos + 2)
			lngPos = InStr(lngPos + Len(strValue), text, "%s")
		End While
		Return text
	End Function

	''' <summary>
	''' Turns each "\n" in text into a line break.
	''' </summary>
	Public Shared Function FormatString(ByVal text As String) As String
		Return Replace(text, "\n", vbCrLf)
	End Function

End Class
