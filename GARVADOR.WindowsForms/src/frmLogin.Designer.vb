<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents acUser As WinFormControls.AutoCompleteComboBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnChangeConnection As System.Windows.Forms.Button
    Friend WithEvents lblSiteName As System.Windows.Forms.Label
    Friend WithEvents btnRemoteAssistance As System.Windows.Forms.Button
    Friend WithEvents lblPrompt As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.acUser = New WinFormControls.AutoCompleteComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblSiteName = New System.Windows.Forms.Label()
        Me.btnChangeConnection = New System.Windows.Forms.Button()
        Me.btnRemoteAssistance = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(31, 131)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 40)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(158, 131)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 40)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtPassword.Location = New System.Drawing.Point(46, 91)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(192, 24)
        Me.txtPassword.TabIndex = 4
        '
        'lblUser
        '
        Me.lblUser.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblUser.Location = New System.Drawing.Point(46, 11)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(184, 23)
        Me.lblUser.TabIndex = 1
        Me.lblUser.Text = "&User"
        '
        'lblPassword
        '
        Me.lblPassword.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPassword.Location = New System.Drawing.Point(46, 67)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(100, 23)
        Me.lblPassword.TabIndex = 3
        Me.lblPassword.Text = "&Password"
        '
        'lblPrompt
        '
        Me.lblPrompt.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblPrompt.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblPrompt.Location = New System.Drawing.Point(0, 0)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Size = New System.Drawing.Size(285, 85)
        Me.lblPrompt.TabIndex = 9
        Me.lblPrompt.Text = "Your UserName <username> was not found in the database.  Please select from the f" & _
    "ollowing users or contact your local system administrator."
        Me.lblPrompt.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblUser)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.lblPassword)
        Me.Panel1.Controls.Add(Me.acUser)
        Me.Panel1.Controls.Add(Me.txtPassword)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 85)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(285, 177)
        Me.Panel1.TabIndex = 0
        '
        'acUser
        '
        Me.acUser.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acUser.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.acUser.Location = New System.Drawing.Point(46, 35)
        Me.acUser.Name = "acUser"
        Me.acUser.Size = New System.Drawing.Size(192, 24)
        Me.acUser.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnRemoteAssistance)
        Me.Panel2.Controls.Add(Me.lblSiteName)
        Me.Panel2.Controls.Add(Me.btnChangeConnection)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 262)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(285, 76)
        Me.Panel2.TabIndex = 7
        '
        'lblSiteName
        '
        Me.lblSiteName.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSiteName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSiteName.Location = New System.Drawing.Point(0, 0)
        Me.lblSiteName.Name = "lblSiteName"
        Me.lblSiteName.Size = New System.Drawing.Size(285, 16)
        Me.lblSiteName.TabIndex = 9
        Me.lblSiteName.Text = "Site Name"
        Me.lblSiteName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnChangeConnection
        '
        Me.btnChangeConnection.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnChangeConnection.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChangeConnection.ForeColor = System.Drawing.Color.Blue
        Me.btnChangeConnection.Location = New System.Drawing.Point(34, 18)
        Me.btnChangeConnection.Margin = New System.Windows.Forms.Padding(0)
        Me.btnChangeConnection.Name = "btnChangeConnection"
        Me.btnChangeConnection.Size = New System.Drawing.Size(217, 22)
        Me.btnChangeConnection.TabIndex = 8
        Me.btnChangeConnection.Text = "Change Connection Information"
        Me.btnChangeConnection.UseVisualStyleBackColor = True
        '
        'btnRemoteAssistance
        '
        Me.btnRemoteAssistance.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRemoteAssistance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoteAssistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRemoteAssistance.Location = New System.Drawing.Point(46, 47)
        Me.btnRemoteAssistance.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRemoteAssistance.Name = "btnRemoteAssistance"
        Me.btnRemoteAssistance.Size = New System.Drawing.Size(192, 22)
        Me.btnRemoteAssistance.TabIndex = 10
        Me.btnRemoteAssistance.Text = "Request Remote Assistance"
        Me.btnRemoteAssistance.UseVisualStyleBackColor = True
        '
        'frmLogin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 16)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(285, 338)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblPrompt)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
