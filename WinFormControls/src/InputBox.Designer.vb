<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputBox
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.pnlMiddle = New System.Windows.Forms.Panel()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.txtPhoneNumber = New WinFormControls.txtPhoneInput()
        Me.txtSSN = New WinFormControls.txtSocialInput()
        Me.txtNumeric = New WinFormControls.txtNumericInput()
        Me.txtPassword = New WinFormControls.PasswordTextBox(Me.components)
        Me.pnlBottom.SuspendLayout()
        Me.pnlMiddle.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.AutoSize = True
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        Me.pnlBottom.Controls.Add(Me.btnOK)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 150)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(481, 53)
        Me.pnlBottom.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(351, 11)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 37)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.AutoSize = True
        Me.btnOK.Location = New System.Drawing.Point(213, 11)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(112, 37)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'pnlMiddle
        '
        Me.pnlMiddle.AutoSize = True
        Me.pnlMiddle.Controls.Add(Me.txtText)
        Me.pnlMiddle.Controls.Add(Me.txtPhoneNumber)
        Me.pnlMiddle.Controls.Add(Me.txtSSN)
        Me.pnlMiddle.Controls.Add(Me.txtNumeric)
        Me.pnlMiddle.Controls.Add(Me.txtPassword)
        Me.pnlMiddle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMiddle.Location = New System.Drawing.Point(0, 97)
        Me.pnlMiddle.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnlMiddle.Name = "pnlMiddle"
        Me.pnlMiddle.Padding = New System.Windows.Forms.Padding(9, 10, 9, 10)
        Me.pnlMiddle.Size = New System.Drawing.Size(481, 53)
        Me.pnlMiddle.TabIndex = 0
        '
        'txtText
        '
        Me.txtText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtText.Location = New System.Drawing.Point(9, 10)
        Me.txtText.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(463, 33)
        Me.txtText.TabIndex = 4
        Me.txtText.Visible = False
        '
        'lblPrompt
        '
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPrompt.Location = New System.Drawing.Point(65, 0)
        Me.lblPrompt.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.lblPrompt.Name = "lblPrompt"
        Me.lblPrompt.Padding = New System.Windows.Forms.Padding(3)
        Me.lblPrompt.Size = New System.Drawing.Size(144, 27)
        Me.lblPrompt.TabIndex = 0
        Me.lblPrompt.Text = "Please enter value:"
        '
        'pbIcon
        '
        Me.pbIcon.Dock = System.Windows.Forms.DockStyle.Left
        Me.pbIcon.Location = New System.Drawing.Point(0, 0)
        Me.pbIcon.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(65, 97)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbIcon.TabIndex = 1
        Me.pbIcon.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.lblPrompt)
        Me.Panel1.Controls.Add(Me.pbIcon)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(481, 97)
        Me.Panel1.TabIndex = 2
        '
        'txtPhoneNumber
        '
        Me.txtPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPhoneNumber.ErrColor = System.Drawing.Color.Red
        Me.txtPhoneNumber.FontColor = System.Drawing.Color.Black
        Me.txtPhoneNumber.Location = New System.Drawing.Point(9, 10)
        Me.txtPhoneNumber.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPhoneNumber.Mask = "(999) 000-0000"
        Me.txtPhoneNumber.Name = "txtPhoneNumber"
        Me.txtPhoneNumber.PromptChar = Global.Microsoft.VisualBasic.ChrW(95)
        Me.txtPhoneNumber.Size = New System.Drawing.Size(463, 29)
        Me.txtPhoneNumber.TabIndex = 3
        Me.txtPhoneNumber.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtPhoneNumber.ToolTipText = ""
        Me.txtPhoneNumber.Visible = False
        '
        'txtSSN
        '
        Me.txtSSN.AllowPromptAsInput = False
        Me.txtSSN.AsciiOnly = True
        Me.txtSSN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSSN.ErrColor = System.Drawing.Color.Red
        Me.txtSSN.FontColor = System.Drawing.Color.Black
        Me.txtSSN.ForeColor = System.Drawing.Color.Black
        Me.txtSSN.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtSSN.Location = New System.Drawing.Point(9, 10)
        Me.txtSSN.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtSSN.Mask = "###-##-####"
        Me.txtSSN.Name = "txtSSN"
        Me.txtSSN.PromptChar = Global.Microsoft.VisualBasic.ChrW(95)
        Me.txtSSN.RejectInputOnFirstFailure = True
        Me.txtSSN.ResetOnPrompt = False
        Me.txtSSN.ResetOnSpace = False
        Me.txtSSN.Size = New System.Drawing.Size(463, 29)
        Me.txtSSN.TabIndex = 2
        Me.txtSSN.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtSSN.ToolTipText = ""
        Me.txtSSN.UnmaskedText = ""
        Me.txtSSN.Visible = False
        '
        'txtNumeric
        '
        Me.txtNumeric.AllowZero = True
        Me.txtNumeric.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNumeric.Location = New System.Drawing.Point(9, 10)
        Me.txtNumeric.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtNumeric.Name = "txtNumeric"
        Me.txtNumeric.Size = New System.Drawing.Size(463, 29)
        Me.txtNumeric.TabIndex = 1
        Me.txtNumeric.Visible = False
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.AllowBlank = True
        Me.txtPassword.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPassword.Location = New System.Drawing.Point(9, 10)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(9679)
        Me.txtPassword.ShowConfirm = True
        Me.txtPassword.Size = New System.Drawing.Size(463, 29)
        Me.txtPassword.TabIndex = 0
        Me.txtPassword.Visible = False
        '
        'InputBox
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 21.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(481, 203)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMiddle)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlBottom)
        Me.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "InputBox"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBottom.PerformLayout()
        Me.pnlMiddle.ResumeLayout(False)
        Me.pnlMiddle.PerformLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents pnlMiddle As System.Windows.Forms.Panel
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents txtPassword As PasswordTextBox
    Friend WithEvents txtNumeric As txtNumericInput
    Friend WithEvents txtSSN As txtSocialInput
    Friend WithEvents txtPhoneNumber As txtPhoneInput
    Friend WithEvents txtText As TextBox
    Friend WithEvents pbIcon As PictureBox
    Friend WithEvents Panel1 As Panel
End Class
