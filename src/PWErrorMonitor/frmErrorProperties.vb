''' <summary>
''' Shows the fields of the selected error list entry, each under its column title.
''' </summary>
Public Class frmErrorProperties
    Inherits Form

    Private txtData As New TextBox
    Private btOK As New Button

    ''' <summary>
    ''' The text is built once here from the list's first selected item, so the dialog shows a
    ''' snapshot that does not follow later changes to the list.
    ''' </summary>
    Public Sub New(ByVal lv As ListView, ByVal lang As clsLanguage)
        MyBase.New()
        Dim strText As String = ""
        Dim lngPos As Integer
        Try
            Call TraceIn()
            ' With no selection the text stays empty, but the dialog is still built.
            If lv.SelectedItems.Count > 0 Then
                For lngPos = 0 To lv.Columns.Count - 1
                    ' Pairs each column with the subitem of the same index and gives one line per
                    ' column, e.g. a column "Source" and a subitem "Kernel" give "Source: Kernel"
                    ' and a CRLF.
                    strText = strText & lv.Columns(lngPos).Text & ": " & lv.SelectedItems(0).SubItems(lngPos).Text & vbCrLf
                Next
            End If
            txtData.Multiline = True
            txtData.ReadOnly = True
            txtData.ScrollBars = ScrollBars.Both
            txtData.WordWrap = False
            txtData.Dock = DockStyle.Fill
            txtData.Text = strText
            btOK.Text = "&OK"
            btOK.Dock = DockStyle.Bottom
            btOK.DialogResult = DialogResult.OK
            Me.Controls.Add(txtData)
            Me.Controls.Add(btOK)
            ' The OK button is both accept and cancel button, so Enter and Esc close the dialog
            ' with DialogResult OK.
            Me.AcceptButton = btOK
            Me.CancelButton = btOK
            Me.ClientSize = New Size(480, 300)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            ' The caption is looked up with the form's type name as both section and key.
            Me.Text = lang.GetString(TypeName(Me), TypeName(Me), "Fehlereigenschaften")
            Call TraceOut()
        Catch ex As Exception
            Call ShowExeption(ex)
        End Try
    End Sub
End Class
