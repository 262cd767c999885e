<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFTPConfig
    Inherits GARVADOR.WindowsForms.GARVADORForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblInstallationDirectory = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtSiteID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtPassword = New WinFormControls.PasswordTextBox(Me.components)
        Me.txtFTPUsername = New System.Windows.Forms.TextBox()
        Me.txtInstallationDirectory = New System.Windows.Forms.TextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInstallationDirectory
        '
        Me.lblInstallationDirectory.AccessibleName = "Installation Directory"
        Me.lblInstallationDirectory.Enabled = False
        Me.lblInstallationDirectory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInstallationDirectory.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblInstallationDirectory.Location = New System.Drawing.Point(-4, 61)
        Me.lblInstallationDirectory.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblInstallationDirectory.Name = "lblInstallationDirectory"
        Me.lblInstallationDirectory.Size = New System.Drawing.Size(141, 20)
        Me.lblInstallationDirectory.TabIndex = 1
        Me.lblInstallationDirectory.Text = "FTP &Directory"
        Me.lblInstallationDirectory.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblInstallationDirectory.Visible = False
        '
        'lblUserName
        '
        Me.lblUserName.AccessibleName = "F T P Username"
        Me.lblUserName.Enabled = False
        Me.lblUserName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblUserName.Location = New System.Drawing.Point(7, 81)
        Me.lblUserName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(141, 20)
        Me.lblUserName.TabIndex = 3
        Me.lblUserName.Text = "FTP &Username"
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblUserName.Visible = False
        '
        'lblPassword
        '
        Me.lblPassword.AccessibleName = "F T P Password"
        Me.lblPassword.Enabled = False
        Me.lblPassword.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblPassword.Location = New System.Drawing.Point(7, 115)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(141, 20)
        Me.lblPassword.TabIndex = 5
        Me.lblPassword.Text = "FTP &Password"
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblPassword.Visible = False
        '
        'txtSiteID
        '
        Me.txtSiteID.AccessibleDescription = ""
        Me.txtSiteID.AccessibleName = "Site I D"
        Me.txtSiteID.Location = New System.Drawing.Point(288, 32)
        Me.txtSiteID.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtSiteID.MaxLength = 6
        Me.txtSiteID.Name = "txtSiteID"
        Me.txtSiteID.Size = New System.Drawing.Size(161, 22)
        Me.txtSiteID.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AccessibleName = "Site I D"
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(139, 32)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 20)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "&Site ID"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.AllowBlank = True
        Me.txtPassword.AllowCopy = False
        Me.txtPassword.Enabled = False
        Me.txtPassword.Location = New System.Drawing.Point(156, 114)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.txtPassword.ShowConfirm = True
        Me.txtPassword.Size = New System.Drawing.Size(161, 22)
        Me.txtPassword.TabIndex = 6
        Me.txtPassword.Visible = False
        '
        'txtFTPUsername
        '
        Me.txtFTPUsername.Enabled = False
        Me.txtFTPUsername.Location = New System.Drawing.Point(156, 92)
        Me.txtFTPUsername.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtFTPUsername.Name = "txtFTPUsername"
        Me.txtFTPUsername.Size = New System.Drawing.Size(161, 22)
        Me.txtFTPUsername.TabIndex = 4
        Me.txtFTPUsername.Visible = False
        '
        'txtInstallationDirectory
        '
        Me.txtInstallationDirectory.Enabled = False
        Me.txtInstallationDirectory.Location = New System.Drawing.Point(156, 62)
        Me.txtInstallationDirectory.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtInstallationDirectory.Name = "txtInstallationDirectory"
        Me.txtInstallationDirectory.Size = New System.Drawing.Size(504, 22)
        Me.txtInstallationDirectory.TabIndex = 2
        Me.txtInstallationDirectory.Visible = False
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 148)
        Me.pnlButtons.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(681, 80)
        Me.pnlButtons.TabIndex = 7
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOK.Location = New System.Drawing.Point(435, 7)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(119, 64)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnCancel.Location = New System.Drawing.Point(553, 7)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(119, 64)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'frmFTPConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 228)
        Me.Controls.Add(Me.txtSiteID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblInstallationDirectory)
        Me.Controls.Add(Me.txtFTPUsername)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.txtInstallationDirectory)
        Me.Controls.Add(Me.lblPassword)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.MinimumSize = New System.Drawing.Size(697, 261)
        Me.Name = "frmFTPConfig"
        Me.Text = "FTP Config"
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblInstallationDirectory As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtFTPUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtInstallationDirectory As System.Windows.Forms.TextBox

    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtPassword As WinFormControls.PasswordTextBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSiteID As System.Windows.Forms.TextBox
End Class
