' Checks a remote address for a newer version of the application and lets the user install it from
' this form. On load it first builds a 16x16 check-mark bitmap, then starts an asynchronous
' version check. The completion handler moves onto the UI thread and shows the remote version. It
' then either places the check mark beside the install button or shows that button. It keeps the
' checker so that a later install click can download through it.
Imports System.Configuration
Imports GARVADOR.WindowsForms
Imports fenvibex.VersionCheck.Core

Public Class frmUpdate
    Dim oApp As cApp
    ''' <summary>
    ''' Set only when a check returns a version, so the install click does nothing until then.
    ''' </summary>
    Dim m_cvIRLog As CheckVersion = Nothing
    Dim bmpOK As Bitmap = Nothing

    Private Sub CheckIRLog()

        Me.lblVersionIRLog.Text = Me.oApp.DisplayVersion
        Me.btnInstallIRLog.Visible = False
        ' The download is left to the install button, so the check only compares versions.
        Dim cv As New CheckVersion(ConfigurationManager.AppSettings("VersionCheckUrl"), Platform.FTP)
        cv.DownloadAutomatically = False
        cv.CloseDownloadFormAutomatically = True
        AddHandler cv.CheckVersionComplete, AddressOf checkCompleteIRLog
        cv.CheckAsync(True)

    End Sub

    Private Sub frmUpdate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This bitmap must exist before CheckIRLog starts, because the completion handler may pass
        ' it to addOKImage.
        bmpOK = New Bitmap(16, 16)
        Dim g As Graphics = Graphics.FromImage(bmpOK)
        Using bmpIcon As Bitmap = My.Resources.GreenCheck.ToBitmap
            g.DrawImage(bmpIcon, 0, 0, 16, 16)
        End Using
        g.Dispose()
        CheckIRLog()
    End Sub

    Private Delegate Sub dg_checkComplete(ByVal sender As CheckVersion, ByVal setupStarted As Boolean,
                                          ByVal downloadSuccessful As Boolean)
    Private Sub checkCompleteIRLog(ByVal sender As CheckVersion, ByVal setupStarted As Boolean, ByVal downloadSuccessful As Boolean)
        ' The check completes off the UI thread, so this re-enters the same method on the UI
        ' thread with the same arguments.
        If Me.InvokeRequired Then
            Dim d As New dg_checkComplete(AddressOf checkCompleteIRLog)
            Me.BeginInvoke(d, sender, setupStarted, downloadSuccessful)
        Else
            If sender.NewVersion IsNot Nothing Then
                Me.lblCurrentIRLog.Text = sender.NewVersion.Version.ToString
                If sender.IsCurrent Then
                    Me.addOKImage(Me.btnInstallIRLog.Location)
                    Me.btnInstallIRLog.Visible = False
                Else
                    Me.btnInstallIRLog.Visible = True
                End If
                Me.m_cvIRLog = sender
            Else
                Me.lblCurrentIRLog.Text = "UNKNOWN"
            End If
            ' If no version was found, the status text stays unchanged unless an earlier check
            ' succeeded.
            If Me.m_cvIRLog IsNot Nothing Then
                Me.statusText.Text = "Check complete."
            End If
        End If
    End Sub

    Public Sub New(ByRef _App As cApp)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = My.Resources.IR_log
        Me.oApp = _App
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnInstallIRLog_Click(sender As Object, e As EventArgs) Handles btnInstallIRLog.Click
        If Not Me.m_cvIRLog Is Nothing Then
            ' A True result ends the whole application, not just this form.
            If m_cvIRLog.DownloadCurrent(Me) Then
                System.Windows.Forms.Application.Exit()
            End If
        End If
    End Sub

    Private Sub addOKImage(ByVal startLocation As Point)
        ' The image is shifted by 16 minus the label height, for example 16 - 13 = 3 pixels down.
        ' The control name repeats that vertical position, such as pbOK3.
        Dim vertPos As Integer = startLocation.Y + (16 - Me.lblVersionIRLog.Height)
        Dim sNewName As String = String.Format("pbOK{0}", vertPos.ToString("#0"))
        Dim PBox As New PictureBox
        With PBox
            .Name = sNewName
            .Image = Me.bmpOK
            .Size = New Drawing.Size(16, 16)
            .Location = New Drawing.Point(startLocation.X, vertPos)
            Me.Controls.Add(PBox)
            .BringToFront()
        End With
    End Sub

End Class
