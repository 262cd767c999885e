<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOrgAdd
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
        Me.txtOrgname = New System.Windows.Forms.TextBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.lblOrgName = New System.Windows.Forms.Label()
        Me.txtContact = New System.Windows.Forms.TextBox()
        Me.lblContact = New System.Windows.Forms.Label()
        Me.txtPhone = New WinFormControls.txtPhoneInput()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout
        '
        'txtOrgname
        '
        Me.txtOrgname.AccessibleName = "Organization Name Text Box"
        Me.txtOrgname.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtOrgname.Location = New System.Drawing.Point(15, 31)
        Me.txtOrgname.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtOrgname.Name = "txtOrgname"
        Me.txtOrgname.Size = New System.Drawing.Size(361, 23)
        Me.txtOrgname.TabIndex = 1
        '
        'btnAdd
        '
        Me.btnAdd.AccessibleName = "Click this button to add the organization"
        Me.btnAdd.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.btnAdd.Location = New System.Drawing.Point(475, 71)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(89, 52)
        Me.btnAdd.TabIndex = 7
        Me.btnAdd.Text = "&Add"
        Me.btnAdd.UseVisualStyleBackColor = true
        '
        'lblOrgName
        '
        Me.lblOrgName.AutoSize = true
        Me.lblOrgName.Font = New System.Drawing.Font("Tahoma", 10!, System.Drawing.FontStyle.Bold)
        Me.lblOrgName.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblOrgName.Location = New System.Drawing.Point(12, 10)
        Me.lblOrgName.Name = "lblOrgName"
        Me.lblOrgName.Size = New System.Drawing.Size(140, 17)
        Me.lblOrgName.TabIndex = 0
        Me.lblOrgName.Text = "Organization Name"
        '
        'txtContact
        '
        Me.txtContact.AccessibleName = "Primary Contact Textbox"
        Me.txtContact.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtContact.Location = New System.Drawing.Point(382, 31)
        Me.txtContact.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtContact.Name = "txtContact"
        Me.txtContact.Size = New System.Drawing.Size(170, 23)
        Me.txtContact.TabIndex = 3
        '
        'lblContact
        '
        Me.lblContact.AutoSize = true
        Me.lblContact.Font = New System.Drawing.Font("Tahoma", 10!, System.Drawing.FontStyle.Bold)
        Me.lblContact.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblContact.Location = New System.Drawing.Point(382, 10)
        Me.lblContact.Name = "lblContact"
        Me.lblContact.Size = New System.Drawing.Size(120, 17)
        Me.lblContact.TabIndex = 2
        Me.lblContact.Text = "Primary Contact"
        '
        'txtPhone
        '
        Me.txtPhone.AccessibleName = "Organization Phone"
        Me.txtPhone.AllowPromptAsInput = false
        Me.txtPhone.AsciiOnly = true
        Me.txtPhone.ErrColor = System.Drawing.Color.Red
        Me.txtPhone.Font = New System.Drawing.Font("Tahoma", 10!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.txtPhone.FontColor = System.Drawing.Color.Black
        Me.txtPhone.ForeColor = System.Drawing.Color.Black
        Me.txtPhone.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtPhone.Location = New System.Drawing.Point(558, 30)
        Me.txtPhone.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtPhone.Mask = "(###) ###-####"
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.PromptChar = Global.Microsoft.VisualBasic.ChrW(95)
        Me.txtPhone.RejectInputOnFirstFailure = true
        Me.txtPhone.ResetOnPrompt = false
        Me.txtPhone.ResetOnSpace = false
        Me.txtPhone.SendTabAfterValid = true
        Me.txtPhone.Size = New System.Drawing.Size(111, 24)
        Me.txtPhone.TabIndex = 5
        Me.txtPhone.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtPhone.ToolTipText = ""
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = true
        Me.lblPhone.Font = New System.Drawing.Font("Tahoma", 10!, System.Drawing.FontStyle.Bold)
        Me.lblPhone.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblPhone.Location = New System.Drawing.Point(555, 10)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(52, 17)
        Me.lblPhone.TabIndex = 4
        Me.lblPhone.Text = "Phone"
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleName = "Click this button to cancel adding an organization"
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.btnCancel.ForeColor = System.Drawing.Color.Red
        Me.btnCancel.Location = New System.Drawing.Point(580, 71)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(89, 52)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = true
        '
        'frmOrgAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 16!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(677, 131)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtPhone)
        Me.Controls.Add(Me.txtContact)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.txtOrgname)
        Me.Controls.Add(Me.lblOrgName)
        Me.Controls.Add(Me.lblContact)
        Me.Controls.Add(Me.lblPhone)
        Me.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmOrgAdd"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Organization Quick Add Form"
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents txtOrgname As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lblOrgName As System.Windows.Forms.Label
    Friend WithEvents txtContact As System.Windows.Forms.TextBox
    Friend WithEvents lblContact As System.Windows.Forms.Label
    Friend WithEvents txtPhone As WinFormControls.txtPhoneInput
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
