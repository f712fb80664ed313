Imports System.Resources

''' <summary>
''' Reads single entries of a .resx resource reader.
''' </summary>
Public Module modResXml

	''' <summary>
	''' The value stored under key, or defval where the reader has no such entry.
	''' </summary>
	Public Function GetEntry(ByVal reader As ResXResourceReader, ByVal key As String, ByVal defval As Object) As Object
		Dim entry As DictionaryEntry
		If reader Is Nothing Then Return defval
		For Each entry In reader
			If CStr(entry.Key) = key Then
				Return entry.Value
			End If
		Next
		Return defval
	End Function

End Module
