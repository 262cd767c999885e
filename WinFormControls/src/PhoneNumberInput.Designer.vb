Partial Class PhoneNumberInput
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAreaCode As System.Windows.Forms.TextBox
    Friend WithEvents txtCityCode As System.Windows.Forms.TextBox
    Friend WithEvents txtSubCode As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtAreaCode = New System.Windows.Forms.TextBox
        Me.txtCityCode = New System.Windows.Forms.TextBox
        Me.txtSubCode = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "("
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(44, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(9, 23)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = ")"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(92, 4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(10, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "-"
        '
        'txtAreaCode
        '
        Me.txtAreaCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAreaCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAreaCode.Location = New System.Drawing.Point(13, 2)
        Me.txtAreaCode.MaxLength = 3
        Me.txtAreaCode.Name = "txtAreaCode"
        Me.txtAreaCode.Size = New System.Drawing.Size(31, 24)
        Me.txtAreaCode.TabIndex = 3
        Me.txtAreaCode.Text = ""
        '
        'txtCityCode
        '
        Me.txtCityCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCityCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCityCode.Location = New System.Drawing.Point(60, 2)
        Me.txtCityCode.MaxLength = 3
        Me.txtCityCode.Name = "txtCityCode"
        Me.txtCityCode.Size = New System.Drawing.Size(31, 24)
        Me.txtCityCode.TabIndex = 4
        Me.txtCityCode.Text = ""
        '
        'txtSubCode
        '
        Me.txtSubCode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSubCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubCode.Location = New System.Drawing.Point(103, 2)
        Me.txtSubCode.MaxLength = 4
        Me.txtSubCode.Name = "txtSubCode"
        Me.txtSubCode.Size = New System.Drawing.Size(38, 24)
        Me.txtSubCode.TabIndex = 5
        Me.txtSubCode.Text = ""
        '
        'PhoneNumberInput
        '
        Me.Controls.Add(Me.txtSubCode)
        Me.Controls.Add(Me.txtCityCode)
        Me.Controls.Add(Me.txtAreaCode)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "PhoneNumberInput"
        Me.Size = New System.Drawing.Size(147, 31)
        Me.ResumeLayout(False)

    End Sub

End Class
