Partial Class frmIRDetail

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents acAccessCode As WinFormControls.AutoCompleteComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExportToWord As System.Windows.Forms.Button
    Friend WithEvents tooltipExportToWord As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSaveExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsNewService As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents dgStaffRefs As WinFormControls.DataTableGridView
    Friend WithEvents dgOrgRefs As WinFormControls.DataTableGridView
    Friend WithEvents dtRequestTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblRequestDate As System.Windows.Forms.Label
    Friend WithEvents dtRequestDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents acHours As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblHours As System.Windows.Forms.Label
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents lblRefSource As System.Windows.Forms.Label
    Friend WithEvents acRefSource As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblService As System.Windows.Forms.Label
    Friend WithEvents acService As WinFormControls.AutoCompleteComboBox
    Friend WithEvents acRefFromOrg As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblRefFromOrg As System.Windows.Forms.Label
    Friend WithEvents lblPrimaryRef As System.Windows.Forms.Label
    Friend WithEvents acPrimaryRefTo As WinFormControls.AutoCompleteComboBox
    Friend WithEvents txtAge As System.Windows.Forms.TextBox
    Friend WithEvents lblAge As System.Windows.Forms.Label
    Friend WithEvents lblAddress1 As System.Windows.Forms.Label
    Friend WithEvents txtAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents lblCity As System.Windows.Forms.Label
    Friend WithEvents txtCity As System.Windows.Forms.TextBox
    Friend WithEvents acState As WinFormControls.AutoCompleteComboBox
    Friend WithEvents acStaff As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents lblCounty As System.Windows.Forms.Label
    Friend WithEvents lblDisability As System.Windows.Forms.Label
    Friend WithEvents acDisability As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblHomePhone As System.Windows.Forms.Label
    Friend WithEvents lblDOB As System.Windows.Forms.Label
    Friend WithEvents lblZip As System.Windows.Forms.Label
    Friend WithEvents lblZip9 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblFirstName As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblLastName As System.Windows.Forms.Label
    Friend WithEvents txtLastName As System.Windows.Forms.TextBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents txtHomePhone As WinFormControls.txtPhoneInput
    Friend WithEvents txtDOB As WinFormControls.txtDateInput
    Friend WithEvents lblGender As System.Windows.Forms.Label
    Friend WithEvents lblContactType As System.Windows.Forms.Label
    Friend WithEvents lblConsumerNotes As System.Windows.Forms.Label
    Friend WithEvents txtConsumerNotes As System.Windows.Forms.TextBox
    Friend WithEvents txtZip9 As WinFormControls.txtNumericInput
    Friend WithEvents txtZip As WinFormControls.txtNumericInput
    Friend WithEvents acCounty As WinFormControls.AutoCompleteComboBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents acGender As WinFormControls.AutoCompleteComboBox
    Friend WithEvents acContactType As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblCellPhone As System.Windows.Forms.Label
    Friend WithEvents txtCellPhone As WinFormControls.txtPhoneInput
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWorkPhone As WinFormControls.txtPhoneInput
    Friend WithEvents lblStaff As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIRDetail))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.lblHomePhone = New System.Windows.Forms.Label()
        Me.lblCellPhone = New System.Windows.Forms.Label()
        Me.lblDOB = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.txtEmail = New System.Windows.Forms.TextBox()
        Me.lblAddress2 = New System.Windows.Forms.Label()
        Me.txtAddress2 = New System.Windows.Forms.TextBox()
        Me.txtAge = New System.Windows.Forms.TextBox()
        Me.lblAge = New System.Windows.Forms.Label()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.lblCity = New System.Windows.Forms.Label()
        Me.acDisability = New WinFormControls.AutoCompleteComboBox()
        Me.lblDisability = New System.Windows.Forms.Label()
        Me.lblZip = New System.Windows.Forms.Label()
        Me.lblZip9 = New System.Windows.Forms.Label()
        Me.acState = New WinFormControls.AutoCompleteComboBox()
        Me.acStaff = New WinFormControls.AutoCompleteComboBox()
        Me.lblState = New System.Windows.Forms.Label()
        Me.lblCounty = New System.Windows.Forms.Label()
        Me.lblAddress1 = New System.Windows.Forms.Label()
        Me.txtAddress1 = New System.Windows.Forms.TextBox()
        Me.lblPrimaryRef = New System.Windows.Forms.Label()
        Me.acPrimaryRefTo = New WinFormControls.AutoCompleteComboBox()
        Me.dtRequestTime = New System.Windows.Forms.DateTimePicker()
        Me.lblRequestDate = New System.Windows.Forms.Label()
        Me.dtRequestDate = New System.Windows.Forms.DateTimePicker()
        Me.acHours = New WinFormControls.AutoCompleteComboBox()
        Me.lblHours = New System.Windows.Forms.Label()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.acRefFromOrg = New WinFormControls.AutoCompleteComboBox()
        Me.lblRefFromOrg = New System.Windows.Forms.Label()
        Me.lblService = New System.Windows.Forms.Label()
        Me.acService = New WinFormControls.AutoCompleteComboBox()
        Me.lblRefSource = New System.Windows.Forms.Label()
        Me.acRefSource = New WinFormControls.AutoCompleteComboBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.acAccessCode = New WinFormControls.AutoCompleteComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnExportToWord = New System.Windows.Forms.Button()
        Me.dgOrgRefs = New WinFormControls.DataTableGridView()
        Me.dgStaffRefs = New WinFormControls.DataTableGridView()
        Me.lblStaff = New System.Windows.Forms.Label()
        Me.txtWorkPhone = New WinFormControls.txtPhoneInput()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.acGender = New WinFormControls.AutoCompleteComboBox()
        Me.acContactType = New WinFormControls.AutoCompleteComboBox()
        Me.acCounty = New WinFormControls.AutoCompleteComboBox()
        Me.txtZip9 = New WinFormControls.txtNumericInput()
        Me.txtZip = New WinFormControls.txtNumericInput()
        Me.txtDOB = New WinFormControls.txtDateInput()
        Me.txtCellPhone = New WinFormControls.txtPhoneInput()
        Me.txtHomePhone = New WinFormControls.txtPhoneInput()
        Me.txtFirstName = New System.Windows.Forms.TextBox()
        Me.txtLastName = New System.Windows.Forms.TextBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblContactType = New System.Windows.Forms.Label()
        Me.lblGender = New System.Windows.Forms.Label()
        Me.lblLastName = New System.Windows.Forms.Label()
        Me.lblFirstName = New System.Windows.Forms.Label()
        Me.txtConsumerNotes = New System.Windows.Forms.TextBox()
        Me.lblConsumerNotes = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsSaveExit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsNewService = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsExit = New System.Windows.Forms.ToolStripButton()
        Me.tooltipExportToWord = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblHomePhone
        '
        Me.lblHomePhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblHomePhone.Location = New System.Drawing.Point(8, 56)
        Me.lblHomePhone.Name = "lblHomePhone"
        Me.lblHomePhone.Size = New System.Drawing.Size(96, 16)
        Me.lblHomePhone.TabIndex = 12
        Me.lblHomePhone.Text = "Ho&me Phone"
        '
        'lblCellPhone
        '
        Me.lblCellPhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCellPhone.Location = New System.Drawing.Point(216, 56)
        Me.lblCellPhone.Name = "lblCellPhone"
        Me.lblCellPhone.Size = New System.Drawing.Size(96, 16)
        Me.lblCellPhone.TabIndex = 16
        Me.lblCellPhone.Text = "Ce&ll Phone"
        '
        'lblDOB
        '
        Me.lblDOB.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDOB.Location = New System.Drawing.Point(344, 8)
        Me.lblDOB.Name = "lblDOB"
        Me.lblDOB.Size = New System.Drawing.Size(96, 16)
        Me.lblDOB.TabIndex = 4
        Me.lblDOB.Text = "&Date of Birth"
        '
        'lblEmail
        '
        Me.lblEmail.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblEmail.Location = New System.Drawing.Point(320, 56)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(168, 16)
        Me.lblEmail.TabIndex = 18
        Me.lblEmail.Text = "&Email Address"
        '
        'txtEmail
        '
        Me.txtEmail.AccessibleName = "Email Address"
        Me.txtEmail.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEmail.Location = New System.Drawing.Point(320, 72)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(168, 23)
        Me.txtEmail.TabIndex = 19
        '
        'lblAddress2
        '
        Me.lblAddress2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAddress2.Location = New System.Drawing.Point(344, 104)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(352, 16)
        Me.lblAddress2.TabIndex = 24
        Me.lblAddress2.Text = "Add&ress 2"
        '
        'txtAddress2
        '
        Me.txtAddress2.AccessibleName = "Address 2"
        Me.txtAddress2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAddress2.Location = New System.Drawing.Point(344, 120)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(352, 23)
        Me.txtAddress2.TabIndex = 25
        '
        'txtAge
        '
        Me.txtAge.AccessibleName = "Age"
        Me.txtAge.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAge.Location = New System.Drawing.Point(448, 24)
        Me.txtAge.Name = "txtAge"
        Me.txtAge.Size = New System.Drawing.Size(40, 24)
        Me.txtAge.TabIndex = 7
        '
        'lblAge
        '
        Me.lblAge.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAge.Location = New System.Drawing.Point(448, 8)
        Me.lblAge.Name = "lblAge"
        Me.lblAge.Size = New System.Drawing.Size(40, 16)
        Me.lblAge.TabIndex = 6
        Me.lblAge.Text = "&Age"
        '
        'txtCity
        '
        Me.txtCity.AccessibleName = "City"
        Me.txtCity.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCity.Location = New System.Drawing.Point(8, 168)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(173, 23)
        Me.txtCity.TabIndex = 27
        '
        'lblCity
        '
        Me.lblCity.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCity.Location = New System.Drawing.Point(8, 152)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(192, 16)
        Me.lblCity.TabIndex = 26
        Me.lblCity.Text = "&City"
        '
        'acDisability
        '
        Me.acDisability.AccessibleName = "Disability"
        Me.acDisability.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acDisability.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acDisability.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acDisability.Location = New System.Drawing.Point(496, 72)
        Me.acDisability.Name = "acDisability"
        Me.acDisability.Size = New System.Drawing.Size(200, 24)
        Me.acDisability.TabIndex = 21
        '
        'lblDisability
        '
        Me.lblDisability.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblDisability.Location = New System.Drawing.Point(496, 56)
        Me.lblDisability.Name = "lblDisability"
        Me.lblDisability.Size = New System.Drawing.Size(200, 16)
        Me.lblDisability.TabIndex = 20
        Me.lblDisability.Text = "&1 Disability"
        '
        'lblZip
        '
        Me.lblZip.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblZip.Location = New System.Drawing.Point(243, 152)
        Me.lblZip.Name = "lblZip"
        Me.lblZip.Size = New System.Drawing.Size(72, 16)
        Me.lblZip.TabIndex = 30
        Me.lblZip.Text = "&Zip"
        '
        'lblZip9
        '
        Me.lblZip9.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblZip9.Location = New System.Drawing.Point(311, 152)
        Me.lblZip9.Name = "lblZip9"
        Me.lblZip9.Size = New System.Drawing.Size(56, 16)
        Me.lblZip9.TabIndex = 32
        Me.lblZip9.Text = "Zip9"
        '
        'acState
        '
        Me.acState.AccessibleName = "State"
        Me.acState.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acState.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acState.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acState.Location = New System.Drawing.Point(188, 168)
        Me.acState.Name = "acState"
        Me.acState.Size = New System.Drawing.Size(48, 24)
        Me.acState.TabIndex = 29
        '
        'acStaff
        '
        Me.acStaff.AccessibleName = "Staff"
        Me.acStaff.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acStaff.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acStaff.Location = New System.Drawing.Point(156, 440)
        Me.acStaff.Name = "acStaff"
        Me.acStaff.Size = New System.Drawing.Size(56, 24)
        Me.acStaff.TabIndex = 56
        '
        'lblState
        '
        Me.lblState.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblState.Location = New System.Drawing.Point(188, 152)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(48, 16)
        Me.lblState.TabIndex = 28
        Me.lblState.Text = "State"
        '
        'lblCounty
        '
        Me.lblCounty.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCounty.Location = New System.Drawing.Point(372, 152)
        Me.lblCounty.Name = "lblCounty"
        Me.lblCounty.Size = New System.Drawing.Size(136, 16)
        Me.lblCounty.TabIndex = 34
        Me.lblCounty.Text = "County"
        '
        'lblAddress1
        '
        Me.lblAddress1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAddress1.Location = New System.Drawing.Point(8, 104)
        Me.lblAddress1.Name = "lblAddress1"
        Me.lblAddress1.Size = New System.Drawing.Size(328, 16)
        Me.lblAddress1.TabIndex = 22
        Me.lblAddress1.Text = "Add&ress 1"
        '
        'txtAddress1
        '
        Me.txtAddress1.AccessibleName = "Address 1"
        Me.txtAddress1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAddress1.Location = New System.Drawing.Point(8, 120)
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.Size = New System.Drawing.Size(328, 23)
        Me.txtAddress1.TabIndex = 23
        '
        'lblPrimaryRef
        '
        Me.lblPrimaryRef.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrimaryRef.Location = New System.Drawing.Point(8, 328)
        Me.lblPrimaryRef.Name = "lblPrimaryRef"
        Me.lblPrimaryRef.Size = New System.Drawing.Size(232, 16)
        Me.lblPrimaryRef.TabIndex = 46
        Me.lblPrimaryRef.Text = "&Primary Referred-To Staff"
        '
        'acPrimaryRefTo
        '
        Me.acPrimaryRefTo.AccessibleName = "Primary Referred To Staff"
        Me.acPrimaryRefTo.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acPrimaryRefTo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acPrimaryRefTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acPrimaryRefTo.ItemHeight = 16
        Me.acPrimaryRefTo.Location = New System.Drawing.Point(8, 344)
        Me.acPrimaryRefTo.Name = "acPrimaryRefTo"
        Me.acPrimaryRefTo.Size = New System.Drawing.Size(232, 24)
        Me.acPrimaryRefTo.TabIndex = 47
        '
        'dtRequestTime
        '
        Me.dtRequestTime.AccessibleDescription = ""
        Me.dtRequestTime.AccessibleName = "Request Time"
        Me.dtRequestTime.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtRequestTime.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.dtRequestTime.Location = New System.Drawing.Point(128, 392)
        Me.dtRequestTime.Name = "dtRequestTime"
        Me.dtRequestTime.ShowUpDown = True
        Me.dtRequestTime.Size = New System.Drawing.Size(112, 24)
        Me.dtRequestTime.TabIndex = 52
        '
        'lblRequestDate
        '
        Me.lblRequestDate.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequestDate.Location = New System.Drawing.Point(8, 376)
        Me.lblRequestDate.Name = "lblRequestDate"
        Me.lblRequestDate.Size = New System.Drawing.Size(232, 16)
        Me.lblRequestDate.TabIndex = 50
        Me.lblRequestDate.Text = "&Request Date"
        '
        'dtRequestDate
        '
        Me.dtRequestDate.AccessibleDescription = ""
        Me.dtRequestDate.AccessibleName = "Request Date"
        Me.dtRequestDate.CustomFormat = "MM/dd/yyyy"
        Me.dtRequestDate.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtRequestDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtRequestDate.Location = New System.Drawing.Point(8, 392)
        Me.dtRequestDate.Name = "dtRequestDate"
        Me.dtRequestDate.Size = New System.Drawing.Size(112, 24)
        Me.dtRequestDate.TabIndex = 51
        '
        'acHours
        '
        Me.acHours.AccessibleName = "Hours"
        Me.acHours.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acHours.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acHours.Location = New System.Drawing.Point(8, 440)
        Me.acHours.Name = "acHours"
        Me.acHours.Size = New System.Drawing.Size(112, 24)
        Me.acHours.TabIndex = 54
        '
        'lblHours
        '
        Me.lblHours.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHours.Location = New System.Drawing.Point(8, 424)
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Size = New System.Drawing.Size(112, 16)
        Me.lblHours.TabIndex = 53
        Me.lblHours.Text = "&Hours"
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotes.Location = New System.Drawing.Point(8, 472)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(232, 16)
        Me.lblNotes.TabIndex = 57
        Me.lblNotes.Text = "Referral &Notes"
        '
        'acRefFromOrg
        '
        Me.acRefFromOrg.AccessibleName = "Referred From Organization"
        Me.acRefFromOrg.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acRefFromOrg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acRefFromOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acRefFromOrg.Location = New System.Drawing.Point(248, 344)
        Me.acRefFromOrg.Name = "acRefFromOrg"
        Me.acRefFromOrg.Size = New System.Drawing.Size(224, 24)
        Me.acRefFromOrg.TabIndex = 49
        '
        'lblRefFromOrg
        '
        Me.lblRefFromOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefFromOrg.Location = New System.Drawing.Point(248, 328)
        Me.lblRefFromOrg.Name = "lblRefFromOrg"
        Me.lblRefFromOrg.Size = New System.Drawing.Size(224, 16)
        Me.lblRefFromOrg.TabIndex = 48
        Me.lblRefFromOrg.Text = "Referred from &Organization"
        '
        'lblService
        '
        Me.lblService.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblService.Location = New System.Drawing.Point(248, 280)
        Me.lblService.Name = "lblService"
        Me.lblService.Size = New System.Drawing.Size(216, 16)
        Me.lblService.TabIndex = 42
        Me.lblService.Text = "Service Re&quested"
        '
        'acService
        '
        Me.acService.AccessibleName = "Service Requested"
        Me.acService.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acService.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acService.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acService.Location = New System.Drawing.Point(248, 296)
        Me.acService.Name = "acService"
        Me.acService.Size = New System.Drawing.Size(224, 24)
        Me.acService.TabIndex = 43
        '
        'lblRefSource
        '
        Me.lblRefSource.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefSource.Location = New System.Drawing.Point(8, 280)
        Me.lblRefSource.Name = "lblRefSource"
        Me.lblRefSource.Size = New System.Drawing.Size(232, 16)
        Me.lblRefSource.TabIndex = 40
        Me.lblRefSource.Text = "&How did you hear about us?"
        '
        'acRefSource
        '
        Me.acRefSource.AccessibleName = "Referral Source"
        Me.acRefSource.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acRefSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acRefSource.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acRefSource.Location = New System.Drawing.Point(8, 296)
        Me.acRefSource.Name = "acRefSource"
        Me.acRefSource.Size = New System.Drawing.Size(232, 24)
        Me.acRefSource.TabIndex = 41
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.acAccessCode)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.btnExportToWord)
        Me.Panel1.Controls.Add(Me.dgOrgRefs)
        Me.Panel1.Controls.Add(Me.dgStaffRefs)
        Me.Panel1.Controls.Add(Me.acStaff)
        Me.Panel1.Controls.Add(Me.lblStaff)
        Me.Panel1.Controls.Add(Me.txtWorkPhone)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.acGender)
        Me.Panel1.Controls.Add(Me.acContactType)
        Me.Panel1.Controls.Add(Me.acCounty)
        Me.Panel1.Controls.Add(Me.txtZip9)
        Me.Panel1.Controls.Add(Me.txtZip)
        Me.Panel1.Controls.Add(Me.txtDOB)
        Me.Panel1.Controls.Add(Me.txtCellPhone)
        Me.Panel1.Controls.Add(Me.txtHomePhone)
        Me.Panel1.Controls.Add(Me.txtFirstName)
        Me.Panel1.Controls.Add(Me.txtLastName)
        Me.Panel1.Controls.Add(Me.txtAddress1)
        Me.Panel1.Controls.Add(Me.acState)
        Me.Panel1.Controls.Add(Me.txtAddress2)
        Me.Panel1.Controls.Add(Me.txtAge)
        Me.Panel1.Controls.Add(Me.acDisability)
        Me.Panel1.Controls.Add(Me.txtEmail)
        Me.Panel1.Controls.Add(Me.txtCity)
        Me.Panel1.Controls.Add(Me.acRefFromOrg)
        Me.Panel1.Controls.Add(Me.acService)
        Me.Panel1.Controls.Add(Me.acRefSource)
        Me.Panel1.Controls.Add(Me.acHours)
        Me.Panel1.Controls.Add(Me.dtRequestDate)
        Me.Panel1.Controls.Add(Me.acPrimaryRefTo)
        Me.Panel1.Controls.Add(Me.dtRequestTime)
        Me.Panel1.Controls.Add(Me.txtNotes)
        Me.Panel1.Controls.Add(Me.lblContactType)
        Me.Panel1.Controls.Add(Me.lblGender)
        Me.Panel1.Controls.Add(Me.lblLastName)
        Me.Panel1.Controls.Add(Me.lblFirstName)
        Me.Panel1.Controls.Add(Me.lblAddress1)
        Me.Panel1.Controls.Add(Me.lblState)
        Me.Panel1.Controls.Add(Me.lblZip)
        Me.Panel1.Controls.Add(Me.lblZip9)
        Me.Panel1.Controls.Add(Me.lblDisability)
        Me.Panel1.Controls.Add(Me.lblEmail)
        Me.Panel1.Controls.Add(Me.lblAddress2)
        Me.Panel1.Controls.Add(Me.lblDOB)
        Me.Panel1.Controls.Add(Me.lblCellPhone)
        Me.Panel1.Controls.Add(Me.lblAge)
        Me.Panel1.Controls.Add(Me.lblCity)
        Me.Panel1.Controls.Add(Me.lblHomePhone)
        Me.Panel1.Controls.Add(Me.lblRefFromOrg)
        Me.Panel1.Controls.Add(Me.lblService)
        Me.Panel1.Controls.Add(Me.lblNotes)
        Me.Panel1.Controls.Add(Me.lblPrimaryRef)
        Me.Panel1.Controls.Add(Me.lblRequestDate)
        Me.Panel1.Controls.Add(Me.lblHours)
        Me.Panel1.Controls.Add(Me.lblRefSource)
        Me.Panel1.Controls.Add(Me.lblCounty)
        Me.Panel1.Controls.Add(Me.txtConsumerNotes)
        Me.Panel1.Controls.Add(Me.lblConsumerNotes)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(704, 539)
        Me.Panel1.TabIndex = 0
        '
        'acAccessCode
        '
        Me.acAccessCode.AccessibleName = "Service Requested"
        Me.acAccessCode.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acAccessCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acAccessCode.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acAccessCode.Location = New System.Drawing.Point(480, 296)
        Me.acAccessCode.Name = "acAccessCode"
        Me.acAccessCode.Size = New System.Drawing.Size(216, 24)
        Me.acAccessCode.TabIndex = 45
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(480, 280)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(216, 16)
        Me.Label2.TabIndex = 44
        Me.Label2.Text = "Acces&s Category"
        '
        'btnExportToWord
        '
        Me.btnExportToWord.AccessibleDescription = "Export to Word"
        Me.btnExportToWord.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportToWord.Image = CType(resources.GetObject("btnExportToWord.Image"), System.Drawing.Image)
        Me.btnExportToWord.Location = New System.Drawing.Point(645, 24)
        Me.btnExportToWord.Name = "btnExportToWord"
        Me.btnExportToWord.Size = New System.Drawing.Size(47, 24)
        Me.btnExportToWord.TabIndex = 61
        Me.btnExportToWord.UseVisualStyleBackColor = False
        '
        'dgOrgRefs
        '
        Me.dgOrgRefs.AllowUserToAddRows = False
        Me.dgOrgRefs.AllowUserToDeleteRows = True
        Me.dgOrgRefs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.dgOrgRefs.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgOrgRefs.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgOrgRefs.ColumnHeadersVisible = True
        Me.dgOrgRefs.DataSource = Nothing
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgOrgRefs.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgOrgRefs.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.dgOrgRefs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgOrgRefs.Location = New System.Drawing.Point(480, 392)
        Me.dgOrgRefs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgOrgRefs.Name = "dgOrgRefs"
        Me.dgOrgRefs.RowHeadersVisible = True
        Me.dgOrgRefs.RowHeight = 22
        Me.dgOrgRefs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgOrgRefs.Size = New System.Drawing.Size(216, 143)
        Me.dgOrgRefs.TabIndex = 60
        '
        'dgStaffRefs
        '
        Me.dgStaffRefs.AllowUserToAddRows = False
        Me.dgStaffRefs.AllowUserToDeleteRows = True
        Me.dgStaffRefs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.dgStaffRefs.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgStaffRefs.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgStaffRefs.ColumnHeadersVisible = True
        Me.dgStaffRefs.DataSource = Nothing
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgStaffRefs.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgStaffRefs.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.dgStaffRefs.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgStaffRefs.Location = New System.Drawing.Point(248, 392)
        Me.dgStaffRefs.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgStaffRefs.Name = "dgStaffRefs"
        Me.dgStaffRefs.RowHeadersVisible = True
        Me.dgStaffRefs.RowHeight = 22
        Me.dgStaffRefs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgStaffRefs.Size = New System.Drawing.Size(216, 143)
        Me.dgStaffRefs.TabIndex = 59
        '
        'lblStaff
        '
        Me.lblStaff.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStaff.Location = New System.Drawing.Point(156, 424)
        Me.lblStaff.Name = "lblStaff"
        Me.lblStaff.Size = New System.Drawing.Size(56, 16)
        Me.lblStaff.TabIndex = 55
        Me.lblStaff.Text = "Staff"
        '
        'txtWorkPhone
        '
        Me.txtWorkPhone.AccessibleName = "Work Phone"
        Me.txtWorkPhone.AllowPromptAsInput = False
        Me.txtWorkPhone.AsciiOnly = True
        Me.txtWorkPhone.ErrColor = System.Drawing.Color.Red
        Me.txtWorkPhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWorkPhone.FontColor = System.Drawing.Color.Black
        Me.txtWorkPhone.ForeColor = System.Drawing.Color.Black
        Me.txtWorkPhone.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtWorkPhone.Location = New System.Drawing.Point(112, 72)
        Me.txtWorkPhone.Mask = "(###) ###-####"
        Me.txtWorkPhone.Name = "txtWorkPhone"
        Me.txtWorkPhone.PromptChar = "_"
        Me.txtWorkPhone.RejectInputOnFirstFailure = True
        Me.txtWorkPhone.ResetOnPrompt = False
        Me.txtWorkPhone.ResetOnSpace = False
        Me.txtWorkPhone.SendTabAfterValid = True
        Me.txtWorkPhone.Size = New System.Drawing.Size(100, 24)
        Me.txtWorkPhone.TabIndex = 15
        Me.txtWorkPhone.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtWorkPhone.ToolTipText = "Work Phone Number"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(112, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "&Work Phone"
        '
        'acGender
        '
        Me.acGender.AccessibleName = "Gender"
        Me.acGender.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acGender.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acGender.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acGender.Location = New System.Drawing.Point(496, 24)
        Me.acGender.Name = "acGender"
        Me.acGender.Size = New System.Drawing.Size(72, 24)
        Me.acGender.TabIndex = 9
        '
        'acContactType
        '
        Me.acContactType.AccessibleName = "Contact Type"
        Me.acContactType.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acContactType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acContactType.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acContactType.Location = New System.Drawing.Point(514, 168)
        Me.acContactType.Name = "acContactType"
        Me.acContactType.Size = New System.Drawing.Size(182, 24)
        Me.acContactType.TabIndex = 37
        '
        'acCounty
        '
        Me.acCounty.AccessibleName = "County"
        Me.acCounty.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acCounty.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acCounty.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acCounty.Location = New System.Drawing.Point(372, 168)
        Me.acCounty.Name = "acCounty"
        Me.acCounty.Size = New System.Drawing.Size(136, 24)
        Me.acCounty.TabIndex = 35
        '
        'txtZip9
        '
        Me.txtZip9.AccessibleName = "Zip 9"
        Me.txtZip9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZip9.Location = New System.Drawing.Point(311, 168)
        Me.txtZip9.Name = "txtZip9"
        Me.txtZip9.Size = New System.Drawing.Size(56, 23)
        Me.txtZip9.TabIndex = 33
        '
        'txtZip
        '
        Me.txtZip.AccessibleName = "Zip Code"
        Me.txtZip.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZip.Location = New System.Drawing.Point(243, 168)
        Me.txtZip.Name = "txtZip"
        Me.txtZip.Size = New System.Drawing.Size(62, 23)
        Me.txtZip.TabIndex = 31
        '
        'txtDOB
        '
        Me.txtDOB.AccessibleName = "Date of Birth"
        Me.txtDOB.AllowFutureDate = False
        Me.txtDOB.Date = New Date(CType(0, Long))
        Me.txtDOB.ErrColor = System.Drawing.Color.Red
        Me.txtDOB.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDOB.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtDOB.Location = New System.Drawing.Point(344, 24)
        Me.txtDOB.Name = "txtDOB"
        Me.txtDOB.Size = New System.Drawing.Size(100, 24)
        Me.txtDOB.TabIndex = 5
        Me.txtDOB.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludeLiterals
        Me.txtDOB.ToolTipText = "date"
        '
        'txtCellPhone
        '
        Me.txtCellPhone.AccessibleName = "Cell Phone"
        Me.txtCellPhone.AllowPromptAsInput = False
        Me.txtCellPhone.AsciiOnly = True
        Me.txtCellPhone.ErrColor = System.Drawing.Color.Red
        Me.txtCellPhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCellPhone.FontColor = System.Drawing.Color.Black
        Me.txtCellPhone.ForeColor = System.Drawing.Color.Black
        Me.txtCellPhone.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtCellPhone.Location = New System.Drawing.Point(216, 72)
        Me.txtCellPhone.Mask = "(###) ###-####"
        Me.txtCellPhone.Name = "txtCellPhone"
        Me.txtCellPhone.PromptChar = "_"
        Me.txtCellPhone.RejectInputOnFirstFailure = True
        Me.txtCellPhone.ResetOnPrompt = False
        Me.txtCellPhone.ResetOnSpace = False
        Me.txtCellPhone.SendTabAfterValid = True
        Me.txtCellPhone.Size = New System.Drawing.Size(100, 24)
        Me.txtCellPhone.TabIndex = 17
        Me.txtCellPhone.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtCellPhone.ToolTipText = "Cell Phone Number"
        '
        'txtHomePhone
        '
        Me.txtHomePhone.AccessibleName = "Home Phone"
        Me.txtHomePhone.AllowPromptAsInput = False
        Me.txtHomePhone.AsciiOnly = True
        Me.txtHomePhone.ErrColor = System.Drawing.Color.Red
        Me.txtHomePhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHomePhone.FontColor = System.Drawing.Color.Black
        Me.txtHomePhone.ForeColor = System.Drawing.Color.Black
        Me.txtHomePhone.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtHomePhone.Location = New System.Drawing.Point(8, 72)
        Me.txtHomePhone.Mask = "(###) ###-####"
        Me.txtHomePhone.Name = "txtHomePhone"
        Me.txtHomePhone.PromptChar = "_"
        Me.txtHomePhone.RejectInputOnFirstFailure = True
        Me.txtHomePhone.ResetOnPrompt = False
        Me.txtHomePhone.ResetOnSpace = False
        Me.txtHomePhone.SendTabAfterValid = True
        Me.txtHomePhone.Size = New System.Drawing.Size(100, 24)
        Me.txtHomePhone.TabIndex = 13
        Me.txtHomePhone.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtHomePhone.ToolTipText = "Home Phone Number"
        '
        'txtFirstName
        '
        Me.txtFirstName.AccessibleName = "First Name"
        Me.txtFirstName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFirstName.Location = New System.Drawing.Point(8, 24)
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(160, 23)
        Me.txtFirstName.TabIndex = 1
        '
        'txtLastName
        '
        Me.txtLastName.AccessibleName = "Last Name"
        Me.txtLastName.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLastName.Location = New System.Drawing.Point(176, 24)
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Size = New System.Drawing.Size(160, 23)
        Me.txtLastName.TabIndex = 3
        '
        'txtNotes
        '
        Me.txtNotes.AcceptsReturn = True
        Me.txtNotes.AccessibleDescription = "Information entered in this text field should provide additional information rela" & _
            "tive to the I&R request.  This information is stored with the specific request."
        Me.txtNotes.AccessibleName = "Referral Notes"
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotes.Location = New System.Drawing.Point(8, 488)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotes.Size = New System.Drawing.Size(232, 47)
        Me.txtNotes.TabIndex = 58
        '
        'lblContactType
        '
        Me.lblContactType.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblContactType.Location = New System.Drawing.Point(514, 152)
        Me.lblContactType.Name = "lblContactType"
        Me.lblContactType.Size = New System.Drawing.Size(144, 16)
        Me.lblContactType.TabIndex = 36
        Me.lblContactType.Text = "Contact &Type"
        '
        'lblGender
        '
        Me.lblGender.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblGender.Location = New System.Drawing.Point(496, 8)
        Me.lblGender.Name = "lblGender"
        Me.lblGender.Size = New System.Drawing.Size(72, 16)
        Me.lblGender.TabIndex = 8
        Me.lblGender.Text = "&Gender"
        '
        'lblLastName
        '
        Me.lblLastName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLastName.Location = New System.Drawing.Point(176, 8)
        Me.lblLastName.Name = "lblLastName"
        Me.lblLastName.Size = New System.Drawing.Size(160, 16)
        Me.lblLastName.TabIndex = 2
        Me.lblLastName.Text = "&Last Name"
        '
        'lblFirstName
        '
        Me.lblFirstName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblFirstName.Location = New System.Drawing.Point(8, 8)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(160, 16)
        Me.lblFirstName.TabIndex = 0
        Me.lblFirstName.Text = "&First Name"
        '
        'txtConsumerNotes
        '
        Me.txtConsumerNotes.AcceptsReturn = True
        Me.txtConsumerNotes.AccessibleDescription = "Notes entered in this text field are associated with the current person and are st" & _
            "ored in the  People table."
        Me.txtConsumerNotes.AccessibleName = "General Notes"
        Me.txtConsumerNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtConsumerNotes.Location = New System.Drawing.Point(8, 216)
        Me.txtConsumerNotes.Multiline = True
        Me.txtConsumerNotes.Name = "txtConsumerNotes"
        Me.txtConsumerNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtConsumerNotes.Size = New System.Drawing.Size(688, 56)
        Me.txtConsumerNotes.TabIndex = 39
        '
        'lblConsumerNotes
        '
        Me.lblConsumerNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConsumerNotes.Location = New System.Drawing.Point(8, 200)
        Me.lblConsumerNotes.Name = "lblConsumerNotes"
        Me.lblConsumerNotes.Size = New System.Drawing.Size(688, 16)
        Me.lblConsumerNotes.TabIndex = 38
        Me.lblConsumerNotes.Text = "General &Notes"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsSave, Me.ToolStripSeparator1, Me.tsSaveExit, Me.ToolStripSeparator2, Me.tsNewService, Me.ToolStripSeparator3, Me.tsExit})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(704, 25)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsSave
        '
        Me.tsSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsSave.Image = CType(resources.GetObject("tsSave.Image"), System.Drawing.Image)
        Me.tsSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSave.Name = "tsSave"
        Me.tsSave.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.tsSave.Size = New System.Drawing.Size(49, 22)
        Me.tsSave.Text = "S&ave"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsSaveExit
        '
        Me.tsSaveExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsSaveExit.Image = CType(resources.GetObject("tsSaveExit.Image"), System.Drawing.Image)
        Me.tsSaveExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsSaveExit.Name = "tsSaveExit"
        Me.tsSaveExit.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.tsSaveExit.Size = New System.Drawing.Size(97, 22)
        Me.tsSaveExit.Text = "Sa&ve and Exit"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsNewService
        '
        Me.tsNewService.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsNewService.Image = CType(resources.GetObject("tsNewService.Image"), System.Drawing.Image)
        Me.tsNewService.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNewService.Name = "tsNewService"
        Me.tsNewService.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.tsNewService.Size = New System.Drawing.Size(114, 22)
        Me.tsNewService.Text = "New I&&R &Service"
        Me.tsNewService.ToolTipText = "New I&R Service"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsExit
        '
        Me.tsExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsExit.Image = CType(resources.GetObject("tsExit.Image"), System.Drawing.Image)
        Me.tsExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsExit.Name = "tsExit"
        Me.tsExit.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.tsExit.Size = New System.Drawing.Size(42, 22)
        Me.tsExit.Text = "E&xit"
        '
        'tooltipExportToWord
        '
        Me.tooltipExportToWord.IsBalloon = True
        Me.tooltipExportToWord.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tooltipExportToWord.ToolTipTitle = "Export To Word"
        '
        'frmIRDetail
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(704, 564)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.MinimumSize = New System.Drawing.Size(400, 400)
        Me.Name = "frmIRDetail"
        Me.Text = "Information and Referral Detail"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
