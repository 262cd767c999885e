<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCombinePeople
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
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnCombineData = New System.Windows.Forms.Button()
        Me.acPersonToKeep = New WinFormControls.AutoCompleteComboBox()
        Me.acPersonToRemove = New WinFormControls.AutoCompleteComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(-1, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(663, 33)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Use this form to eliminate duplicates by merging one record into another."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(96, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(101, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Person To &Keep"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(77, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(117, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Person To &Remove"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(2, 166)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(659, 46)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Only Notes, Goals, and Referral records from the ""Person to Remove""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "will be re-a" & _
    "ssigned to the ""Person to Keep."""
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(2, 359)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(659, 20)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "If you have more than one record to combine, repeat the process."
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnCombineData
        '
        Me.btnCombineData.AccessibleDescription = "Click this button to combine selected people's data"
        Me.btnCombineData.AccessibleName = "Combine Data button"
        Me.btnCombineData.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCombineData.Location = New System.Drawing.Point(276, 292)
        Me.btnCombineData.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCombineData.Name = "btnCombineData"
        Me.btnCombineData.Size = New System.Drawing.Size(89, 52)
        Me.btnCombineData.TabIndex = 8
        Me.btnCombineData.Text = "Combine &Data"
        Me.btnCombineData.UseVisualStyleBackColor = True
        '
        'acPersonToKeep
        '
        Me.acPersonToKeep.AccessibleDescription = "List of people to keep"
        Me.acPersonToKeep.AccessibleName = "List of people to keep"
        Me.acPersonToKeep.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acPersonToKeep.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acPersonToKeep.FormattingEnabled = True
        Me.acPersonToKeep.Location = New System.Drawing.Point(220, 66)
        Me.acPersonToKeep.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acPersonToKeep.Name = "acPersonToKeep"
        Me.acPersonToKeep.Size = New System.Drawing.Size(331, 26)
        Me.acPersonToKeep.TabIndex = 5
        '
        'acPersonToRemove
        '
        Me.acPersonToRemove.AccessibleDescription = "List of people to combine"
        Me.acPersonToRemove.AccessibleName = "List of people to remove"
        Me.acPersonToRemove.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acPersonToRemove.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acPersonToRemove.FormattingEnabled = True
        Me.acPersonToRemove.Location = New System.Drawing.Point(220, 112)
        Me.acPersonToRemove.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acPersonToRemove.Name = "acPersonToRemove"
        Me.acPersonToRemove.Size = New System.Drawing.Size(331, 26)
        Me.acPersonToRemove.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.DarkRed
        Me.Label7.Location = New System.Drawing.Point(2, 212)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(659, 22)
        Me.Label7.TabIndex = 11
        Me.Label7.Text = "All other data will be ignored."
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(2, 249)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(659, 20)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "The ""Person to Remove"" will be permanently deleted from your database."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnExit
        '
        Me.btnExit.AccessibleDescription = "Click this button to close the form"
        Me.btnExit.AccessibleName = "Exit Button"
        Me.btnExit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.Location = New System.Drawing.Point(545, 292)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(89, 52)
        Me.btnExit.TabIndex = 1
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmCombinePeople
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(663, 390)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.acPersonToRemove)
        Me.Controls.Add(Me.acPersonToKeep)
        Me.Controls.Add(Me.btnCombineData)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmCombinePeople"
        Me.Text = "Combine People"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnCombineData As System.Windows.Forms.Button
    Friend WithEvents acPersonToKeep As WinFormControls.AutoCompleteComboBox
    Friend WithEvents acPersonToRemove As WinFormControls.AutoCompleteComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
