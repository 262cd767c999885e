<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbServerAccess As System.Windows.Forms.RadioButton
    Friend WithEvents rbServerSQL As System.Windows.Forms.RadioButton
    Friend WithEvents ChooseAccessFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtAccessFilePath As System.Windows.Forms.TextBox
    Friend WithEvents btnChoosePath As System.Windows.Forms.Button
    Friend WithEvents txtSQLServer As System.Windows.Forms.TextBox
    Friend WithEvents txtSQLDatabase As System.Windows.Forms.TextBox
    Friend WithEvents txtSQLUser As System.Windows.Forms.TextBox
    Friend WithEvents txtSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnTestSQL As System.Windows.Forms.Button
    Friend WithEvents chkWindowsAuth As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    '  Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbServerAccess = New System.Windows.Forms.RadioButton()
        Me.rbServerSQL = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ChooseAccessFile = New System.Windows.Forms.OpenFileDialog()
        Me.txtAccessFilePath = New System.Windows.Forms.TextBox()
        Me.btnChoosePath = New System.Windows.Forms.Button()
        Me.txtSQLServer = New System.Windows.Forms.TextBox()
        Me.txtSQLDatabase = New System.Windows.Forms.TextBox()
        Me.txtSQLUser = New System.Windows.Forms.TextBox()
        Me.txtSQLPassword = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnTestSQL = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkWindowsAuth = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnRemoteAssistance = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rbServerAccess
        '
        Me.rbServerAccess.Location = New System.Drawing.Point(24, 31)
        Me.rbServerAccess.Name = "rbServerAccess"
        Me.rbServerAccess.Size = New System.Drawing.Size(152, 24)
        Me.rbServerAccess.TabIndex = 0
        Me.rbServerAccess.Text = "Microsoft &Access"
        '
        'rbServerSQL
        '
        Me.rbServerSQL.Location = New System.Drawing.Point(24, 95)
        Me.rbServerSQL.Name = "rbServerSQL"
        Me.rbServerSQL.Size = New System.Drawing.Size(104, 24)
        Me.rbServerSQL.TabIndex = 1
        Me.rbServerSQL.Text = "&SQL Server"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(200, 23)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Choose Database:"
        '
        'ChooseAccessFile
        '
        Me.ChooseAccessFile.DefaultExt = """.mdb"""
        Me.ChooseAccessFile.FileName = "GARVADOR File Server"
        Me.ChooseAccessFile.Filter = "Microsoft Access Files|*.mdb;*.mde;*.accdb;*.accde"
        Me.ChooseAccessFile.InitialDirectory = "c:\GARVADOR Database"
        Me.ChooseAccessFile.Title = "Select Database Location"
        '
        'txtAccessFilePath
        '
        Me.txtAccessFilePath.Location = New System.Drawing.Point(32, 63)
        Me.txtAccessFilePath.Name = "txtAccessFilePath"
        Me.txtAccessFilePath.Size = New System.Drawing.Size(256, 21)
        Me.txtAccessFilePath.TabIndex = 3
        '
        'btnChoosePath
        '
        Me.btnChoosePath.Location = New System.Drawing.Point(296, 61)
        Me.btnChoosePath.Name = "btnChoosePath"
        Me.btnChoosePath.Size = New System.Drawing.Size(24, 24)
        Me.btnChoosePath.TabIndex = 4
        Me.btnChoosePath.Text = "..."
        '
        'txtSQLServer
        '
        Me.txtSQLServer.Location = New System.Drawing.Point(98, 119)
        Me.txtSQLServer.Name = "txtSQLServer"
        Me.txtSQLServer.Size = New System.Drawing.Size(152, 21)
        Me.txtSQLServer.TabIndex = 5
        '
        'txtSQLDatabase
        '
        Me.txtSQLDatabase.Location = New System.Drawing.Point(98, 151)
        Me.txtSQLDatabase.Name = "txtSQLDatabase"
        Me.txtSQLDatabase.Size = New System.Drawing.Size(152, 21)
        Me.txtSQLDatabase.TabIndex = 6
        '
        'txtSQLUser
        '
        Me.txtSQLUser.Location = New System.Drawing.Point(98, 207)
        Me.txtSQLUser.Name = "txtSQLUser"
        Me.txtSQLUser.Size = New System.Drawing.Size(152, 21)
        Me.txtSQLUser.TabIndex = 7
        '
        'txtSQLPassword
        '
        Me.txtSQLPassword.Location = New System.Drawing.Point(98, 239)
        Me.txtSQLPassword.Name = "txtSQLPassword"
        Me.txtSQLPassword.Size = New System.Drawing.Size(152, 21)
        Me.txtSQLPassword.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(29, 122)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 16)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Server:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(29, 154)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 16)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Database:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 210)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 16)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "UserName:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(29, 242)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 16)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Password:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'btnTestSQL
        '
        Me.btnTestSQL.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnTestSQL.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestSQL.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnTestSQL.Location = New System.Drawing.Point(12, 286)
        Me.btnTestSQL.Name = "btnTestSQL"
        Me.btnTestSQL.Size = New System.Drawing.Size(116, 32)
        Me.btnTestSQL.TabIndex = 13
        Me.btnTestSQL.Text = "Test Connection"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(240, 286)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 32)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "&Cancel"
        '
        'chkWindowsAuth
        '
        Me.chkWindowsAuth.Location = New System.Drawing.Point(98, 183)
        Me.chkWindowsAuth.Name = "chkWindowsAuth"
        Me.chkWindowsAuth.Size = New System.Drawing.Size(184, 16)
        Me.chkWindowsAuth.TabIndex = 16
        Me.chkWindowsAuth.Text = "Use Windows Authentication"
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnOK.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(152, 286)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(80, 32)
        Me.btnOK.TabIndex = 18
        Me.btnOK.Text = "&OK"
        '
        'btnRemoteAssistance
        '
        Me.btnRemoteAssistance.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnRemoteAssistance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoteAssistance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRemoteAssistance.Location = New System.Drawing.Point(66, 335)
        Me.btnRemoteAssistance.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRemoteAssistance.Name = "btnRemoteAssistance"
        Me.btnRemoteAssistance.Size = New System.Drawing.Size(192, 22)
        Me.btnRemoteAssistance.TabIndex = 19
        Me.btnRemoteAssistance.Text = "Request Remote Assistance"
        Me.btnRemoteAssistance.UseVisualStyleBackColor = True
        '
        'frmConnect
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(334, 366)
        Me.Controls.Add(Me.btnRemoteAssistance)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkWindowsAuth)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnTestSQL)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtSQLPassword)
        Me.Controls.Add(Me.txtSQLUser)
        Me.Controls.Add(Me.txtSQLDatabase)
        Me.Controls.Add(Me.txtSQLServer)
        Me.Controls.Add(Me.btnChoosePath)
        Me.Controls.Add(Me.txtAccessFilePath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.rbServerSQL)
        Me.Controls.Add(Me.rbServerAccess)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmConnect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Database Connection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnRemoteAssistance As Button
End Class
