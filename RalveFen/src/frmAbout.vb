''' <summary>
''' Help > About: the program's name and version.
''' </summary>
Public Class frmAbout

    Public Sub New()
        Me.InitializeComponent()
        Me.Icon = My.Resources.ManagerIcon
        Me.Text = "About " & Application.ProductName
        Me.lblProduct.Text = Application.ProductName
        Me.lblVersion.Text = "Version " & Application.ProductVersion
    End Sub

End Class
