<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Class frmConfigConGoalStandards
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
    Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
    Me.dgvData = New WinFormControls.CollectionDataGridView()
    Me.pnlButtons = New System.Windows.Forms.Panel()
    Me.btnExit = New System.Windows.Forms.Button()
    Me.btnNew = New System.Windows.Forms.Button()
    Me.btnDelete = New System.Windows.Forms.Button()
    Me.pnlButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'dgvData
    '
    Me.dgvData.AllowUserToAddRows = False
    Me.dgvData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
    Me.dgvData.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
    Me.dgvData.CheckForChangesMode = WinFormControls.CollectionDataGridView.CheckForChangesModeEnum.OnDataGridLeave
    DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
    DataGridViewCellStyle3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
    DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
    DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
    Me.dgvData.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
    Me.dgvData.CurrentCell = Nothing
    Me.dgvData.DataSource = Nothing
    DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
    DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
    DataGridViewCellStyle4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
    DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
    DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
    DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
    DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
    Me.dgvData.DefaultCellStyle = DataGridViewCellStyle4
    Me.dgvData.Dock = System.Windows.Forms.DockStyle.Fill
    Me.dgvData.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
    Me.dgvData.Location = New System.Drawing.Point(0, 0)
    Me.dgvData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
    Me.dgvData.Name = "dgvData"
    Me.dgvData.RowHeight = 22
    Me.dgvData.Size = New System.Drawing.Size(784, 499)
    Me.dgvData.TabIndex = 7
    '
    'pnlButtons
    '
    Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
    Me.pnlButtons.Controls.Add(Me.btnExit)
    Me.pnlButtons.Controls.Add(Me.btnNew)
    Me.pnlButtons.Controls.Add(Me.btnDelete)
    Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlButtons.Location = New System.Drawing.Point(0, 499)
    Me.pnlButtons.Name = "pnlButtons"
    Me.pnlButtons.Size = New System.Drawing.Size(784, 65)
    Me.pnlButtons.TabIndex = 4
    '
    'btnExit
    '
    Me.btnExit.BackColor = System.Drawing.SystemColors.Control
    Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnExit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.btnExit.Location = New System.Drawing.Point(688, 6)
    Me.btnExit.Name = "btnExit"
    Me.btnExit.Size = New System.Drawing.Size(89, 52)
    Me.btnExit.TabIndex = 2
    Me.btnExit.Text = "E&xit"
    Me.btnExit.UseVisualStyleBackColor = False
    '
    'btnNew
    '
    Me.btnNew.BackColor = System.Drawing.SystemColors.Control
    Me.btnNew.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnNew.ForeColor = System.Drawing.SystemColors.ControlText
    Me.btnNew.Location = New System.Drawing.Point(599, 6)
    Me.btnNew.Name = "btnNew"
    Me.btnNew.Size = New System.Drawing.Size(89, 52)
    Me.btnNew.TabIndex = 1
    Me.btnNew.Text = "&New"
    Me.btnNew.UseVisualStyleBackColor = False
    '
    'btnDelete
    '
    Me.btnDelete.BackColor = System.Drawing.SystemColors.Control
    Me.btnDelete.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.btnDelete.Location = New System.Drawing.Point(510, 6)
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(89, 52)
    Me.btnDelete.TabIndex = 6
    Me.btnDelete.Text = "[F8] Delete"
    Me.btnDelete.UseVisualStyleBackColor = False
    '
    'frmConfigConGoalStandards
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(784, 564)
    Me.Controls.Add(Me.dgvData)
    Me.Controls.Add(Me.pnlButtons)
    Me.Name = "frmConfigConGoalStandards"
    Me.Text = "Configure Consumer Goal Standards"
    Me.pnlButtons.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents pnlButtons As System.Windows.Forms.Panel
  Friend WithEvents btnExit As System.Windows.Forms.Button
  Friend WithEvents btnNew As System.Windows.Forms.Button
  Friend WithEvents btnDelete As System.Windows.Forms.Button
  Friend WithEvents dgvData As WinFormControls.CollectionDataGridView
End Class
