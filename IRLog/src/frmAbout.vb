''' <summary>
''' The About box the main window's toolbar opens: the program's name and version.
''' </summary>
Public Class frmAbout

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = My.Resources.IR_log
        With My.Application.Info
            Me.Text = "About " & .ProductName
            Me.lblProduct.Text = .ProductName
            Me.lblVersion.Text = "Version " & .Version.ToString
        End With
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
