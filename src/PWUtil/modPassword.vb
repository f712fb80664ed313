''' <summary>
''' The encoding of the role passwords kept in the registry: each character, mixed with its
''' position, as four hex digits.
''' </summary>
Public Module modPassword

	Public Function Encrypt(ByVal s As String) As String
		Dim strRet As String = ""
		Dim i As Integer
		For i = 1 To Len(s)
			strRet = strRet & clsStringUtil.FormatHexString(AscW(Mid(s, i, 1)) Xor (&H5A3 + i * 7), "0000")
		Next
		Return strRet
	End Function

	''' <summary>
	''' The inverse of Encrypt; a value that Encrypt cannot have made gives "".
	''' </summary>
	Public Function Decrypt(ByVal s As String) As String
		Dim strRet As String = ""
		Dim i As Integer
		Try
			If Len(s) Mod 4 <> 0 Then Return ""
			For i = 1 To Len(s) \ 4
				strRet = strRet & ChrW(CInt("&H" & Mid(s, i * 4 - 3, 4)) Xor (&H5A3 + i * 7))
			Next
		Catch ex As Exception
			Return ""
		End Try
		Return strRet
	End Function

End Module
