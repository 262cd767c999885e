' Partial form class that holds a shared in-progress flag, an application reference and an
' event-raising FTP client. When loaded outside the designer it removes the lbl control, and it
' always sets the form icon.
Imports fenvibex.DataTools
Imports fenvibex.DataTools.Ftp
Imports fenvibex.TaskScheduler
Imports GARVADOR.WindowsForms

Partial Public Class TransferDataForm
    Public Shared InProgress As Boolean = False
    Protected GarvadorApp As cApp
    Protected WithEvents m_FtpClient As FtpClient

    Private Sub TransferDataForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            Me.Controls.Remove(lbl)
        End If
        Me.Icon = My.Resources.Internet
    End Sub

End Class
