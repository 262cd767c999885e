''' <summary>
''' Asks for a changed password a second time. OK closes the dialog only when the text typed here
''' equals the password it was opened with; Cancel closes it with Cancel.
''' </summary>
Public Class PasswordConfirm
    Inherits Form

    ''' <summary>
    ''' The password the typed text must equal, set once by the constructor.
    ''' </summary>
    Private m_sPassword As String
    Private WithEvents txtConfirm As New PasswordTextBox
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button
    Private lblPrompt As New Label

    Public Sub New(ByVal password As String)
        MyBase.New()
        m_sPassword = password

        Me.Text = "Confirm Password"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(320, 110)

        lblPrompt.Text = "Please type the password again to confirm it:"
        lblPrompt.SetBounds(12, 12, 296, 20)
        txtConfirm.ShowConfirm = False
        txtConfirm.SetBounds(12, 36, 296, 24)
        btnOK.Text = "OK"
        btnOK.SetBounds(152, 72, 75, 26)
        btnCancel.Text = "Cancel"
        btnCancel.SetBounds(233, 72, 75, 26)
        ' Cancel closes the modal dialog through its DialogResult alone. OK has none, so the
        ' dialog closes on OK only when btnOK_Click sets DialogResult.
        btnCancel.DialogResult = DialogResult.Cancel

        Me.Controls.AddRange(New Control() {lblPrompt, txtConfirm, btnOK, btnCancel})
        ' Enter runs btnOK_Click and Escape presses Cancel.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Passing False makes the match case-sensitive. Setting DialogResult on a modal form
        ' closes it with that result.
        If String.Compare(txtConfirm.Text, m_sPassword, False) = 0 Then
            Me.DialogResult = DialogResult.OK
        Else
            MessageBox.Show(Me, "The passwords do not match. Please try again.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtConfirm.Reset()
            ' Focus returns to the box so the user can type the password again at once.
            txtConfirm.Focus()
        End If
    End Sub
End Class
