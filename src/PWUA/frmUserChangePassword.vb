''' <summary>
''' A new password for a role, with its confirmation; if the two differ, the dialog stays open.
''' </summary>
Friend Class frmUserChangePassword
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True at the start of each ShowDialog and to False only when OK finds both entries
    ''' equal; the Cancel button, Escape and the close box all leave it True.
    ''' </summary>
    Private m_Cancel As Boolean
    ''' <summary>
    ''' Assigned only together with m_Cancel = False, so ShowDialog hands it out only after a
    ''' confirmed entry.
    ''' </summary>
    Private m_Password As String
    ''' <summary>
    ''' Created anew on each ShowDialog call, from MainLanguage and this form, before the form is
    ''' shown.
    ''' </summary>
    Private m_Language As PWUtil.clsControlLanguageHelper

    Friend WithEvents lblPassword As Label
    Friend WithEvents lblConfirm As Label
    Friend WithEvents txtPassword As TextBox
    Friend WithEvents txtConfirm As TextBox
    Friend WithEvents btOK As Button
    Friend WithEvents btCancel As Button

    Public Sub New()
        MyBase.New()
        Try
            TraceIn()
            Me.lblPassword = New Label With {.Name = "lblPassword", .Text = "Neues Passwort", .Location = New Point(8, 12), .Size = New Size(100, 16)}
            Me.lblConfirm = New Label With {.Name = "lblConfirm", .Text = "Bestätigung", .Location = New Point(8, 36), .Size = New Size(100, 16)}
            ' At most eight characters, as in the login dialog
            Me.txtPassword = New TextBox With {.Name = "txtPassword", .MaxLength = 8, .PasswordChar = "*"c, .Location = New Point(112, 8), .Size = New Size(153, 21)}
            ' Has the same limit as txtPassword, so both entries are capped at the same length
            ' before they are compared.
            Me.txtConfirm = New TextBox With {.Name = "txtConfirm", .MaxLength = 8, .PasswordChar = "*"c, .Location = New Point(112, 32), .Size = New Size(153, 21)}
            Me.btOK = New Button With {.Name = "btOK", .Text = "&OK", .Location = New Point(104, 64), .Size = New Size(81, 21)}
            Me.btCancel = New Button With {.Name = "btCancel", .Text = "&Abbruch", .Location = New Point(184, 64), .Size = New Size(81, 21)}
            Me.Controls.AddRange(New Control() {Me.lblPassword, Me.txtPassword, Me.lblConfirm, Me.txtConfirm, Me.btOK, Me.btCancel})
            Me.Name = "frmUserChangePassword"
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.ShowInTaskbar = False
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ClientSize = New Size(273, 93)
            ' Enter runs btOK_Click, so the mismatch check also applies to the keyboard path.
            Me.AcceptButton = Me.btOK
            ' Escape clicks btCancel, which only closes the form and leaves m_Cancel True.
            Me.CancelButton = Me.btCancel
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the dialog with the role as its title; only after OK is the result True and password
    ''' the new password.
    ''' </summary>
    Public Overloads Function ShowDialog(ByVal caption As String, ByRef password As String) As Boolean
        Try
            TraceIn()
            ' Resets the result before each showing, so an earlier OK on the same instance is not
            ' reported again.
            m_Cancel = True
            m_Language = New PWUtil.clsControlLanguageHelper(MainLanguage, Me, Nothing)
            Me.Text = caption
            ' Blocks until the form closes; the base DialogResult is ignored and the outcome comes
            ' from m_Cancel.
            MyBase.ShowDialog()
            ' On cancel the caller's password variable keeps its previous value.
            If Not m_Cancel Then password = m_Password
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
        Return Not m_Cancel
    End Function

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOK.Click
        Try
            TraceIn()
            ' On a mismatch only the message is shown; the form stays open and neither field is
            ' cleared.
            If txtPassword.Text <> txtConfirm.Text Then
                ShowMessage(MSG_PASSWORD_MISMATCH, PWID.PACTwareEnumMessageTypes.pwInformation, 0, "")
            Else
                ' Two empty fields are equal, so an empty password is accepted.
                m_Password = txtPassword.Text
                m_Cancel = False
                Me.Close()
            End If
            TraceOut()
        Catch ex As Exception
            ShowExeption(ex)
        End Try
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

End Class
