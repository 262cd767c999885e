Partial Public Class TransferDataForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents lbl As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.lbl = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl
        '
        Me.lbl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lbl.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lbl.ForeColor = System.Drawing.Color.Red
        Me.lbl.Location = New System.Drawing.Point(0, 0)
        Me.lbl.Name = "lbl"
        Me.lbl.Size = New System.Drawing.Size(567, 259)
        Me.lbl.TabIndex = 0
        Me.lbl.Text = "This Form should only be used as a base class, do not change!  Change the form th" & _
            "at is inheriting from this one."
        '
        'TransferDataForm
        '
        Me.ClientSize = New System.Drawing.Size(567, 259)
        Me.Controls.Add(Me.lbl)
        Me.Name = "TransferDataForm"
        Me.ResumeLayout(False)

    End Sub

End Class
