' Wraps a VB Collection so that failures become return values instead of exceptions. Add and both
' Remove overloads report success as a Boolean. Item returns a caller-supplied default when the
' key or position is missing.
#Region " clsCollection object"
Public Class clsCollection
	Private m_Col As New Collection

	''' <summary>
	''' Collection.Add throws on a duplicate key or when both before and after are given, so those
	''' cases return False and leave the collection unchanged.
	''' </summary>
	Public Function Add(ByVal item As Object, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing) As Boolean
		Dim bol As Boolean = False
		Try
			m_Col.Add(item, key, before, after)
			bol = True
		Catch ex As Exception
		End Try
		Return bol
	End Function

	Public Function Remove(ByVal key As String) As Boolean
		Dim bol As Boolean = False
		Try
			m_Col.Remove(key)
			bol = True
		Catch ex As Exception
		End Try
		Return bol
	End Function

	Public Function Remove(ByVal index As Integer) As Boolean
		Dim bol As Boolean = False
		Try
			' Collection positions are 1-based, so an index of 0 or above Count fails and returns
			' False.
			m_Col.Remove(index)
			bol = True
		Catch ex As Exception
		End Try
		Return bol
	End Function

	Public Function GetEnumerator() As System.Collections.IEnumerator
		Return m_Col.GetEnumerator
	End Function

	''' <summary>
	''' index may be a string key or a 1-based position; a miss returns defvalue, e.g. Item("x", "")
	''' gives "" when "x" was never added.
	''' </summary>
	Public Function Item(ByVal index As Object, Optional ByVal defvalue As Object = Nothing) As Object
		Dim RetVal As Object = defvalue
		Try
			RetVal = m_Col.Item(index)
		Catch ex As Exception
		End Try
		Return RetVal
	End Function

	ReadOnly Property Count() As Long
		Get
			Return m_Col.Count
		End Get
	End Property
End Class
#End Region
