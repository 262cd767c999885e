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
        Me.lnkGarvadorNotes = New System.Windows.Forms.LinkLabel()
        Me.btnUpdateGarvador = New System.Windows.Forms.Button()
        Me.lblCurrentGarvador = New System.Windows.Forms.Label()
        Me.lblVersionGarvador = New System.Windows.Forms.Label()
        Me.lblGarvador = New System.Windows.Forms.Label()
        Me.lblManager = New System.Windows.Forms.Label()
        Me.lblVersionZenvinix = New System.Windows.Forms.Label()
        Me.lblCurrentZenvinix = New System.Windows.Forms.Label()
        Me.lnkZenviNixNotes = New System.Windows.Forms.LinkLabel()
        Me.btnUpdateZenvinix = New System.Windows.Forms.Button()
        Me.lblGarvadorNote = New System.Windows.Forms.Label()
        Me.pnlBottom.SuspendLayout()
        Me.statusBar.SuspendLayout()
        Me.infoTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnOK)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 122)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(427, 46)
        Me.pnlBottom.TabIndex = 2
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(174, 10)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 29)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&Close"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'statusBar
        '
        Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusText})
        Me.statusBar.Location = New System.Drawing.Point(0, 168)
        Me.statusBar.Name = "statusBar"
        Me.statusBar.Size = New System.Drawing.Size(427, 22)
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
        Me.infoTable.ColumnCount = 5
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.infoTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 85.0!))
        Me.infoTable.Controls.Add(Me.Label5, 1, 0)
        Me.infoTable.Controls.Add(Me.Label4, 2, 0)
        Me.infoTable.Controls.Add(Me.Label3, 0, 0)
        Me.infoTable.Controls.Add(Me.lnkGarvadorNotes, 3, 2)
        Me.infoTable.Controls.Add(Me.btnUpdateGarvador, 4, 2)
        Me.infoTable.Controls.Add(Me.lblCurrentGarvador, 2, 2)
        Me.infoTable.Controls.Add(Me.lblVersionGarvador, 1, 2)
        Me.infoTable.Controls.Add(Me.lblGarvador, 0, 2)
        Me.infoTable.Controls.Add(Me.lblManager, 0, 1)
        Me.infoTable.Controls.Add(Me.lblVersionZenvinix, 1, 1)
        Me.infoTable.Controls.Add(Me.lblCurrentZenvinix, 2, 1)
        Me.infoTable.Controls.Add(Me.lnkZenviNixNotes, 3, 1)
        Me.infoTable.Controls.Add(Me.btnUpdateZenvinix, 4, 1)
        Me.infoTable.Controls.Add(Me.lblGarvadorNote, 0, 3)
        Me.infoTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.infoTable.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.infoTable.Location = New System.Drawing.Point(0, 0)
        Me.infoTable.Name = "infoTable"
        Me.infoTable.RowCount = 4
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.infoTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.infoTable.Size = New System.Drawing.Size(427, 122)
        Me.infoTable.TabIndex = 0
        '
        'Label5
        '
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(140, 0)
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
        Me.Label4.Location = New System.Drawing.Point(220, 0)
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
        Me.Label3.Size = New System.Drawing.Size(131, 40)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Application"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lnkGarvadorNotes
        '
        Me.lnkGarvadorNotes.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkGarvadorNotes.AutoSize = True
        Me.lnkGarvadorNotes.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lnkGarvadorNotes.Location = New System.Drawing.Point(300, 78)
        Me.lnkGarvadorNotes.Name = "lnkGarvadorNotes"
        Me.lnkGarvadorNotes.Size = New System.Drawing.Size(0, 14)
        Me.lnkGarvadorNotes.TabIndex = 13
        Me.lnkGarvadorNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnUpdateGarvador
        '
        Me.btnUpdateGarvador.AccessibleDescription = "Select to update GARVADOR Client"
        Me.btnUpdateGarvador.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateGarvador.ForeColor = System.Drawing.Color.Blue
        Me.btnUpdateGarvador.Location = New System.Drawing.Point(345, 73)
        Me.btnUpdateGarvador.Name = "btnUpdateGarvador"
        Me.btnUpdateGarvador.Size = New System.Drawing.Size(79, 23)
        Me.btnUpdateGarvador.TabIndex = 11
        Me.btnUpdateGarvador.Text = "&Download"
        Me.btnUpdateGarvador.UseVisualStyleBackColor = True
        Me.btnUpdateGarvador.Visible = False
        '
        'lblCurrentGarvador
        '
        Me.lblCurrentGarvador.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCurrentGarvador.AutoSize = True
        Me.lblCurrentGarvador.Location = New System.Drawing.Point(227, 78)
        Me.lblCurrentGarvador.Name = "lblCurrentGarvador"
        Me.lblCurrentGarvador.Size = New System.Drawing.Size(59, 14)
        Me.lblCurrentGarvador.TabIndex = 9
        Me.lblCurrentGarvador.Text = "             "
        Me.lblCurrentGarvador.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersionGarvador
        '
        Me.lblVersionGarvador.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblVersionGarvador.AutoSize = True
        Me.lblVersionGarvador.Location = New System.Drawing.Point(147, 78)
        Me.lblVersionGarvador.Name = "lblVersionGarvador"
        Me.lblVersionGarvador.Size = New System.Drawing.Size(59, 14)
        Me.lblVersionGarvador.TabIndex = 5
        Me.lblVersionGarvador.Text = "             "
        Me.lblVersionGarvador.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblGarvador
        '
        Me.lblGarvador.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGarvador.AutoSize = True
        Me.lblGarvador.Location = New System.Drawing.Point(3, 78)
        Me.lblGarvador.Name = "lblGarvador"
        Me.lblGarvador.Size = New System.Drawing.Size(87, 14)
        Me.lblGarvador.TabIndex = 1
        Me.lblGarvador.Text = "ZenviNix Client"
        Me.lblGarvador.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblManager
        '
        Me.lblManager.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblManager.AutoSize = True
        Me.lblManager.Location = New System.Drawing.Point(3, 48)
        Me.lblManager.Name = "lblManager"
        Me.lblManager.Size = New System.Drawing.Size(105, 14)
        Me.lblManager.TabIndex = 0
        Me.lblManager.Text = "ZenviNix Manager"
        Me.lblManager.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersionZenvinix
        '
        Me.lblVersionZenvinix.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblVersionZenvinix.AutoSize = True
        Me.lblVersionZenvinix.Location = New System.Drawing.Point(147, 48)
        Me.lblVersionZenvinix.Name = "lblVersionZenvinix"
        Me.lblVersionZenvinix.Size = New System.Drawing.Size(59, 14)
        Me.lblVersionZenvinix.TabIndex = 4
        Me.lblVersionZenvinix.Text = "             "
        Me.lblVersionZenvinix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCurrentZenvinix
        '
        Me.lblCurrentZenvinix.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCurrentZenvinix.AutoSize = True
        Me.lblCurrentZenvinix.Location = New System.Drawing.Point(227, 48)
        Me.lblCurrentZenvinix.Name = "lblCurrentZenvinix"
        Me.lblCurrentZenvinix.Size = New System.Drawing.Size(59, 14)
        Me.lblCurrentZenvinix.TabIndex = 10
        Me.lblCurrentZenvinix.Text = "             "
        Me.lblCurrentZenvinix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnkZenviNixNotes
        '
        Me.lnkZenviNixNotes.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lnkZenviNixNotes.AutoSize = True
        Me.lnkZenviNixNotes.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lnkZenviNixNotes.Location = New System.Drawing.Point(300, 48)
        Me.lnkZenviNixNotes.Name = "lnkZenviNixNotes"
        Me.lnkZenviNixNotes.Size = New System.Drawing.Size(0, 14)
        Me.lnkZenviNixNotes.TabIndex = 14
        Me.lnkZenviNixNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnUpdateZenvinix
        '
        Me.btnUpdateZenvinix.AccessibleDescription = "Select to update ZenviNix Manager"
        Me.btnUpdateZenvinix.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdateZenvinix.ForeColor = System.Drawing.Color.Blue
        Me.btnUpdateZenvinix.Location = New System.Drawing.Point(345, 43)
        Me.btnUpdateZenvinix.Name = "btnUpdateZenvinix"
        Me.btnUpdateZenvinix.Size = New System.Drawing.Size(79, 23)
        Me.btnUpdateZenvinix.TabIndex = 12
        Me.btnUpdateZenvinix.Text = "&Install"
        Me.btnUpdateZenvinix.UseVisualStyleBackColor = True
        Me.btnUpdateZenvinix.Visible = False
        '
        'lblGarvadorNote
        '
        Me.infoTable.SetColumnSpan(Me.lblGarvadorNote, 5)
        Me.lblGarvadorNote.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblGarvadorNote.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGarvadorNote.ForeColor = System.Drawing.Color.Red
        Me.lblGarvadorNote.Location = New System.Drawing.Point(3, 100)
        Me.lblGarvadorNote.Name = "lblGarvadorNote"
        Me.lblGarvadorNote.Size = New System.Drawing.Size(421, 22)
        Me.lblGarvadorNote.TabIndex = 15
        Me.lblGarvadorNote.Text = "You must update ZenviNix Manager before you can download ZenviNix Client."
        Me.lblGarvadorNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblGarvadorNote.Visible = False
        '
        'frmUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 190)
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
    Friend WithEvents lblGarvador As System.Windows.Forms.Label
    Friend WithEvents lblManager As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblVersionZenvinix As System.Windows.Forms.Label
    Friend WithEvents lblVersionGarvador As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentGarvador As System.Windows.Forms.Label
    Friend WithEvents lblCurrentZenvinix As System.Windows.Forms.Label
    Friend WithEvents btnUpdateGarvador As System.Windows.Forms.Button
    Friend WithEvents btnUpdateZenvinix As System.Windows.Forms.Button
    Friend WithEvents lnkGarvadorNotes As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkZenviNixNotes As System.Windows.Forms.LinkLabel
    Friend WithEvents lblGarvadorNote As System.Windows.Forms.Label
End Class
