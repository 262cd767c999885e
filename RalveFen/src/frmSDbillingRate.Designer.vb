<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSDbillingRate
	Inherits GARVADOR.WindowsForms.GARVADORForm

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
		Me.Label1 = New System.Windows.Forms.Label()
		Me.txtRate = New System.Windows.Forms.TextBox()
		Me.btnSave = New System.Windows.Forms.Button()
		Me.btnclearRate = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(27, 28)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(295, 24)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "Please Enter the New Billing Rate:"
		'
		'txtRate
		'
		Me.txtRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtRate.Location = New System.Drawing.Point(108, 74)
		Me.txtRate.Name = "txtRate"
		Me.txtRate.Size = New System.Drawing.Size(100, 29)
		Me.txtRate.TabIndex = 1
		'
		'btnSave
		'
		Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnSave.Location = New System.Drawing.Point(233, 64)
		Me.btnSave.Name = "btnSave"
		Me.btnSave.Size = New System.Drawing.Size(89, 52)
		Me.btnSave.TabIndex = 2
		Me.btnSave.Text = "Save Rate"
		Me.btnSave.UseVisualStyleBackColor = True
		'
		'btnclearRate
		'
		Me.btnclearRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnclearRate.Location = New System.Drawing.Point(233, 122)
		Me.btnclearRate.Name = "btnclearRate"
		Me.btnclearRate.Size = New System.Drawing.Size(89, 52)
		Me.btnclearRate.TabIndex = 3
		Me.btnclearRate.Text = "Cancel"
		Me.btnclearRate.UseVisualStyleBackColor = True
		'
		'frmSDbillingRate
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(350, 178)
		Me.Controls.Add(Me.btnclearRate)
		Me.Controls.Add(Me.btnSave)
		Me.Controls.Add(Me.txtRate)
		Me.Controls.Add(Me.Label1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmSDbillingRate"
		Me.Text = "New South Dakota Billing Rate"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtRate As System.Windows.Forms.TextBox
	Friend WithEvents btnSave As System.Windows.Forms.Button
	Friend WithEvents btnclearRate As System.Windows.Forms.Button
End Class
