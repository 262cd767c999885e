' Shows an error dialog whose text comes from either an exception or a plain message, plus
' optional extra detail. The user can copy the error text to the clipboard, open a prefilled
' support email in the default email client, or close the form. Each constructor fills the text
' boxes once, and the handlers only read them afterwards.
Imports fenvibex.DataTools

Public Class frmError

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub
    
    Private Sub btnClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipboard.Click
        Clipboard.Clear()
        ' Only the main error text is copied; the additional-info box is left out.
        Clipboard.SetText(txtException.Text)
    End Sub

    Public Sub New(ByVal ex As Exception, Optional ByVal ExitButtonText As String = "E&xit")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        btnExit.Text = ExitButtonText

        ' Exception.ToString gives the type, message and stack trace, so the full trace is shown
        ' and later copied or emailed.
        txtException.Text = ex.ToString
        btnClipboard.Focus()
    End Sub

    ''' <summary>
    ''' This overload also sets the error icon and fills the additional-info box, which the
    ''' exception overload leaves as designed.
    ''' </summary>
    Public Sub New(ByVal msg As String, Optional ByVal additionalInfo As String = "", Optional ByVal ExitButtonText As String = "E&xit")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.Icon = My.Resources.Computer_Error
        btnExit.Text = ExitButtonText
        txtException.Text = msg
        txtAdditional.Text = additionalInfo
        btnClipboard.Focus()
    End Sub

    Private Sub lnkEmail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkEmail.LinkClicked
        ' Index 3 is the newline, so the body reads "App v.1.0", blank line, error text, blank
        ' line, additional info, then a final newline.
        EmailFunctions.DefaultEmailClient.OpenNewEmail("techsupport@fenvibex.com",
                                             "Exception: " & Application.ProductName,
                                             String.Format("{0} v.{1}{3}{3}{2}{3}{3}{4}{3}",
                                                                 Application.ProductName,
                                                                 Application.ProductVersion,
                                                                 txtException.Text,
                                                                 Environment.NewLine,
                                                                 txtAdditional.Text),
                                             Nothing,
                                             Nothing
                                             )
    End Sub
End Class
