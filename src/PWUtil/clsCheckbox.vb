''' <summary>
''' Shared helpers translate between a numeric flag and a CheckBox's checked state, and fetch a
''' CheckBox by name, with an optional numeric suffix, through clsControl.GetControl.
''' </summary>
Public Class clsCheckbox
	Public Shared Sub SetCheckbox(ByRef chk As CheckBox, ByVal value As Short)
		' Any nonzero value, negatives included, checks the box; zero clears it.
		chk.Checked = IIf(value <> 0, True, False)
	End Sub

	Public Shared Function GetCheckbox(ByRef chk As CheckBox, Optional ByRef truepart As Object = 1, Optional ByRef falsepart As Object = 0) As Object
		Return IIf(chk.Checked, truepart, falsepart)
	End Function

	Public Shared Function GetCheckboxObj(ByRef ctrls As Control.ControlCollection, ByVal name As String, Optional ByVal index As Long = -1) As CheckBox
		Try
			' A control that can't be converted to CheckBox throws here, and the caller gets
			' Nothing.
			Return clsControl.GetControl(ctrls, name, index)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function
End Class
