<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmError
    Inherits System.Windows.Forms.Form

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
        Me.txtException = New System.Windows.Forms.TextBox()
        Me.btnClipboard = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lnkEmail = New System.Windows.Forms.LinkLabel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtAdditional = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtException
        '
        Me.txtException.Location = New System.Drawing.Point(12, 25)
        Me.txtException.Multiline = True
        Me.txtException.Name = "txtException"
        Me.txtException.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtException.Size = New System.Drawing.Size(478, 144)
        Me.txtException.TabIndex = 2
        Me.txtException.WordWrap = False
        '
        'btnClipboard
        '
        Me.btnClipboard.Location = New System.Drawing.Point(251, 339)
        Me.btnClipboard.Name = "btnClipboard"
        Me.btnClipboard.Size = New System.Drawing.Size(130, 36)
        Me.btnClipboard.TabIndex = 6
        Me.btnClipboard.Text = "&Copy to Clipboard"
        Me.btnClipboard.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(396, 339)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(94, 36)
        Me.btnExit.TabIndex = 0
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'lnkEmail
        '
        Me.lnkEmail.AutoSize = True
        Me.lnkEmail.Location = New System.Drawing.Point(12, 351)
        Me.lnkEmail.Name = "lnkEmail"
        Me.lnkEmail.Size = New System.Drawing.Size(144, 13)
        Me.lnkEmail.TabIndex = 5
        Me.lnkEmail.TabStop = True
        Me.lnkEmail.Text = "Click to Send Details to fenvibex"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(184, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "The following exception has occured:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 188)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(111, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Additional Information:"
        '
        'txtAdditional
        '
        Me.txtAdditional.Location = New System.Drawing.Point(12, 204)
        Me.txtAdditional.Multiline = True
        Me.txtAdditional.Name = "txtAdditional"
        Me.txtAdditional.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtAdditional.Size = New System.Drawing.Size(478, 129)
        Me.txtAdditional.TabIndex = 4
        Me.txtAdditional.WordWrap = False
        '
        'frmError
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 384)
        Me.Controls.Add(Me.txtAdditional)
        Me.Controls.Add(Me.lnkEmail)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnClipboard)
        Me.Controls.Add(Me.txtException)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmError"
        Me.Text = " Error"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtException As System.Windows.Forms.TextBox
    Friend WithEvents btnClipboard As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lnkEmail As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtAdditional As System.Windows.Forms.TextBox
End Class
