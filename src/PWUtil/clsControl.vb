''' <summary>
''' Shared lookups find controls by name among the direct children of a ControlCollection. An
''' optional index is appended to the name, so numbered sibling controls can be reached one at a
''' time. GetControlIndex does the reverse and recovers that trailing number from a control's name.
''' </summary>
Public Class clsControl

	Public Shared Function GetControl(ByRef ctrls As Control.ControlCollection, ByVal name As String, Optional ByVal index As Long = -1) As Object
		If index >= 0 Then
			' Str gives a leading space for positive numbers, which Trim removes, e.g. "chk" with
			' index 3 becomes "chk3".
			name = name & Trim(Str(index))
		End If
		Dim ctrl As Control
		Try
			' Only this collection is scanned, not nested containers.
			For Each ctrl In ctrls
				If ctrl.Name = name Then
					Return ctrl
				End If
			Next
		Catch ex As Exception
			Return Nothing
		End Try
		Return Nothing
	End Function

	Public Shared Function GetControlIndex(ByRef ctrl As Control) As Long
		Dim index As Long = -1
		Dim nr As Long
		Dim ctrlName As String = ctrl.Name
		nr = Len(ctrlName)
		Try
			While nr > 0
				' Suffixes of growing length are converted to Long until one fails. For "chk12",
				' "2" gives 2, "12" gives 12, "k12" throws, and 12 is returned. A name with no
				' trailing digit returns -1.
				index = Mid(ctrlName, nr)
				nr = nr - 1
			End While
		Catch ex As Exception
			Return index
		End Try
		Return index
	End Function

	Public Shared Function GetLabelObj(ByRef ctrls As Control.ControlCollection, ByVal name As String, Optional ByVal index As Long = -1) As Label
		Try
			' A matching control that isn't a Label fails the conversion and yields Nothing.
			Return GetControl(ctrls, name, index)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' As GetLabelObj, for a Button.
	''' </summary>
	Public Shared Function GetButtonObj(ByRef ctrls As Control.ControlCollection, ByVal name As String, Optional ByVal index As Long = -1) As Button
		Try
			Return GetControl(ctrls, name, index)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
