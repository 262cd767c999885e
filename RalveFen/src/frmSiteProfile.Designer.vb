<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSiteProfile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSiteProfile))
        Me.lblScroll = New System.Windows.Forms.Label()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.MaskedTextBox()
        Me.txtOSMinority = New System.Windows.Forms.TextBox()
        Me.txtOSDis = New System.Windows.Forms.TextBox()
        Me.txtOStotNum = New System.Windows.Forms.TextBox()
        Me.txtDMSMinority = New System.Windows.Forms.TextBox()
        Me.txtDMSDis = New System.Windows.Forms.TextBox()
        Me.txtDMStotNum = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chk5B = New System.Windows.Forms.CheckBox()
        Me.chk5A = New System.Windows.Forms.CheckBox()
        Me.lbl5B = New System.Windows.Forms.Label()
        Me.lbl5A = New System.Windows.Forms.Label()
        Me.lbl5 = New System.Windows.Forms.Label()
        Me.lblStandard5 = New System.Windows.Forms.Label()
        Me.chk4D = New System.Windows.Forms.CheckBox()
        Me.chk4C = New System.Windows.Forms.CheckBox()
        Me.chk4B = New System.Windows.Forms.CheckBox()
        Me.chk4A = New System.Windows.Forms.CheckBox()
        Me.lbl4D = New System.Windows.Forms.Label()
        Me.lbl4C = New System.Windows.Forms.Label()
        Me.lbl4B = New System.Windows.Forms.Label()
        Me.lbl4A = New System.Windows.Forms.Label()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.lblStandard4 = New System.Windows.Forms.Label()
        Me.chk3F3 = New System.Windows.Forms.CheckBox()
        Me.chk3F2 = New System.Windows.Forms.CheckBox()
        Me.chk3F1 = New System.Windows.Forms.CheckBox()
        Me.lbl3F3 = New System.Windows.Forms.Label()
        Me.lbl3F2 = New System.Windows.Forms.Label()
        Me.lbl3F1 = New System.Windows.Forms.Label()
        Me.lbl3F = New System.Windows.Forms.Label()
        Me.chk3E = New System.Windows.Forms.CheckBox()
        Me.lbl3E = New System.Windows.Forms.Label()
        Me.chk3D = New System.Windows.Forms.CheckBox()
        Me.lbl3D = New System.Windows.Forms.Label()
        Me.chk3C = New System.Windows.Forms.CheckBox()
        Me.lbl3C = New System.Windows.Forms.Label()
        Me.chk3B = New System.Windows.Forms.CheckBox()
        Me.lbl3B = New System.Windows.Forms.Label()
        Me.chk3A = New System.Windows.Forms.CheckBox()
        Me.lbl3A = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblStandard3 = New System.Windows.Forms.Label()
        Me.chk2H = New System.Windows.Forms.CheckBox()
        Me.lbl2H = New System.Windows.Forms.Label()
        Me.chk2G = New System.Windows.Forms.CheckBox()
        Me.lbl2G = New System.Windows.Forms.Label()
        Me.chk2F = New System.Windows.Forms.CheckBox()
        Me.lbl2F = New System.Windows.Forms.Label()
        Me.chk2E = New System.Windows.Forms.CheckBox()
        Me.lbl2E = New System.Windows.Forms.Label()
        Me.chk2D = New System.Windows.Forms.CheckBox()
        Me.lbl2D = New System.Windows.Forms.Label()
        Me.chk2C = New System.Windows.Forms.CheckBox()
        Me.lbl2C = New System.Windows.Forms.Label()
        Me.chk2B = New System.Windows.Forms.CheckBox()
        Me.lbl2B = New System.Windows.Forms.Label()
        Me.lblA = New System.Windows.Forms.Label()
        Me.lblStandard1 = New System.Windows.Forms.Label()
        Me.chk2A = New System.Windows.Forms.CheckBox()
        Me.lbl2A = New System.Windows.Forms.Label()
        Me.lblStandard2 = New System.Windows.Forms.Label()
        Me.chkA2c = New System.Windows.Forms.CheckBox()
        Me.lblA2c = New System.Windows.Forms.Label()
        Me.chkA2b = New System.Windows.Forms.CheckBox()
        Me.lblA2b = New System.Windows.Forms.Label()
        Me.txtA2a = New System.Windows.Forms.TextBox()
        Me.lblA2a2 = New System.Windows.Forms.Label()
        Me.chkA2a = New System.Windows.Forms.CheckBox()
        Me.chkA1c = New System.Windows.Forms.CheckBox()
        Me.txtA1b = New System.Windows.Forms.TextBox()
        Me.txtA1a = New System.Windows.Forms.TextBox()
        Me.lblA2a = New System.Windows.Forms.Label()
        Me.lblA2 = New System.Windows.Forms.Label()
        Me.lblA1c = New System.Windows.Forms.Label()
        Me.lblA1b = New System.Windows.Forms.Label()
        Me.lblA1a = New System.Windows.Forms.Label()
        Me.lblA1 = New System.Windows.Forms.Label()
        Me.lblInfo2 = New System.Windows.Forms.Label()
        Me.lblInfo1 = New System.Windows.Forms.Label()
        Me.txtMissionStatement = New System.Windows.Forms.TextBox()
        Me.lblMissionStatement = New System.Windows.Forms.Label()
        Me.lblStaffSize = New System.Windows.Forms.Label()
        Me.txtStaffSize = New System.Windows.Forms.TextBox()
        Me.txtZip9 = New System.Windows.Forms.TextBox()
        Me.txtZip = New System.Windows.Forms.TextBox()
        Me.acState = New WinFormControls.AutoCompleteComboBox()
        Me.lblState = New System.Windows.Forms.Label()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.txtAddress = New System.Windows.Forms.TextBox()
        Me.lblCenterName = New System.Windows.Forms.Label()
        Me.txtCenterName = New System.Windows.Forms.TextBox()
        Me.lblZip = New System.Windows.Forms.Label()
        Me.lblZip9 = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.pnlMain.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblScroll
        '
        Me.lblScroll.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScroll.Location = New System.Drawing.Point(497, 13)
        Me.lblScroll.Name = "lblScroll"
        Me.lblScroll.Size = New System.Drawing.Size(89, 39)
        Me.lblScroll.TabIndex = 17
        Me.lblScroll.Text = "(Scroll to see all Info)"
        Me.lblScroll.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMain
        '
        Me.pnlMain.AutoScroll = True
        Me.pnlMain.AutoSize = True
        Me.pnlMain.Controls.Add(Me.Label9)
        Me.pnlMain.Controls.Add(Me.txtPhone)
        Me.pnlMain.Controls.Add(Me.txtOSMinority)
        Me.pnlMain.Controls.Add(Me.txtOSDis)
        Me.pnlMain.Controls.Add(Me.txtOStotNum)
        Me.pnlMain.Controls.Add(Me.txtDMSMinority)
        Me.pnlMain.Controls.Add(Me.txtDMSDis)
        Me.pnlMain.Controls.Add(Me.txtDMStotNum)
        Me.pnlMain.Controls.Add(Me.Label8)
        Me.pnlMain.Controls.Add(Me.Label7)
        Me.pnlMain.Controls.Add(Me.Label6)
        Me.pnlMain.Controls.Add(Me.Label5)
        Me.pnlMain.Controls.Add(Me.Label4)
        Me.pnlMain.Controls.Add(Me.Label3)
        Me.pnlMain.Controls.Add(Me.Label2)
        Me.pnlMain.Controls.Add(Me.chk5B)
        Me.pnlMain.Controls.Add(Me.chk5A)
        Me.pnlMain.Controls.Add(Me.lbl5B)
        Me.pnlMain.Controls.Add(Me.lbl5A)
        Me.pnlMain.Controls.Add(Me.lbl5)
        Me.pnlMain.Controls.Add(Me.lblStandard5)
        Me.pnlMain.Controls.Add(Me.chk4D)
        Me.pnlMain.Controls.Add(Me.chk4C)
        Me.pnlMain.Controls.Add(Me.chk4B)
        Me.pnlMain.Controls.Add(Me.chk4A)
        Me.pnlMain.Controls.Add(Me.lbl4D)
        Me.pnlMain.Controls.Add(Me.lbl4C)
        Me.pnlMain.Controls.Add(Me.lbl4B)
        Me.pnlMain.Controls.Add(Me.lbl4A)
        Me.pnlMain.Controls.Add(Me.lbl4)
        Me.pnlMain.Controls.Add(Me.lblStandard4)
        Me.pnlMain.Controls.Add(Me.chk3F3)
        Me.pnlMain.Controls.Add(Me.chk3F2)
        Me.pnlMain.Controls.Add(Me.chk3F1)
        Me.pnlMain.Controls.Add(Me.lbl3F3)
        Me.pnlMain.Controls.Add(Me.lbl3F2)
        Me.pnlMain.Controls.Add(Me.lbl3F1)
        Me.pnlMain.Controls.Add(Me.lbl3F)
        Me.pnlMain.Controls.Add(Me.chk3E)
        Me.pnlMain.Controls.Add(Me.lbl3E)
        Me.pnlMain.Controls.Add(Me.chk3D)
        Me.pnlMain.Controls.Add(Me.lbl3D)
        Me.pnlMain.Controls.Add(Me.chk3C)
        Me.pnlMain.Controls.Add(Me.lbl3C)
        Me.pnlMain.Controls.Add(Me.chk3B)
        Me.pnlMain.Controls.Add(Me.lbl3B)
        Me.pnlMain.Controls.Add(Me.chk3A)
        Me.pnlMain.Controls.Add(Me.lbl3A)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Controls.Add(Me.lblStandard3)
        Me.pnlMain.Controls.Add(Me.chk2H)
        Me.pnlMain.Controls.Add(Me.lbl2H)
        Me.pnlMain.Controls.Add(Me.chk2G)
        Me.pnlMain.Controls.Add(Me.lbl2G)
        Me.pnlMain.Controls.Add(Me.chk2F)
        Me.pnlMain.Controls.Add(Me.lbl2F)
        Me.pnlMain.Controls.Add(Me.chk2E)
        Me.pnlMain.Controls.Add(Me.lbl2E)
        Me.pnlMain.Controls.Add(Me.chk2D)
        Me.pnlMain.Controls.Add(Me.lbl2D)
        Me.pnlMain.Controls.Add(Me.chk2C)
        Me.pnlMain.Controls.Add(Me.lbl2C)
        Me.pnlMain.Controls.Add(Me.chk2B)
        Me.pnlMain.Controls.Add(Me.lbl2B)
        Me.pnlMain.Controls.Add(Me.lblA)
        Me.pnlMain.Controls.Add(Me.lblStandard1)
        Me.pnlMain.Controls.Add(Me.chk2A)
        Me.pnlMain.Controls.Add(Me.lbl2A)
        Me.pnlMain.Controls.Add(Me.lblStandard2)
        Me.pnlMain.Controls.Add(Me.chkA2c)
        Me.pnlMain.Controls.Add(Me.lblA2c)
        Me.pnlMain.Controls.Add(Me.chkA2b)
        Me.pnlMain.Controls.Add(Me.lblA2b)
        Me.pnlMain.Controls.Add(Me.txtA2a)
        Me.pnlMain.Controls.Add(Me.lblA2a2)
        Me.pnlMain.Controls.Add(Me.chkA2a)
        Me.pnlMain.Controls.Add(Me.chkA1c)
        Me.pnlMain.Controls.Add(Me.txtA1b)
        Me.pnlMain.Controls.Add(Me.txtA1a)
        Me.pnlMain.Controls.Add(Me.lblA2a)
        Me.pnlMain.Controls.Add(Me.lblA2)
        Me.pnlMain.Controls.Add(Me.lblA1c)
        Me.pnlMain.Controls.Add(Me.lblA1b)
        Me.pnlMain.Controls.Add(Me.lblA1a)
        Me.pnlMain.Controls.Add(Me.lblA1)
        Me.pnlMain.Controls.Add(Me.lblInfo2)
        Me.pnlMain.Controls.Add(Me.lblInfo1)
        Me.pnlMain.Controls.Add(Me.txtMissionStatement)
        Me.pnlMain.Controls.Add(Me.lblMissionStatement)
        Me.pnlMain.Controls.Add(Me.lblStaffSize)
        Me.pnlMain.Controls.Add(Me.txtStaffSize)
        Me.pnlMain.Controls.Add(Me.txtZip9)
        Me.pnlMain.Controls.Add(Me.txtZip)
        Me.pnlMain.Controls.Add(Me.acState)
        Me.pnlMain.Controls.Add(Me.lblState)
        Me.pnlMain.Controls.Add(Me.lblCity)
        Me.pnlMain.Controls.Add(Me.txtCity)
        Me.pnlMain.Controls.Add(Me.lblAddress)
        Me.pnlMain.Controls.Add(Me.txtAddress)
        Me.pnlMain.Controls.Add(Me.lblCenterName)
        Me.pnlMain.Controls.Add(Me.txtCenterName)
        Me.pnlMain.Controls.Add(Me.lblScroll)
        Me.pnlMain.Controls.Add(Me.lblZip)
        Me.pnlMain.Controls.Add(Me.lblZip9)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(593, 717)
        Me.pnlMain.TabIndex = 20
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(207, 104)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(42, 14)
        Me.Label9.TabIndex = 117
        Me.Label9.Text = "Phone"
        '
        'txtPhone
        '
        Me.txtPhone.Location = New System.Drawing.Point(255, 101)
        Me.txtPhone.Mask = "(999) 000-0000"
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(100, 20)
        Me.txtPhone.TabIndex = 33
        '
        'txtOSMinority
        '
        Me.txtOSMinority.AccessibleDescription = "Enter the total number of Non Decision Making FTEs filled by individuals from min" & _
    "ority populations"
        Me.txtOSMinority.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOSMinority.Location = New System.Drawing.Point(419, 624)
        Me.txtOSMinority.Multiline = True
        Me.txtOSMinority.Name = "txtOSMinority"
        Me.txtOSMinority.Size = New System.Drawing.Size(135, 35)
        Me.txtOSMinority.TabIndex = 58
        Me.txtOSMinority.Text = "0"
        Me.txtOSMinority.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtOSDis
        '
        Me.txtOSDis.AccessibleDescription = "Enter the total number of Non Decision Making FTEs filled by people with disabili" & _
    "ties"
        Me.txtOSDis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOSDis.Location = New System.Drawing.Point(288, 624)
        Me.txtOSDis.Multiline = True
        Me.txtOSDis.Name = "txtOSDis"
        Me.txtOSDis.Size = New System.Drawing.Size(135, 35)
        Me.txtOSDis.TabIndex = 57
        Me.txtOSDis.Text = "0"
        Me.txtOSDis.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtOStotNum
        '
        Me.txtOStotNum.AccessibleDescription = "Enter the total number of Non Decision Making FTEs"
        Me.txtOStotNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOStotNum.Location = New System.Drawing.Point(178, 624)
        Me.txtOStotNum.Multiline = True
        Me.txtOStotNum.Name = "txtOStotNum"
        Me.txtOStotNum.Size = New System.Drawing.Size(111, 35)
        Me.txtOStotNum.TabIndex = 56
        Me.txtOStotNum.Text = "0"
        Me.txtOStotNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDMSMinority
        '
        Me.txtDMSMinority.AccessibleDescription = "Enter the total number of Decision Making FTEs filled by individuals from minorit" & _
    "y populations"
        Me.txtDMSMinority.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDMSMinority.Location = New System.Drawing.Point(419, 589)
        Me.txtDMSMinority.Multiline = True
        Me.txtDMSMinority.Name = "txtDMSMinority"
        Me.txtDMSMinority.Size = New System.Drawing.Size(135, 35)
        Me.txtDMSMinority.TabIndex = 55
        Me.txtDMSMinority.Text = "0"
        Me.txtDMSMinority.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDMSDis
        '
        Me.txtDMSDis.AccessibleDescription = "Enter the total number of Decision Making FTEs filled by people with disabilities" & _
    ""
        Me.txtDMSDis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDMSDis.Location = New System.Drawing.Point(288, 589)
        Me.txtDMSDis.Multiline = True
        Me.txtDMSDis.Name = "txtDMSDis"
        Me.txtDMSDis.Size = New System.Drawing.Size(135, 35)
        Me.txtDMSDis.TabIndex = 54
        Me.txtDMSDis.Text = "0"
        Me.txtDMSDis.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDMStotNum
        '
        Me.txtDMStotNum.AccessibleDescription = "Enter the total number of Decision Making FTEs"
        Me.txtDMStotNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDMStotNum.Location = New System.Drawing.Point(178, 589)
        Me.txtDMStotNum.Multiline = True
        Me.txtDMStotNum.Name = "txtDMStotNum"
        Me.txtDMStotNum.Size = New System.Drawing.Size(111, 35)
        Me.txtDMStotNum.TabIndex = 53
        Me.txtDMStotNum.Text = "0"
        Me.txtDMStotNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(72, 624)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(108, 35)
        Me.Label8.TabIndex = 115
        Me.Label8.Text = "Other Staff"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(72, 589)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(108, 35)
        Me.Label7.TabIndex = 114
        Me.Label7.Text = "Decision-Making Staff"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(419, 539)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(135, 50)
        Me.Label6.TabIndex = 113
        Me.Label6.Text = "FTEs Filled by Individuals From Minority Populations "
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(288, 539)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(135, 50)
        Me.Label5.TabIndex = 112
        Me.Label5.Text = "FTEs Filled by Individuals with Disabilities"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(178, 539)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(111, 50)
        Me.Label4.TabIndex = 111
        Me.Label4.Text = "Total Number of FTEs"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(72, 539)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(108, 50)
        Me.Label3.TabIndex = 110
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(51, 524)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(121, 15)
        Me.Label2.TabIndex = 109
        Me.Label2.Text = "3.  Staff Composition"
        '
        'chk5B
        '
        Me.chk5B.AutoSize = True
        Me.chk5B.ForeColor = System.Drawing.Color.Black
        Me.chk5B.Location = New System.Drawing.Point(523, 1951)
        Me.chk5B.Name = "chk5B"
        Me.chk5B.Size = New System.Drawing.Size(15, 14)
        Me.chk5B.TabIndex = 108
        Me.chk5B.UseVisualStyleBackColor = True
        '
        'chk5A
        '
        Me.chk5A.AutoSize = True
        Me.chk5A.ForeColor = System.Drawing.Color.Black
        Me.chk5A.Location = New System.Drawing.Point(523, 1908)
        Me.chk5A.Name = "chk5A"
        Me.chk5A.Size = New System.Drawing.Size(15, 14)
        Me.chk5A.TabIndex = 107
        Me.chk5A.UseVisualStyleBackColor = True
        '
        'lbl5B
        '
        Me.lbl5B.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl5B.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl5B.Location = New System.Drawing.Point(72, 1936)
        Me.lbl5B.Name = "lbl5B"
        Me.lbl5B.Size = New System.Drawing.Size(418, 43)
        Me.lbl5B.TabIndex = 106
        Me.lbl5B.Text = "B. Resource development is reflected in Annual Certified Financial Statement"
        Me.lbl5B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl5A
        '
        Me.lbl5A.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl5A.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl5A.Location = New System.Drawing.Point(72, 1893)
        Me.lbl5A.Name = "lbl5A"
        Me.lbl5A.Size = New System.Drawing.Size(418, 43)
        Me.lbl5A.TabIndex = 105
        Me.lbl5A.Text = "A. Resource development is reflected in End of Year CIL Annual Performance Report." & _
    ""
        Me.lbl5A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl5
        '
        Me.lbl5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl5.Location = New System.Drawing.Point(34, 1852)
        Me.lbl5.Name = "lbl5"
        Me.lbl5.Size = New System.Drawing.Size(456, 41)
        Me.lbl5.TabIndex = 104
        Me.lbl5.Text = "The CIL during the reporting year conducted resource development activities to ob" & _
    "tain funding from various sources."
        Me.lbl5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStandard5
        '
        Me.lblStandard5.AutoSize = True
        Me.lblStandard5.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStandard5.Location = New System.Drawing.Point(26, 1833)
        Me.lblStandard5.Name = "lblStandard5"
        Me.lblStandard5.Size = New System.Drawing.Size(290, 19)
        Me.lblStandard5.TabIndex = 103
        Me.lblStandard5.Text = "Standard 5 - Resource Development:"
        '
        'chk4D
        '
        Me.chk4D.AutoSize = True
        Me.chk4D.ForeColor = System.Drawing.Color.Black
        Me.chk4D.Location = New System.Drawing.Point(523, 1793)
        Me.chk4D.Name = "chk4D"
        Me.chk4D.Size = New System.Drawing.Size(15, 14)
        Me.chk4D.TabIndex = 102
        Me.chk4D.UseVisualStyleBackColor = True
        '
        'chk4C
        '
        Me.chk4C.AutoSize = True
        Me.chk4C.ForeColor = System.Drawing.Color.Black
        Me.chk4C.Location = New System.Drawing.Point(523, 1754)
        Me.chk4C.Name = "chk4C"
        Me.chk4C.Size = New System.Drawing.Size(15, 14)
        Me.chk4C.TabIndex = 101
        Me.chk4C.UseVisualStyleBackColor = True
        '
        'chk4B
        '
        Me.chk4B.AutoSize = True
        Me.chk4B.ForeColor = System.Drawing.Color.Black
        Me.chk4B.Location = New System.Drawing.Point(523, 1709)
        Me.chk4B.Name = "chk4B"
        Me.chk4B.Size = New System.Drawing.Size(15, 14)
        Me.chk4B.TabIndex = 100
        Me.chk4B.UseVisualStyleBackColor = True
        '
        'chk4A
        '
        Me.chk4A.AutoSize = True
        Me.chk4A.ForeColor = System.Drawing.Color.Black
        Me.chk4A.Location = New System.Drawing.Point(523, 1664)
        Me.chk4A.Name = "chk4A"
        Me.chk4A.Size = New System.Drawing.Size(15, 14)
        Me.chk4A.TabIndex = 99
        Me.chk4A.UseVisualStyleBackColor = True
        '
        'lbl4D
        '
        Me.lbl4D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl4D.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4D.Location = New System.Drawing.Point(72, 1776)
        Me.lbl4D.Name = "lbl4D"
        Me.lbl4D.Size = New System.Drawing.Size(418, 46)
        Me.lbl4D.TabIndex = 98
        Me.lbl4D.Text = "D. Outreach to populations of individuals with disabilities that are underserved i" & _
    "n the CIL's outreach plan."
        Me.lbl4D.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl4C
        '
        Me.lbl4C.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl4C.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4C.Location = New System.Drawing.Point(72, 1745)
        Me.lbl4C.Name = "lbl4C"
        Me.lbl4C.Size = New System.Drawing.Size(418, 31)
        Me.lbl4C.TabIndex = 97
        Me.lbl4C.Text = "C. Public Information and Eduaction."
        Me.lbl4C.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl4B
        '
        Me.lbl4B.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl4B.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4B.Location = New System.Drawing.Point(72, 1686)
        Me.lbl4B.Name = "lbl4B"
        Me.lbl4B.Size = New System.Drawing.Size(418, 59)
        Me.lbl4B.TabIndex = 96
        Me.lbl4B.Text = "B. Technical Assistance to the Community on making services, programs, activities" & _
    ", resources, and facilities in society accessible to individuals with disabilitie" & _
    "s."
        Me.lbl4B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl4A
        '
        Me.lbl4A.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl4A.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4A.Location = New System.Drawing.Point(72, 1655)
        Me.lbl4A.Name = "lbl4A"
        Me.lbl4A.Size = New System.Drawing.Size(418, 31)
        Me.lbl4A.TabIndex = 95
        Me.lbl4A.Text = "A. Community Advocacy"
        Me.lbl4A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl4
        '
        Me.lbl4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl4.Location = New System.Drawing.Point(34, 1545)
        Me.lbl4.Name = "lbl4"
        Me.lbl4.Size = New System.Drawing.Size(456, 110)
        Me.lbl4.TabIndex = 94
        Me.lbl4.Text = resources.GetString("lbl4.Text")
        Me.lbl4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStandard4
        '
        Me.lblStandard4.AutoSize = True
        Me.lblStandard4.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStandard4.Location = New System.Drawing.Point(26, 1526)
        Me.lblStandard4.Name = "lblStandard4"
        Me.lblStandard4.Size = New System.Drawing.Size(459, 19)
        Me.lblStandard4.TabIndex = 93
        Me.lblStandard4.Text = "Standard 4 - Community Options and Community Capacity:"
        '
        'chk3F3
        '
        Me.chk3F3.AutoSize = True
        Me.chk3F3.ForeColor = System.Drawing.Color.Black
        Me.chk3F3.Location = New System.Drawing.Point(523, 1489)
        Me.chk3F3.Name = "chk3F3"
        Me.chk3F3.Size = New System.Drawing.Size(15, 14)
        Me.chk3F3.TabIndex = 92
        Me.chk3F3.UseVisualStyleBackColor = True
        '
        'chk3F2
        '
        Me.chk3F2.AutoSize = True
        Me.chk3F2.ForeColor = System.Drawing.Color.Black
        Me.chk3F2.Location = New System.Drawing.Point(523, 1455)
        Me.chk3F2.Name = "chk3F2"
        Me.chk3F2.Size = New System.Drawing.Size(15, 14)
        Me.chk3F2.TabIndex = 91
        Me.chk3F2.UseVisualStyleBackColor = True
        '
        'chk3F1
        '
        Me.chk3F1.AutoSize = True
        Me.chk3F1.ForeColor = System.Drawing.Color.Black
        Me.chk3F1.Location = New System.Drawing.Point(523, 1430)
        Me.chk3F1.Name = "chk3F1"
        Me.chk3F1.Size = New System.Drawing.Size(15, 14)
        Me.chk3F1.TabIndex = 90
        Me.chk3F1.UseVisualStyleBackColor = True
        '
        'lbl3F3
        '
        Me.lbl3F3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3F3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3F3.Location = New System.Drawing.Point(111, 1474)
        Me.lbl3F3.Name = "lbl3F3"
        Me.lbl3F3.Size = New System.Drawing.Size(379, 42)
        Me.lbl3F3.TabIndex = 89
        Me.lbl3F3.Text = "3. Referrals made on behalf of consumers (either written or other formal referral" & _
    "s)."
        Me.lbl3F3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl3F2
        '
        Me.lbl3F2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3F2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3F2.Location = New System.Drawing.Point(111, 1449)
        Me.lbl3F2.Name = "lbl3F2"
        Me.lbl3F2.Size = New System.Drawing.Size(379, 25)
        Me.lbl3F2.TabIndex = 88
        Me.lbl3F2.Text = "2. Dates of Service Contract"
        Me.lbl3F2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl3F1
        '
        Me.lbl3F1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3F1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3F1.Location = New System.Drawing.Point(111, 1424)
        Me.lbl3F1.Name = "lbl3F1"
        Me.lbl3F1.Size = New System.Drawing.Size(379, 25)
        Me.lbl3F1.TabIndex = 87
        Me.lbl3F1.Text = "1. Specific services received"
        Me.lbl3F1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl3F
        '
        Me.lbl3F.AutoSize = True
        Me.lbl3F.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3F.Location = New System.Drawing.Point(69, 1407)
        Me.lbl3F.Name = "lbl3F"
        Me.lbl3F.Size = New System.Drawing.Size(325, 15)
        Me.lbl3F.TabIndex = 86
        Me.lbl3F.Text = "F. There is a record of specific services provided including:"
        Me.lbl3F.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chk3E
        '
        Me.chk3E.AutoSize = True
        Me.chk3E.ForeColor = System.Drawing.Color.Black
        Me.chk3E.Location = New System.Drawing.Point(523, 1369)
        Me.chk3E.Name = "chk3E"
        Me.chk3E.Size = New System.Drawing.Size(15, 14)
        Me.chk3E.TabIndex = 85
        Me.chk3E.UseVisualStyleBackColor = True
        '
        'lbl3E
        '
        Me.lbl3E.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3E.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3E.Location = New System.Drawing.Point(72, 1344)
        Me.lbl3E.Name = "lbl3E"
        Me.lbl3E.Size = New System.Drawing.Size(418, 63)
        Me.lbl3E.TabIndex = 84
        Me.lbl3E.Text = "E. Rights and responsibility document acknowledges the availability of a contact " & _
    "address and phone number for addressing consumer complaints about CIL services."
        Me.lbl3E.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk3D
        '
        Me.chk3D.AutoSize = True
        Me.chk3D.ForeColor = System.Drawing.Color.Black
        Me.chk3D.Location = New System.Drawing.Point(523, 1316)
        Me.chk3D.Name = "chk3D"
        Me.chk3D.Size = New System.Drawing.Size(15, 14)
        Me.chk3D.TabIndex = 83
        Me.chk3D.UseVisualStyleBackColor = True
        '
        'lbl3D
        '
        Me.lbl3D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3D.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3D.Location = New System.Drawing.Point(72, 1301)
        Me.lbl3D.Name = "lbl3D"
        Me.lbl3D.Size = New System.Drawing.Size(418, 43)
        Me.lbl3D.TabIndex = 82
        Me.lbl3D.Text = "D. Rights and responsibility document acknowledges and describes an internal CIL g" & _
    "rievance process."
        Me.lbl3D.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk3C
        '
        Me.chk3C.AutoSize = True
        Me.chk3C.ForeColor = System.Drawing.Color.Black
        Me.chk3C.Location = New System.Drawing.Point(523, 1273)
        Me.chk3C.Name = "chk3C"
        Me.chk3C.Size = New System.Drawing.Size(15, 14)
        Me.chk3C.TabIndex = 81
        Me.chk3C.UseVisualStyleBackColor = True
        '
        'lbl3C
        '
        Me.lbl3C.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3C.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3C.Location = New System.Drawing.Point(72, 1258)
        Me.lbl3C.Name = "lbl3C"
        Me.lbl3C.Size = New System.Drawing.Size(418, 43)
        Me.lbl3C.TabIndex = 80
        Me.lbl3C.Text = "C. Rights and responsibilities document includes acknowledgement of consumer right" & _
    " to confidentiality."
        Me.lbl3C.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk3B
        '
        Me.chk3B.AutoSize = True
        Me.chk3B.ForeColor = System.Drawing.Color.Black
        Me.chk3B.Location = New System.Drawing.Point(523, 1230)
        Me.chk3B.Name = "chk3B"
        Me.chk3B.Size = New System.Drawing.Size(15, 14)
        Me.chk3B.TabIndex = 79
        Me.chk3B.UseVisualStyleBackColor = True
        '
        'lbl3B
        '
        Me.lbl3B.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3B.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3B.Location = New System.Drawing.Point(72, 1215)
        Me.lbl3B.Name = "lbl3B"
        Me.lbl3B.Size = New System.Drawing.Size(418, 43)
        Me.lbl3B.TabIndex = 78
        Me.lbl3B.Text = "B. Consumer signed and dated notification of rights and responsibilities as a con" & _
    "sumer of the CIL."
        Me.lbl3B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk3A
        '
        Me.chk3A.AutoSize = True
        Me.chk3A.ForeColor = System.Drawing.Color.Black
        Me.chk3A.Location = New System.Drawing.Point(523, 1187)
        Me.chk3A.Name = "chk3A"
        Me.chk3A.Size = New System.Drawing.Size(15, 14)
        Me.chk3A.TabIndex = 77
        Me.chk3A.UseVisualStyleBackColor = True
        '
        'lbl3A
        '
        Me.lbl3A.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl3A.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl3A.Location = New System.Drawing.Point(72, 1172)
        Me.lbl3A.Name = "lbl3A"
        Me.lbl3A.Size = New System.Drawing.Size(418, 43)
        Me.lbl3A.TabIndex = 76
        Me.lbl3A.Text = "A. Annually updated educational and employment status data from intake/ consumer " & _
    "profile forms."
        Me.lbl3A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(69, 1157)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(396, 15)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = "The CIL maintains the following information in each Consumer Record:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStandard3
        '
        Me.lblStandard3.AutoSize = True
        Me.lblStandard3.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStandard3.Location = New System.Drawing.Point(26, 1138)
        Me.lblStandard3.Name = "lblStandard3"
        Me.lblStandard3.Size = New System.Drawing.Size(306, 19)
        Me.lblStandard3.TabIndex = 74
        Me.lblStandard3.Text = "Standard 3 - Consumer Service Record"
        '
        'chk2H
        '
        Me.chk2H.AutoSize = True
        Me.chk2H.ForeColor = System.Drawing.Color.Black
        Me.chk2H.Location = New System.Drawing.Point(523, 1103)
        Me.chk2H.Name = "chk2H"
        Me.chk2H.Size = New System.Drawing.Size(15, 14)
        Me.chk2H.TabIndex = 73
        Me.chk2H.UseVisualStyleBackColor = True
        '
        'lbl2H
        '
        Me.lbl2H.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2H.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2H.Location = New System.Drawing.Point(72, 1080)
        Me.lbl2H.Name = "lbl2H"
        Me.lbl2H.Size = New System.Drawing.Size(418, 58)
        Me.lbl2H.TabIndex = 72
        Me.lbl2H.Text = "H. A sampling of public relations materials reviewed emphasizes attention to equa" & _
    "l access to society for all individuals with disabilities."
        Me.lbl2H.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2G
        '
        Me.chk2G.AutoSize = True
        Me.chk2G.ForeColor = System.Drawing.Color.Black
        Me.chk2G.Location = New System.Drawing.Point(523, 1058)
        Me.chk2G.Name = "chk2G"
        Me.chk2G.Size = New System.Drawing.Size(15, 14)
        Me.chk2G.TabIndex = 71
        Me.chk2G.UseVisualStyleBackColor = True
        '
        'lbl2G
        '
        Me.lbl2G.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2G.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2G.Location = New System.Drawing.Point(72, 1049)
        Me.lbl2G.Name = "lbl2G"
        Me.lbl2G.Size = New System.Drawing.Size(418, 31)
        Me.lbl2G.TabIndex = 70
        Me.lbl2G.Text = "G. Reader assistance is made available at the CIL upon request."
        Me.lbl2G.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2F
        '
        Me.chk2F.AutoSize = True
        Me.chk2F.ForeColor = System.Drawing.Color.Black
        Me.chk2F.Location = New System.Drawing.Point(523, 1027)
        Me.chk2F.Name = "chk2F"
        Me.chk2F.Size = New System.Drawing.Size(15, 14)
        Me.chk2F.TabIndex = 69
        Me.chk2F.UseVisualStyleBackColor = True
        '
        'lbl2F
        '
        Me.lbl2F.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2F.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2F.Location = New System.Drawing.Point(72, 1018)
        Me.lbl2F.Name = "lbl2F"
        Me.lbl2F.Size = New System.Drawing.Size(418, 31)
        Me.lbl2F.TabIndex = 68
        Me.lbl2F.Text = "F. Interpreters are available at the CIL upon request."
        Me.lbl2F.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2E
        '
        Me.chk2E.AutoSize = True
        Me.chk2E.ForeColor = System.Drawing.Color.Black
        Me.chk2E.Location = New System.Drawing.Point(523, 988)
        Me.chk2E.Name = "chk2E"
        Me.chk2E.Size = New System.Drawing.Size(15, 14)
        Me.chk2E.TabIndex = 67
        Me.chk2E.UseVisualStyleBackColor = True
        '
        'lbl2E
        '
        Me.lbl2E.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2E.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2E.Location = New System.Drawing.Point(72, 971)
        Me.lbl2E.Name = "lbl2E"
        Me.lbl2E.Size = New System.Drawing.Size(418, 47)
        Me.lbl2E.TabIndex = 66
        Me.lbl2E.Text = "E. The CIL is accessible to persons with disabilites requiring alternative means o" & _
    "f ensuring ways of access to CIL services."
        Me.lbl2E.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2D
        '
        Me.chk2D.AutoSize = True
        Me.chk2D.ForeColor = System.Drawing.Color.Black
        Me.chk2D.Location = New System.Drawing.Point(523, 934)
        Me.chk2D.Name = "chk2D"
        Me.chk2D.Size = New System.Drawing.Size(15, 14)
        Me.chk2D.TabIndex = 65
        Me.chk2D.UseVisualStyleBackColor = True
        '
        'lbl2D
        '
        Me.lbl2D.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2D.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2D.Location = New System.Drawing.Point(72, 910)
        Me.lbl2D.Name = "lbl2D"
        Me.lbl2D.Size = New System.Drawing.Size(418, 61)
        Me.lbl2D.TabIndex = 64
        Me.lbl2D.Text = "D. There are TDD/ TTY's and/or other available means, either by the CIL itself or " & _
    "through contract, of communication to ensure access at the CIL for persons with h" & _
    "earing disabilities."
        Me.lbl2D.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2C
        '
        Me.chk2C.AutoSize = True
        Me.chk2C.ForeColor = System.Drawing.Color.Black
        Me.chk2C.Location = New System.Drawing.Point(523, 881)
        Me.chk2C.Name = "chk2C"
        Me.chk2C.Size = New System.Drawing.Size(15, 14)
        Me.chk2C.TabIndex = 63
        Me.chk2C.UseVisualStyleBackColor = True
        '
        'lbl2C
        '
        Me.lbl2C.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2C.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2C.Location = New System.Drawing.Point(72, 864)
        Me.lbl2C.Name = "lbl2C"
        Me.lbl2C.Size = New System.Drawing.Size(418, 46)
        Me.lbl2C.TabIndex = 62
        Me.lbl2C.Text = "C. The CIL is totally physically accessible for persons with mobility disabilitie" & _
    "s."
        Me.lbl2C.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chk2B
        '
        Me.chk2B.AutoSize = True
        Me.chk2B.ForeColor = System.Drawing.Color.Black
        Me.chk2B.Location = New System.Drawing.Point(523, 826)
        Me.chk2B.Name = "chk2B"
        Me.chk2B.Size = New System.Drawing.Size(15, 14)
        Me.chk2B.TabIndex = 61
        Me.chk2B.UseVisualStyleBackColor = True
        '
        'lbl2B
        '
        Me.lbl2B.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2B.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2B.Location = New System.Drawing.Point(72, 800)
        Me.lbl2B.Name = "lbl2B"
        Me.lbl2B.Size = New System.Drawing.Size(418, 64)
        Me.lbl2B.TabIndex = 60
        Me.lbl2B.Text = "B. CIL makes available in alternative format, including Braille, large print, cass" & _
    "ette tape, electronic disk, etc... upon request, all of its written policies and" & _
    " materials and IL services."
        Me.lbl2B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA
        '
        Me.lblA.AutoSize = True
        Me.lblA.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA.Location = New System.Drawing.Point(33, 214)
        Me.lblA.Name = "lblA"
        Me.lblA.Size = New System.Drawing.Size(124, 15)
        Me.lblA.TabIndex = 38
        Me.lblA.Text = "A.     Governing Board"
        '
        'lblStandard1
        '
        Me.lblStandard1.AutoSize = True
        Me.lblStandard1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStandard1.Location = New System.Drawing.Point(32, 194)
        Me.lblStandard1.Name = "lblStandard1"
        Me.lblStandard1.Size = New System.Drawing.Size(243, 19)
        Me.lblStandard1.TabIndex = 18
        Me.lblStandard1.Text = "Standard 1 Consumer Control:"
        '
        'chk2A
        '
        Me.chk2A.AutoSize = True
        Me.chk2A.ForeColor = System.Drawing.Color.Black
        Me.chk2A.Location = New System.Drawing.Point(523, 741)
        Me.chk2A.Name = "chk2A"
        Me.chk2A.Size = New System.Drawing.Size(15, 14)
        Me.chk2A.TabIndex = 59
        Me.chk2A.UseVisualStyleBackColor = True
        '
        'lbl2A
        '
        Me.lbl2A.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl2A.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl2A.Location = New System.Drawing.Point(72, 694)
        Me.lbl2A.Name = "lbl2A"
        Me.lbl2A.Size = New System.Drawing.Size(418, 106)
        Me.lbl2A.TabIndex = 57
        Me.lbl2A.Text = resources.GetString("lbl2A.Text")
        Me.lbl2A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStandard2
        '
        Me.lblStandard2.AutoSize = True
        Me.lblStandard2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStandard2.Location = New System.Drawing.Point(26, 675)
        Me.lblStandard2.Name = "lblStandard2"
        Me.lblStandard2.Size = New System.Drawing.Size(208, 19)
        Me.lblStandard2.TabIndex = 56
        Me.lblStandard2.Text = "Standard 2 - Equal Access"
        '
        'chkA2c
        '
        Me.chkA2c.AutoSize = True
        Me.chkA2c.ForeColor = System.Drawing.Color.Black
        Me.chkA2c.Location = New System.Drawing.Point(523, 503)
        Me.chkA2c.Name = "chkA2c"
        Me.chkA2c.Size = New System.Drawing.Size(15, 14)
        Me.chkA2c.TabIndex = 52
        Me.chkA2c.UseVisualStyleBackColor = True
        '
        'lblA2c
        '
        Me.lblA2c.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA2c.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA2c.Location = New System.Drawing.Point(72, 494)
        Me.lblA2c.Name = "lblA2c"
        Me.lblA2c.Size = New System.Drawing.Size(418, 30)
        Me.lblA2c.TabIndex = 54
        Me.lblA2c.Text = "c. The governing board is the principal governing body of the CIL."
        Me.lblA2c.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkA2b
        '
        Me.chkA2b.AutoSize = True
        Me.chkA2b.ForeColor = System.Drawing.Color.Black
        Me.chkA2b.Location = New System.Drawing.Point(523, 472)
        Me.chkA2b.Name = "chkA2b"
        Me.chkA2b.Size = New System.Drawing.Size(15, 14)
        Me.chkA2b.TabIndex = 51
        Me.chkA2b.UseVisualStyleBackColor = True
        '
        'lblA2b
        '
        Me.lblA2b.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA2b.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA2b.Location = New System.Drawing.Point(72, 463)
        Me.lblA2b.Name = "lblA2b"
        Me.lblA2b.Size = New System.Drawing.Size(418, 30)
        Me.lblA2b.TabIndex = 52
        Me.lblA2b.Text = "b. Do the CIL bylaws specify board members roles and responsibilities?"
        Me.lblA2b.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtA2a
        '
        Me.txtA2a.Location = New System.Drawing.Point(72, 433)
        Me.txtA2a.Multiline = True
        Me.txtA2a.Name = "txtA2a"
        Me.txtA2a.Size = New System.Drawing.Size(418, 31)
        Me.txtA2a.TabIndex = 50
        '
        'lblA2a2
        '
        Me.lblA2a2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA2a2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA2a2.Location = New System.Drawing.Point(72, 389)
        Me.lblA2a2.Name = "lblA2a2"
        Me.lblA2a2.Size = New System.Drawing.Size(418, 40)
        Me.lblA2a2.TabIndex = 50
        Me.lblA2a2.Text = "If decision or veto autority rests in a body other than the governing board, pleas" & _
    "e describe."
        Me.lblA2a2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkA2a
        '
        Me.chkA2a.AutoSize = True
        Me.chkA2a.ForeColor = System.Drawing.Color.Black
        Me.chkA2a.Location = New System.Drawing.Point(523, 363)
        Me.chkA2a.Name = "chkA2a"
        Me.chkA2a.Size = New System.Drawing.Size(15, 14)
        Me.chkA2a.TabIndex = 49
        Me.chkA2a.UseVisualStyleBackColor = True
        '
        'chkA1c
        '
        Me.chkA1c.AutoSize = True
        Me.chkA1c.ForeColor = System.Drawing.Color.Black
        Me.chkA1c.Location = New System.Drawing.Point(523, 309)
        Me.chkA1c.Name = "chkA1c"
        Me.chkA1c.Size = New System.Drawing.Size(15, 14)
        Me.chkA1c.TabIndex = 48
        Me.chkA1c.UseVisualStyleBackColor = True
        '
        'txtA1b
        '
        Me.txtA1b.Location = New System.Drawing.Point(503, 279)
        Me.txtA1b.Name = "txtA1b"
        Me.txtA1b.Size = New System.Drawing.Size(51, 20)
        Me.txtA1b.TabIndex = 47
        Me.txtA1b.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtA1a
        '
        Me.txtA1a.Location = New System.Drawing.Point(503, 250)
        Me.txtA1a.Name = "txtA1a"
        Me.txtA1a.Size = New System.Drawing.Size(51, 20)
        Me.txtA1a.TabIndex = 46
        Me.txtA1a.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblA2a
        '
        Me.lblA2a.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA2a.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA2a.Location = New System.Drawing.Point(72, 349)
        Me.lblA2a.Name = "lblA2a"
        Me.lblA2a.Size = New System.Drawing.Size(418, 40)
        Me.lblA2a.TabIndex = 44
        Me.lblA2a.Text = "a. Bylaws or other documents or practices of the CIL ensure that policy decisions " & _
    "are vested with the governing board?"
        Me.lblA2a.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA2
        '
        Me.lblA2.AutoSize = True
        Me.lblA2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA2.Location = New System.Drawing.Point(51, 334)
        Me.lblA2.Name = "lblA2"
        Me.lblA2.Size = New System.Drawing.Size(269, 15)
        Me.lblA2.TabIndex = 43
        Me.lblA2.Text = "2.  The board is the principal policy making body"
        '
        'lblA1c
        '
        Me.lblA1c.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA1c.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA1c.Location = New System.Drawing.Point(72, 302)
        Me.lblA1c.Name = "lblA1c"
        Me.lblA1c.Size = New System.Drawing.Size(418, 26)
        Me.lblA1c.TabIndex = 42
        Me.lblA1c.Text = "c. The CIL has a process for nominating and electing board members."
        Me.lblA1c.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA1b
        '
        Me.lblA1b.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA1b.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA1b.Location = New System.Drawing.Point(72, 274)
        Me.lblA1b.Name = "lblA1b"
        Me.lblA1b.Size = New System.Drawing.Size(418, 28)
        Me.lblA1b.TabIndex = 41
        Me.lblA1b.Text = "b. No. of governing board members with disabilities."
        Me.lblA1b.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA1a
        '
        Me.lblA1a.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblA1a.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA1a.Location = New System.Drawing.Point(72, 244)
        Me.lblA1a.Name = "lblA1a"
        Me.lblA1a.Size = New System.Drawing.Size(418, 30)
        Me.lblA1a.TabIndex = 40
        Me.lblA1a.Text = "a. No. of persons on governing board. "
        Me.lblA1a.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblA1
        '
        Me.lblA1.AutoSize = True
        Me.lblA1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblA1.Location = New System.Drawing.Point(51, 229)
        Me.lblA1.Name = "lblA1"
        Me.lblA1.Size = New System.Drawing.Size(200, 15)
        Me.lblA1.TabIndex = 39
        Me.lblA1.Text = "1.  Verification of Consumer Control"
        '
        'lblInfo2
        '
        Me.lblInfo2.AutoSize = True
        Me.lblInfo2.Location = New System.Drawing.Point(169, 180)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(279, 14)
        Me.lblInfo2.TabIndex = 37
        Me.lblInfo2.Text = "(Some questions may not pertain to your agency)"
        Me.lblInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblInfo1
        '
        Me.lblInfo1.AutoSize = True
        Me.lblInfo1.Location = New System.Drawing.Point(146, 166)
        Me.lblInfo1.Name = "lblInfo1"
        Me.lblInfo1.Size = New System.Drawing.Size(326, 14)
        Me.lblInfo1.TabIndex = 36
        Me.lblInfo1.Text = "(Information for use with RSA 704 and Site Profile reports)"
        Me.lblInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtMissionStatement
        '
        Me.txtMissionStatement.Location = New System.Drawing.Point(114, 127)
        Me.txtMissionStatement.Multiline = True
        Me.txtMissionStatement.Name = "txtMissionStatement"
        Me.txtMissionStatement.Size = New System.Drawing.Size(381, 35)
        Me.txtMissionStatement.TabIndex = 35
        '
        'lblMissionStatement
        '
        Me.lblMissionStatement.AutoSize = True
        Me.lblMissionStatement.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMissionStatement.Location = New System.Drawing.Point(3, 130)
        Me.lblMissionStatement.Name = "lblMissionStatement"
        Me.lblMissionStatement.Size = New System.Drawing.Size(111, 14)
        Me.lblMissionStatement.TabIndex = 34
        Me.lblMissionStatement.Text = "Mission Statement"
        Me.lblMissionStatement.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStaffSize
        '
        Me.lblStaffSize.AutoSize = True
        Me.lblStaffSize.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStaffSize.Location = New System.Drawing.Point(33, 104)
        Me.lblStaffSize.Name = "lblStaffSize"
        Me.lblStaffSize.Size = New System.Drawing.Size(72, 14)
        Me.lblStaffSize.TabIndex = 33
        Me.lblStaffSize.Text = "Size of Staff"
        '
        'txtStaffSize
        '
        Me.txtStaffSize.Location = New System.Drawing.Point(114, 101)
        Me.txtStaffSize.Name = "txtStaffSize"
        Me.txtStaffSize.Size = New System.Drawing.Size(41, 20)
        Me.txtStaffSize.TabIndex = 32
        '
        'txtZip9
        '
        Me.txtZip9.Location = New System.Drawing.Point(454, 74)
        Me.txtZip9.Name = "txtZip9"
        Me.txtZip9.Size = New System.Drawing.Size(41, 20)
        Me.txtZip9.TabIndex = 30
        '
        'txtZip
        '
        Me.txtZip.Location = New System.Drawing.Point(370, 74)
        Me.txtZip.Name = "txtZip"
        Me.txtZip.Size = New System.Drawing.Size(78, 20)
        Me.txtZip.TabIndex = 28
        '
        'acState
        '
        Me.acState.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acState.FormattingEnabled = True
        Me.acState.Location = New System.Drawing.Point(303, 74)
        Me.acState.Name = "acState"
        Me.acState.Size = New System.Drawing.Size(52, 22)
        Me.acState.TabIndex = 27
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.Location = New System.Drawing.Point(312, 58)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(35, 14)
        Me.lblState.TabIndex = 26
        Me.lblState.Text = "State"
        '
        'lblCity
        '
        Me.lblCity.AutoSize = True
        Me.lblCity.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.Location = New System.Drawing.Point(72, 78)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(28, 14)
        Me.lblCity.TabIndex = 25
        Me.lblCity.Text = "City"
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(113, 75)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(176, 20)
        Me.txtCity.TabIndex = 24
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddress.Location = New System.Drawing.Point(51, 38)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(55, 14)
        Me.lblAddress.TabIndex = 23
        Me.lblAddress.Text = "Address"
        '
        'txtAddress
        '
        Me.txtAddress.Location = New System.Drawing.Point(113, 35)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(382, 20)
        Me.txtAddress.TabIndex = 22
        '
        'lblCenterName
        '
        Me.lblCenterName.AutoSize = True
        Me.lblCenterName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCenterName.Location = New System.Drawing.Point(27, 12)
        Me.lblCenterName.Name = "lblCenterName"
        Me.lblCenterName.Size = New System.Drawing.Size(79, 14)
        Me.lblCenterName.TabIndex = 21
        Me.lblCenterName.Text = "Center Name"
        '
        'txtCenterName
        '
        Me.txtCenterName.Location = New System.Drawing.Point(113, 9)
        Me.txtCenterName.Name = "txtCenterName"
        Me.txtCenterName.Size = New System.Drawing.Size(382, 20)
        Me.txtCenterName.TabIndex = 20
        '
        'lblZip
        '
        Me.lblZip.AutoSize = True
        Me.lblZip.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZip.Location = New System.Drawing.Point(399, 58)
        Me.lblZip.Name = "lblZip"
        Me.lblZip.Size = New System.Drawing.Size(24, 14)
        Me.lblZip.TabIndex = 29
        Me.lblZip.Text = "Zip"
        '
        'lblZip9
        '
        Me.lblZip9.AutoSize = True
        Me.lblZip9.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZip9.Location = New System.Drawing.Point(462, 58)
        Me.lblZip9.Name = "lblZip9"
        Me.lblZip9.Size = New System.Drawing.Size(30, 14)
        Me.lblZip9.TabIndex = 31
        Me.lblZip9.Text = "Zip9"
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlButtons.Controls.Add(Me.btnExit)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 717)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(593, 65)
        Me.pnlButtons.TabIndex = 21
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnExit.Location = New System.Drawing.Point(497, 6)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(89, 52)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'frmSiteProfile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(593, 782)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlButtons)
        Me.Name = "frmSiteProfile"
        Me.Text = "Site Profile"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblScroll As System.Windows.Forms.Label
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents lblStandard1 As System.Windows.Forms.Label
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    Friend WithEvents txtMissionStatement As System.Windows.Forms.TextBox
    Friend WithEvents lblMissionStatement As System.Windows.Forms.Label
    Friend WithEvents lblStaffSize As System.Windows.Forms.Label
    Friend WithEvents txtStaffSize As System.Windows.Forms.TextBox
    Friend WithEvents lblZip9 As System.Windows.Forms.Label
    Friend WithEvents txtZip9 As System.Windows.Forms.TextBox
    Friend WithEvents lblZip As System.Windows.Forms.Label
    Friend WithEvents txtZip As System.Windows.Forms.TextBox
    Friend WithEvents acState As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents txtAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblCenterName As System.Windows.Forms.Label
    Friend WithEvents txtCenterName As System.Windows.Forms.TextBox
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblA1 As System.Windows.Forms.Label
    Friend WithEvents lblA As System.Windows.Forms.Label
    Friend WithEvents lblA1c As System.Windows.Forms.Label
    Friend WithEvents lblA1b As System.Windows.Forms.Label
    Friend WithEvents lblA1a As System.Windows.Forms.Label
    Friend WithEvents lblA2 As System.Windows.Forms.Label
    Friend WithEvents lblA2a As System.Windows.Forms.Label
    Friend WithEvents txtA1b As System.Windows.Forms.TextBox
    Friend WithEvents txtA1a As System.Windows.Forms.TextBox
    Friend WithEvents chkA1c As System.Windows.Forms.CheckBox
    Friend WithEvents txtA2a As System.Windows.Forms.TextBox
    Friend WithEvents lblA2a2 As System.Windows.Forms.Label
    Friend WithEvents chkA2a As System.Windows.Forms.CheckBox
    Friend WithEvents chkA2b As System.Windows.Forms.CheckBox
    Friend WithEvents lblA2b As System.Windows.Forms.Label
    Friend WithEvents chkA2c As System.Windows.Forms.CheckBox
    Friend WithEvents lblA2c As System.Windows.Forms.Label
    Friend WithEvents lbl2A As System.Windows.Forms.Label
    Friend WithEvents lblStandard2 As System.Windows.Forms.Label
    Friend WithEvents chk2A As System.Windows.Forms.CheckBox
    Friend WithEvents chk2C As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2C As System.Windows.Forms.Label
    Friend WithEvents chk2B As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2B As System.Windows.Forms.Label
    Friend WithEvents lbl2H As System.Windows.Forms.Label
    Friend WithEvents chk2G As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2G As System.Windows.Forms.Label
    Friend WithEvents chk2F As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2F As System.Windows.Forms.Label
    Friend WithEvents chk2E As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2E As System.Windows.Forms.Label
    Friend WithEvents chk2D As System.Windows.Forms.CheckBox
    Friend WithEvents lbl2D As System.Windows.Forms.Label
    Friend WithEvents chk2H As System.Windows.Forms.CheckBox
    Friend WithEvents lblStandard3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chk3C As System.Windows.Forms.CheckBox
    Friend WithEvents lbl3C As System.Windows.Forms.Label
    Friend WithEvents chk3B As System.Windows.Forms.CheckBox
    Friend WithEvents lbl3B As System.Windows.Forms.Label
    Friend WithEvents chk3A As System.Windows.Forms.CheckBox
    Friend WithEvents lbl3A As System.Windows.Forms.Label
    Friend WithEvents lbl3F2 As System.Windows.Forms.Label
    Friend WithEvents lbl3F1 As System.Windows.Forms.Label
    Friend WithEvents lbl3F As System.Windows.Forms.Label
    Friend WithEvents chk3E As System.Windows.Forms.CheckBox
    Friend WithEvents lbl3E As System.Windows.Forms.Label
    Friend WithEvents chk3D As System.Windows.Forms.CheckBox
    Friend WithEvents lbl3D As System.Windows.Forms.Label
    Friend WithEvents lbl3F3 As System.Windows.Forms.Label
    Friend WithEvents lbl4A As System.Windows.Forms.Label
    Friend WithEvents lbl4 As System.Windows.Forms.Label
    Friend WithEvents lblStandard4 As System.Windows.Forms.Label
    Friend WithEvents chk3F3 As System.Windows.Forms.CheckBox
    Friend WithEvents chk3F2 As System.Windows.Forms.CheckBox
    Friend WithEvents chk3F1 As System.Windows.Forms.CheckBox
    Friend WithEvents lbl5 As System.Windows.Forms.Label
    Friend WithEvents lblStandard5 As System.Windows.Forms.Label
    Friend WithEvents chk4D As System.Windows.Forms.CheckBox
    Friend WithEvents chk4C As System.Windows.Forms.CheckBox
    Friend WithEvents chk4B As System.Windows.Forms.CheckBox
    Friend WithEvents chk4A As System.Windows.Forms.CheckBox
    Friend WithEvents lbl4D As System.Windows.Forms.Label
    Friend WithEvents lbl4C As System.Windows.Forms.Label
    Friend WithEvents lbl4B As System.Windows.Forms.Label
    Friend WithEvents chk5B As System.Windows.Forms.CheckBox
    Friend WithEvents chk5A As System.Windows.Forms.CheckBox
    Friend WithEvents lbl5B As System.Windows.Forms.Label
    Friend WithEvents lbl5A As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOSMinority As System.Windows.Forms.TextBox
    Friend WithEvents txtOSDis As System.Windows.Forms.TextBox
    Friend WithEvents txtOStotNum As System.Windows.Forms.TextBox
    Friend WithEvents txtDMSMinority As System.Windows.Forms.TextBox
    Friend WithEvents txtDMSDis As System.Windows.Forms.TextBox
    Friend WithEvents txtDMStotNum As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPhone As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
