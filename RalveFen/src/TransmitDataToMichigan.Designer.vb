<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransmitDataToMichigan
    Inherits RalveFen.TransferDataForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TransmitDataToMichigan))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblStep5 = New System.Windows.Forms.Label()
        Me.lblStep4 = New System.Windows.Forms.Label()
        Me.lblStep3 = New System.Windows.Forms.Label()
        Me.progress = New WinFormControls.ProgressBarEx()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lblStep2 = New System.Windows.Forms.Label()
        Me.lblStep1 = New System.Windows.Forms.Label()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.GripMargin = New System.Windows.Forms.Padding(0)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 220)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(429, 22)
        Me.StatusStrip1.SizingGrip = False
        Me.StatusStrip1.TabIndex = 17
        '
        'statusLabel
        '
        Me.statusLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(414, 17)
        Me.statusLabel.Spring = True
        '
        'lblStep5
        '
        Me.lblStep5.AutoEllipsis = True
        Me.lblStep5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep5.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStep5.Location = New System.Drawing.Point(26, 91)
        Me.lblStep5.Name = "lblStep5"
        Me.lblStep5.Size = New System.Drawing.Size(388, 21)
        Me.lblStep5.TabIndex = 16
        Me.lblStep5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStep4
        '
        Me.lblStep4.AutoEllipsis = True
        Me.lblStep4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep4.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStep4.Location = New System.Drawing.Point(26, 70)
        Me.lblStep4.Name = "lblStep4"
        Me.lblStep4.Size = New System.Drawing.Size(388, 21)
        Me.lblStep4.TabIndex = 15
        Me.lblStep4.Text = "4.  Transmitting data."
        Me.lblStep4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStep3
        '
        Me.lblStep3.AutoEllipsis = True
        Me.lblStep3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep3.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStep3.Location = New System.Drawing.Point(26, 49)
        Me.lblStep3.Name = "lblStep3"
        Me.lblStep3.Size = New System.Drawing.Size(388, 21)
        Me.lblStep3.TabIndex = 14
        Me.lblStep3.Text = "3.  Preparing File Transfer"
        Me.lblStep3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'progress
        '
        Me.progress.Color = System.Drawing.Color.Blue
        Me.progress.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.progress.GradientStartColor = System.Drawing.Color.LightBlue
        Me.progress.GradientStopColor = System.Drawing.Color.DarkBlue
        Me.progress.Location = New System.Drawing.Point(29, 132)
        Me.progress.Maximum = CType(100, Long)
        Me.progress.Minimum = CType(0, Long)
        Me.progress.Name = "progress"
        Me.progress.Size = New System.Drawing.Size(388, 23)
        Me.progress.TabIndex = 12
        Me.progress.TextColor = System.Drawing.Color.AliceBlue
        Me.progress.UseGradient = True
        Me.progress.Value = CType(0, Long)
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cancel_Button.Location = New System.Drawing.Point(172, 174)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(78, 27)
        Me.Cancel_Button.TabIndex = 10
        Me.Cancel_Button.Text = "&Cancel"
        '
        'lblStep2
        '
        Me.lblStep2.AutoEllipsis = True
        Me.lblStep2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep2.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStep2.Location = New System.Drawing.Point(26, 28)
        Me.lblStep2.Name = "lblStep2"
        Me.lblStep2.Size = New System.Drawing.Size(388, 21)
        Me.lblStep2.TabIndex = 13
        Me.lblStep2.Text = "2.  Removing personal data."
        Me.lblStep2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStep1
        '
        Me.lblStep1.AutoEllipsis = True
        Me.lblStep1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStep1.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblStep1.Location = New System.Drawing.Point(26, 7)
        Me.lblStep1.Name = "lblStep1"
        Me.lblStep1.Size = New System.Drawing.Size(388, 21)
        Me.lblStep1.TabIndex = 11
        Me.lblStep1.Text = "1.  Creating a temporary, local copy."
        Me.lblStep1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TransmitDataToMichigan
        '
        Me.ClientSize = New System.Drawing.Size(429, 242)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lblStep5)
        Me.Controls.Add(Me.lblStep4)
        Me.Controls.Add(Me.lblStep3)
        Me.Controls.Add(Me.progress)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.lblStep2)
        Me.Controls.Add(Me.lblStep1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TransmitDataToMichigan"
        Me.Text = "Transmit Data to Reporting Agency"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents statusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblStep5 As System.Windows.Forms.Label
    Friend WithEvents lblStep4 As System.Windows.Forms.Label
    Friend WithEvents lblStep3 As System.Windows.Forms.Label
    Friend WithEvents progress As WinFormControls.ProgressBarEx
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblStep2 As System.Windows.Forms.Label
    Friend WithEvents lblStep1 As System.Windows.Forms.Label

End Class
