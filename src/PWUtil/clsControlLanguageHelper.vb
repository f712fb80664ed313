' Localizes a form or container. At construction it records each supported control's current text,
' plus any tooltip joined after "|", under the control's Name. ListView columns are recorded under
' Name_ColumnHeaderN. Update then walks the same tree and replaces each text with the language
' string looked up by the root's name and that key, falling back to the recorded default. Defaults
' must be recorded before the first Update, because Update overwrites the texts it would otherwise
' capture. After Dispose, Update does nothing.
Imports System

Public Class clsControlLanguageHelper

	Private m_Disposed As Boolean

	''' <summary>
	''' Holds the original texts, keyed as described; it is the fallback for every lookup.
	''' </summary>
	Private m_Col As New clsCollection
	Private m_Parent As Control
	Private m_Tooltip As ToolTip
	Private m_Name As String
	Private m_Language As clsLanguage

	Private Sub SetDefaultValues()
		SaveControlDefault(m_Parent, True)
	End Sub

	Private Sub UpdateControls(ByVal parent As Control, Optional ByVal force As Boolean = False)
		SetControl(parent)

		Dim ctrl As Control
		Dim i As Long
		' Only the root (force) and Panel, GroupBox and TabControl containers are descended.
		' Recursive calls pass no force, so children of other container types are not visited.
		If force Or TypeOf parent Is Panel Or TypeOf parent Is GroupBox Or TypeOf parent Is TabControl Then
			If TypeOf parent Is TabControl Then
				Dim ctab As TabControl = CType(parent, TabControl)
				Dim page As TabPage
				' TabPages are reached through TabPages rather than Controls, so each page's own
				' caption is set before its children.
				For i = 0 To ctab.TabPages.Count - 1
					page = ctab.TabPages(CInt(i))
					SetControl(page)
					For Each ctrl In page.Controls
						UpdateControls(ctrl)
					Next
				Next
			Else
				For Each ctrl In parent.Controls
					UpdateControls(ctrl)
				Next
			End If
		End If
	End Sub

	Private Sub SetControl(ByVal ctrl As Control)
		' Controls tagged "NOLANG" and nested forms other than the root are left alone.
		If ctrl.Tag = "NOLANG" Or (TypeOf ctrl Is Form And Not ctrl Is m_Parent) Then Exit Sub
		Dim key As String
		Dim col As ColumnHeader
		Dim text As String
		If TypeOf ctrl Is CheckBox Or TypeOf ctrl Is RadioButton Or TypeOf ctrl Is GroupBox Or TypeOf ctrl Is Label Or TypeOf ctrl Is Button Or TypeOf CObj(ctrl) Is Crownwood.Magic.Menus.MenuCommand Or TypeOf ctrl Is TabPage Or TypeOf ctrl Is Form Then
			key = ctrl.Name
			' A control whose default was never recorded gets "" here.
			text = m_Col.Item(key, "")
			Dim newtext As String
			' With no language object or file, the recorded default is restored unchanged.
			If m_Language Is Nothing OrElse m_Language.File = "" Then
				newtext = text
			Else
				newtext = GetString(key, text)
			End If
			ctrl.Text = clsStringUtil.NextString(newtext, "|")

			'tooltip
			If m_Tooltip IsNot Nothing Then
				' The tooltip receives the whole string, including any part after the "|"
				' separator.
				m_Tooltip.SetToolTip(ctrl, newtext)
			End If

		ElseIf TypeOf ctrl Is ListView Then
			For Each col In DirectCast(ctrl, ListView).Columns
				' E.g. column 0 of a ListView named "lvw" uses the key "lvw_ColumnHeader0".
				key = ctrl.Name & "_ColumnHeader" & Trim(Str(col.Index))
				text = m_Col.Item(key, "")
				If m_Language Is Nothing OrElse m_Language.File = "" Then
					col.Text = text
				Else
					col.Text = GetString(key, text)
				End If
			Next
		End If
	End Sub

	Private Sub SaveControlDefault(ByVal parent As Control, Optional ByVal force As Boolean = False)
		' force lets the root be recorded even when it is tagged "NOLANG".
		If Not parent.Tag = "NOLANG" Or force Then
			Dim text As String
			Dim key As String
			Dim col As ColumnHeader
			If TypeOf parent Is CheckBox Or TypeOf parent Is RadioButton Or TypeOf parent Is GroupBox Or TypeOf parent Is Label Or TypeOf parent Is Button Or TypeOf CObj(parent) Is Crownwood.Magic.Menus.MenuCommand Or TypeOf parent Is TabPage Or TypeOf parent Is Form Then
				text = parent.Text
				If m_Tooltip IsNot Nothing Then
					Dim ttext As String = m_Tooltip.GetToolTip(parent)
					If ttext <> "" Then text = text & "|" & ttext
				End If
				' A second control with the same Name fails to add, so the first recorded default
				' is the one kept.
				m_Col.Add(text, parent.Name, Nothing, Nothing)
			ElseIf TypeOf parent Is ListView Then
				For Each col In DirectCast(parent, ListView).Columns
					m_Col.Add(col.Text, parent.Name & "_ColumnHeader" & Trim(Str(col.Index)), Nothing, Nothing)
				Next
			End If
		End If
		Dim ctrl As Control
		Dim i As Long
		' Descent rules match UpdateControls, so both walks visit the same controls.
		If force Or TypeOf parent Is Panel Or TypeOf parent Is GroupBox Or TypeOf parent Is TabControl Then
			If TypeOf parent Is TabControl Then
				Dim ctab As TabControl = CType(parent, TabControl)
				Dim page As TabPage
				For i = 0 To ctab.TabPages.Count - 1
					page = ctab.TabPages(CInt(i))
					SaveControlDefault(page)
					For Each ctrl In page.Controls
						SaveControlDefault(ctrl)
					Next
				Next
			Else
				For Each ctrl In parent.Controls
					SaveControlDefault(ctrl)
				Next
			End If
		End If
	End Sub


	Public Function GetString(ByRef name As String, ByRef defvalue As String) As String
		If m_Language IsNot Nothing Then
			' The root control's name is passed as the first argument, keeping each form's strings
			' separate.
			Return m_Language.GetString(m_Name, name, defvalue)
		Else
			Return defvalue
		End If
	End Function

	Public Sub Dispose()
		m_Col = Nothing
		m_Parent = Nothing
		m_Disposed = True
	End Sub

	Public Sub Update()
		' m_Col and m_Parent are cleared by Dispose, so walking the tree after Dispose is
		' prevented here.
		If m_Disposed Then Exit Sub
		UpdateControls(m_Parent, True)
	End Sub

	Public Sub New(ByVal lng As clsLanguage, ByVal frm As Control, Optional ByVal tooltip As ToolTip = Nothing)
		m_Parent = frm
		m_Language = lng
		m_Name = frm.Name
		m_Tooltip = tooltip
		' Must precede Update, which replaces the texts being recorded.
		SetDefaultValues()
		Update()
		m_Disposed = False
	End Sub


End Class
