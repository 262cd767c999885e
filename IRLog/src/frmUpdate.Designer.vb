<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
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
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.statusBar = New System.Windows.Forms.StatusStrip()
        Me.statusText = New System.Windows.Forms.ToolStripStatusLabel()
        Me.infoTable = New System.Windows.Forms.TableLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblIRLog = New System.Windows.Forms.Label()
        Me.lblCurrentIRLog = New System.Windows.Forms.Label()
        Me.lblVersionIRLog = New System.Windows.Forms.Label()
        Me.btnInstallIRLog = New System.Windows.Forms.Button()
        Me.pnlBottom.SuspendLayout()
        Me.statusBar.SuspendLayout()
        Me.infoTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnOK)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 113)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(356, 46)
        Me.pnlBottom.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(139, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 29)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&Close"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'statusBar
        '
        Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusText})
        Me.statusBar.Location = New System.Drawing.Point(0, 159)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Size = New System.Drawing.Size(356, 22)
        Me.statusBar.SizingGrip = False
        Me.statusBar.TabIndex = 3
        '
        'statusText
        '
        Me.statusText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.statusText.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.statusText.Name = "statusText"
        Me.statusText.Size = New System.Drawing.Size(134, 17)
        Me.statusText.Text = "Checking for updates..."
        '
        'infoTable
        '
        Me.infoTable.ColumnCount = 4
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.infoTable.Controls.Add(Me.Label5, 1, 0)
        Me.infoTable.Controls.Add(Me.Label4, 2, 0)
        Me.infoTable.Controls.Add(Me.Label3, 0, 0)
        Me.infoTable.Controls.Add(Me.lblIRLog, 0, 2)
        Me.infoTable.Controls.Add(Me.lblCurrentIRLog, 2, 2)
        Me.infoTable.Controls.Add(Me.lblVersionIRLog, 1, 2)
        Me.infoTable.Controls.Add(Me.btnInstallIRLog, 3, 2)
        Me.infoTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.infoTable.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.infoTable.Location = New System.Drawing.Point(0, 0)
        Me.infoTable.Name = "infoTable"
        Me.infoTable.RowCount = 4
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.infoTable.Size = New System.Drawing.Size(356, 113)
        Me.infoTable.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(119, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(74, 40)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Your Version"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(199, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 40)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Current Version"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 40)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Application"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblIRLog
        '
        Me.lblIRLog.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblIRLog.AutoSize = True
        Me.lblIRLog.Location = New System.Drawing.Point(3, 78)
        Me.lblIRLog.Name = "lblIRLog"
        Me.lblIRLog.Size = New System.Drawing.Size(102, 14)
        Me.lblIRLog.TabIndex = 0
        Me.lblIRLog.Text = "ZenviNix I&&R Log"
        Me.lblIRLog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCurrentIRLog
        '
        Me.lblCurrentIRLog.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCurrentIRLog.AutoSize = True
        Me.lblCurrentIRLog.Location = New System.Drawing.Point(206, 78)
        Me.lblCurrentIRLog.Name = "lblCurrentIRLog"
        Me.lblCurrentIRLog.Size = New System.Drawing.Size(59, 14)
        Me.lblCurrentIRLog.TabIndex = 10
        Me.lblCurrentIRLog.Text = "             "
        Me.lblCurrentIRLog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersionIRLog
        '
        Me.lblVersionIRLog.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblVersionIRLog.AutoSize = True
        Me.lblVersionIRLog.Location = New System.Drawing.Point(126, 78)
        Me.lblVersionIRLog.Name = "lblVersionIRLog"
        Me.lblVersionIRLog.Size = New System.Drawing.Size(59, 14)
        Me.lblVersionIRLog.TabIndex = 4
        Me.lblVersionIRLog.Text = "             "
        Me.lblVersionIRLog.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnInstallIRLog
        '
        Me.btnInstallIRLog.AccessibleDescription = "Select to install the I & R Log update"
        Me.btnInstallIRLog.ForeColor = System.Drawing.Color.Blue
        Me.btnInstallIRLog.Location = New System.Drawing.Point(279, 73)
        Me.btnInstallIRLog.Name = "btnInstallIRLog"
        Me.btnInstallIRLog.Size = New System.Drawing.Size(74, 23)
        Me.btnInstallIRLog.TabIndex = 11
        Me.btnInstallIRLog.Text = "&Install"
        Me.btnInstallIRLog.UseVisualStyleBackColor = True
        Me.btnInstallIRLog.Visible = False
        '
        'frmUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(356, 181)
        Me.Controls.Add(Me.infoTable)
        Me.Controls.Add(Me.pnlBottom)
        Me.Controls.Add(Me.statusBar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Check for Updates"
        Me.pnlBottom.ResumeLayout(False)
        Me.statusBar.ResumeLayout(False)
        Me.statusBar.PerformLayout()
        Me.infoTable.ResumeLayout(False)
        Me.infoTable.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents statusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents statusText As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents infoTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblIRLog As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblVersionIRLog As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentIRLog As System.Windows.Forms.Label
    Friend WithEvents btnInstallIRLog As System.Windows.Forms.Button

End Class
