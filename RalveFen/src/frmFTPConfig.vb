''' <summary>
''' Edits the site ID, FTP username and password, and installation directory held on GarvadorApp.
''' When the form loads, the text boxes are filled from those settings. When it closes with OK,
''' their contents are written back, so the form reads and writes the same shared state.
''' </summary>
Public Class frmFTPConfig
    Public Sub New(ByRef _App As GARVADOR.WindowsForms.cApp)

        MyBase.New(_App, My.Resources.ManagerIcon)

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only an OK close saves; Cancel or closing the window leaves the settings unchanged.
    ''' </summary>
    Private Sub frmFTPConfig_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            ' An empty or non-numeric site ID such as "abc" is stored as 0 rather than raising an
            ' error. Numeric text goes through CInt, so "12.6" becomes 13.
            If Me.txtSiteID.Text = Nothing OrElse Not IsNumeric(Me.txtSiteID.Text) Then
                GarvadorApp.SiteID = 0
            Else
                GarvadorApp.SiteID = CInt(Me.txtSiteID.Text)
            End If
            GarvadorApp.FtpUsername = Me.txtFTPUsername.Text
            GarvadorApp.FtpPassword = Me.txtPassword.Text
            GarvadorApp.InstallationDirectory = Me.txtInstallationDirectory.Text
        End If
    End Sub

    Private Sub frmFTPConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        bindform()
    End Sub

    Private Sub bindform()
        Me.txtSiteID.Text = GarvadorApp.SiteID
        Me.txtFTPUsername.Text = GarvadorApp.FtpUsername
        Me.txtPassword.Text = GarvadorApp.FtpPassword
        Me.txtInstallationDirectory.Text = GarvadorApp.InstallationDirectory
    End Sub
End Class
