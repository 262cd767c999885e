<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommunityActivities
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.txtCommunityActivities = New System.Windows.Forms.TextBox()
        Me.lblCommuntiyActivity = New System.Windows.Forms.Label()
        Me.acGoalType = New WinFormControls.AutoCompleteComboBox()
        Me.lblGoalType = New System.Windows.Forms.Label()
        Me.txtStartDate = New WinFormControls.txtDateInput()
        Me.lblStartDate = New System.Windows.Forms.Label()
        Me.txtTargetDate = New WinFormControls.txtDateInput()
        Me.lblTargetDate = New System.Windows.Forms.Label()
        Me.txtEndDate = New WinFormControls.txtDateInput()
        Me.lblEndDate = New System.Windows.Forms.Label()
        Me.acStaff = New WinFormControls.AutoCompleteComboBox()
        Me.lblStaff = New System.Windows.Forms.Label()
        Me.acIssue = New WinFormControls.AutoCompleteComboBox()
        Me.lblIssue = New System.Windows.Forms.Label()
        Me.acActivityType = New WinFormControls.AutoCompleteComboBox()
        Me.lblActivityType = New System.Windows.Forms.Label()
        Me.acOutcomeScore = New WinFormControls.AutoCompleteComboBox()
        Me.lblOutcomeScore = New System.Windows.Forms.Label()
        Me.acATTargetedOutreach = New WinFormControls.AutoCompleteComboBox()
        Me.lblATTargetedOutreach = New System.Windows.Forms.Label()
        Me.chkAT = New System.Windows.Forms.CheckBox()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.btnConfigActivities = New System.Windows.Forms.Button()
        Me.btnConfigIssues = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dgvEvents = New WinFormControls.DataTableGridView()
        Me.dgvProjects = New WinFormControls.DataTableGridView()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.txtOutcomes = New System.Windows.Forms.TextBox()
        Me.txtObjectives = New System.Windows.Forms.TextBox()
        Me.lblObjectives = New System.Windows.Forms.Label()
        Me.lblOutcomes = New System.Windows.Forms.Label()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.navBar = New WinFormControls.RecordNavigator()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnSpell = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.pnlMain.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtCommunityActivities
        '
        Me.txtCommunityActivities.AccessibleName = ""
        Me.txtCommunityActivities.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCommunityActivities.Font = New System.Drawing.Font("Arial", 10.5!)
        Me.txtCommunityActivities.Location = New System.Drawing.Point(9, 36)
        Me.txtCommunityActivities.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtCommunityActivities.Name = "txtCommunityActivities"
        Me.txtCommunityActivities.Size = New System.Drawing.Size(535, 24)
        Me.txtCommunityActivities.TabIndex = 4
        '
        'lblCommuntiyActivity
        '
        Me.lblCommuntiyActivity.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblCommuntiyActivity.Location = New System.Drawing.Point(6, 9)
        Me.lblCommuntiyActivity.Name = "lblCommuntiyActivity"
        Me.lblCommuntiyActivity.Size = New System.Drawing.Size(237, 20)
        Me.lblCommuntiyActivity.TabIndex = 3
        Me.lblCommuntiyActivity.Text = "&Community Activity"
        '
        'acGoalType
        '
        Me.acGoalType.AccessibleName = ""
        Me.acGoalType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acGoalType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acGoalType.Location = New System.Drawing.Point(7, 98)
        Me.acGoalType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acGoalType.Name = "acGoalType"
        Me.acGoalType.Size = New System.Drawing.Size(376, 24)
        Me.acGoalType.TabIndex = 6
        '
        'lblGoalType
        '
        Me.lblGoalType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblGoalType.Location = New System.Drawing.Point(6, 74)
        Me.lblGoalType.Name = "lblGoalType"
        Me.lblGoalType.Size = New System.Drawing.Size(195, 20)
        Me.lblGoalType.TabIndex = 5
        Me.lblGoalType.Text = "&Goal Type (Old 704)"
        '
        'txtStartDate
        '
        Me.txtStartDate.AccessibleName = "Start Date"
        Me.txtStartDate.AllowFutureDate = True
        Me.txtStartDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtStartDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStartDate.Date = New Date(CType(0, Long))
        Me.txtStartDate.ErrColor = System.Drawing.Color.Red
        Me.txtStartDate.Font = New System.Drawing.Font("Arial", 10.5!)
        Me.txtStartDate.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtStartDate.Location = New System.Drawing.Point(392, 98)
        Me.txtStartDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.Size = New System.Drawing.Size(116, 24)
        Me.txtStartDate.TabIndex = 8
        Me.txtStartDate.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludeLiterals
        Me.txtStartDate.ToolTipText = "date"
        '
        'lblStartDate
        '
        Me.lblStartDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblStartDate.Location = New System.Drawing.Point(392, 74)
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Size = New System.Drawing.Size(117, 20)
        Me.lblStartDate.TabIndex = 7
        Me.lblStartDate.Text = "&Start Date"
        '
        'txtTargetDate
        '
        Me.txtTargetDate.AccessibleName = "Target Date"
        Me.txtTargetDate.AllowFutureDate = True
        Me.txtTargetDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtTargetDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTargetDate.Date = New Date(CType(0, Long))
        Me.txtTargetDate.ErrColor = System.Drawing.Color.Red
        Me.txtTargetDate.Font = New System.Drawing.Font("Arial", 10.5!)
        Me.txtTargetDate.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtTargetDate.Location = New System.Drawing.Point(515, 98)
        Me.txtTargetDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtTargetDate.Name = "txtTargetDate"
        Me.txtTargetDate.Size = New System.Drawing.Size(116, 24)
        Me.txtTargetDate.TabIndex = 10
        Me.txtTargetDate.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludeLiterals
        Me.txtTargetDate.ToolTipText = "date"
        '
        'lblTargetDate
        '
        Me.lblTargetDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblTargetDate.Location = New System.Drawing.Point(512, 74)
        Me.lblTargetDate.Name = "lblTargetDate"
        Me.lblTargetDate.Size = New System.Drawing.Size(98, 20)
        Me.lblTargetDate.TabIndex = 9
        Me.lblTargetDate.Text = "&Target Date"
        '
        'txtEndDate
        '
        Me.txtEndDate.AccessibleName = "End Date"
        Me.txtEndDate.AllowFutureDate = True
        Me.txtEndDate.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEndDate.Date = New Date(CType(0, Long))
        Me.txtEndDate.ErrColor = System.Drawing.Color.Red
        Me.txtEndDate.Font = New System.Drawing.Font("Arial", 10.5!)
        Me.txtEndDate.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Insert
        Me.txtEndDate.Location = New System.Drawing.Point(639, 98)
        Me.txtEndDate.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.Size = New System.Drawing.Size(116, 24)
        Me.txtEndDate.TabIndex = 12
        Me.txtEndDate.TextMaskFormat = System.Windows.Forms.MaskFormat.IncludeLiterals
        Me.txtEndDate.ToolTipText = "date"
        '
        'lblEndDate
        '
        Me.lblEndDate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblEndDate.Location = New System.Drawing.Point(636, 74)
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Size = New System.Drawing.Size(119, 21)
        Me.lblEndDate.TabIndex = 11
        Me.lblEndDate.Text = "&Actual End Date"
        '
        'acStaff
        '
        Me.acStaff.AccessibleName = "Staff"
        Me.acStaff.BackColor = System.Drawing.SystemColors.Window
        Me.acStaff.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acStaff.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acStaff.Location = New System.Drawing.Point(690, 35)
        Me.acStaff.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acStaff.Name = "acStaff"
        Me.acStaff.Size = New System.Drawing.Size(65, 24)
        Me.acStaff.TabIndex = 72
        Me.acStaff.TabStop = False
        '
        'lblStaff
        '
        Me.lblStaff.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblStaff.Location = New System.Drawing.Point(687, 10)
        Me.lblStaff.Name = "lblStaff"
        Me.lblStaff.Size = New System.Drawing.Size(54, 22)
        Me.lblStaff.TabIndex = 73
        Me.lblStaff.Text = "Sta&ff"
        '
        'acIssue
        '
        Me.acIssue.AccessibleName = ""
        Me.acIssue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acIssue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acIssue.Location = New System.Drawing.Point(7, 155)
        Me.acIssue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acIssue.Name = "acIssue"
        Me.acIssue.Size = New System.Drawing.Size(210, 24)
        Me.acIssue.TabIndex = 14
        '
        'lblIssue
        '
        Me.lblIssue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblIssue.Location = New System.Drawing.Point(6, 132)
        Me.lblIssue.Name = "lblIssue"
        Me.lblIssue.Size = New System.Drawing.Size(77, 20)
        Me.lblIssue.TabIndex = 13
        Me.lblIssue.Text = "&Issue"
        '
        'acActivityType
        '
        Me.acActivityType.AccessibleName = ""
        Me.acActivityType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acActivityType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acActivityType.Location = New System.Drawing.Point(222, 155)
        Me.acActivityType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acActivityType.Name = "acActivityType"
        Me.acActivityType.Size = New System.Drawing.Size(311, 24)
        Me.acActivityType.TabIndex = 16
        '
        'lblActivityType
        '
        Me.lblActivityType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblActivityType.Location = New System.Drawing.Point(218, 132)
        Me.lblActivityType.Name = "lblActivityType"
        Me.lblActivityType.Size = New System.Drawing.Size(113, 20)
        Me.lblActivityType.TabIndex = 15
        Me.lblActivityType.Text = "Activity &Type"
        '
        'acOutcomeScore
        '
        Me.acOutcomeScore.AccessibleName = ""
        Me.acOutcomeScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acOutcomeScore.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acOutcomeScore.Location = New System.Drawing.Point(539, 155)
        Me.acOutcomeScore.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acOutcomeScore.Name = "acOutcomeScore"
        Me.acOutcomeScore.Size = New System.Drawing.Size(216, 24)
        Me.acOutcomeScore.TabIndex = 18
        '
        'lblOutcomeScore
        '
        Me.lblOutcomeScore.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblOutcomeScore.Location = New System.Drawing.Point(536, 132)
        Me.lblOutcomeScore.Name = "lblOutcomeScore"
        Me.lblOutcomeScore.Size = New System.Drawing.Size(195, 20)
        Me.lblOutcomeScore.TabIndex = 17
        Me.lblOutcomeScore.Text = "&Outcome Score"
        '
        'acATTargetedOutreach
        '
        Me.acATTargetedOutreach.AccessibleName = ""
        Me.acATTargetedOutreach.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.acATTargetedOutreach.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acATTargetedOutreach.Location = New System.Drawing.Point(7, 214)
        Me.acATTargetedOutreach.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.acATTargetedOutreach.Name = "acATTargetedOutreach"
        Me.acATTargetedOutreach.Size = New System.Drawing.Size(318, 24)
        Me.acATTargetedOutreach.TabIndex = 20
        '
        'lblATTargetedOutreach
        '
        Me.lblATTargetedOutreach.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblATTargetedOutreach.Location = New System.Drawing.Point(6, 188)
        Me.lblATTargetedOutreach.Name = "lblATTargetedOutreach"
        Me.lblATTargetedOutreach.Size = New System.Drawing.Size(195, 20)
        Me.lblATTargetedOutreach.TabIndex = 19
        Me.lblATTargetedOutreach.Text = "AT Targeted Outreach"
        '
        'chkAT
        '
        Me.chkAT.AutoSize = True
        Me.chkAT.BackColor = System.Drawing.SystemColors.Control
        Me.chkAT.CheckAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.chkAT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkAT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAT.Location = New System.Drawing.Point(401, 192)
        Me.chkAT.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkAT.Name = "chkAT"
        Me.chkAT.Size = New System.Drawing.Size(29, 31)
        Me.chkAT.TabIndex = 21
        Me.chkAT.Text = "AT"
        Me.chkAT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkAT.UseVisualStyleBackColor = False
        '
        'pnlMain
        '
        Me.pnlMain.AutoScroll = True
        Me.pnlMain.Controls.Add(Me.btnConfigActivities)
        Me.pnlMain.Controls.Add(Me.btnConfigIssues)
        Me.pnlMain.Controls.Add(Me.Label2)
        Me.pnlMain.Controls.Add(Me.dgvEvents)
        Me.pnlMain.Controls.Add(Me.dgvProjects)
        Me.pnlMain.Controls.Add(Me.txtNotes)
        Me.pnlMain.Controls.Add(Me.txtOutcomes)
        Me.pnlMain.Controls.Add(Me.txtObjectives)
        Me.pnlMain.Controls.Add(Me.txtCommunityActivities)
        Me.pnlMain.Controls.Add(Me.acGoalType)
        Me.pnlMain.Controls.Add(Me.acATTargetedOutreach)
        Me.pnlMain.Controls.Add(Me.txtStartDate)
        Me.pnlMain.Controls.Add(Me.acOutcomeScore)
        Me.pnlMain.Controls.Add(Me.txtTargetDate)
        Me.pnlMain.Controls.Add(Me.acActivityType)
        Me.pnlMain.Controls.Add(Me.txtEndDate)
        Me.pnlMain.Controls.Add(Me.acIssue)
        Me.pnlMain.Controls.Add(Me.acStaff)
        Me.pnlMain.Controls.Add(Me.chkAT)
        Me.pnlMain.Controls.Add(Me.lblObjectives)
        Me.pnlMain.Controls.Add(Me.lblOutcomes)
        Me.pnlMain.Controls.Add(Me.lblNotes)
        Me.pnlMain.Controls.Add(Me.Label4)
        Me.pnlMain.Controls.Add(Me.lblEndDate)
        Me.pnlMain.Controls.Add(Me.lblTargetDate)
        Me.pnlMain.Controls.Add(Me.lblStartDate)
        Me.pnlMain.Controls.Add(Me.lblGoalType)
        Me.pnlMain.Controls.Add(Me.lblCommuntiyActivity)
        Me.pnlMain.Controls.Add(Me.lblStaff)
        Me.pnlMain.Controls.Add(Me.lblOutcomeScore)
        Me.pnlMain.Controls.Add(Me.lblActivityType)
        Me.pnlMain.Controls.Add(Me.lblIssue)
        Me.pnlMain.Controls.Add(Me.lblATTargetedOutreach)
        Me.pnlMain.Controls.Add(Me.Label1)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(784, 512)
        Me.pnlMain.TabIndex = 83
        '
        'btnConfigActivities
        '
        Me.btnConfigActivities.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfigActivities.Location = New System.Drawing.Point(401, 130)
        Me.btnConfigActivities.Name = "btnConfigActivities"
        Me.btnConfigActivities.Size = New System.Drawing.Size(115, 23)
        Me.btnConfigActivities.TabIndex = 94
        Me.btnConfigActivities.TabStop = False
        Me.btnConfigActivities.Text = "Config Activities"
        Me.btnConfigActivities.UseVisualStyleBackColor = True
        '
        'btnConfigIssues
        '
        Me.btnConfigIssues.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfigIssues.Location = New System.Drawing.Point(108, 130)
        Me.btnConfigIssues.Name = "btnConfigIssues"
        Me.btnConfigIssues.Size = New System.Drawing.Size(93, 23)
        Me.btnConfigIssues.TabIndex = 93
        Me.btnConfigIssues.TabStop = False
        Me.btnConfigIssues.Text = "Config Issues"
        Me.btnConfigIssues.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(429, 570)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(159, 18)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "Add / Edit &Events"
        '
        'dgvEvents
        '
        Me.dgvEvents.AllowUserToAddRows = False
        Me.dgvEvents.AllowUserToDeleteRows = True
        Me.dgvEvents.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.dgvEvents.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvEvents.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.dgvEvents.ColumnHeadersVisible = True
        Me.dgvEvents.DataSource = Nothing
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvEvents.DefaultCellStyle = DataGridViewCellStyle10
        Me.dgvEvents.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.dgvEvents.FirstDisplayedScrollingRowIndex = -1
        Me.dgvEvents.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvEvents.Location = New System.Drawing.Point(432, 592)
        Me.dgvEvents.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.dgvEvents.Name = "dgvEvents"
        Me.dgvEvents.RowHeadersVisible = True
        Me.dgvEvents.RowHeight = 22
        Me.dgvEvents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvEvents.Size = New System.Drawing.Size(302, 225)
        Me.dgvEvents.TabIndex = 31
        '
        'dgvProjects
        '
        Me.dgvProjects.AllowUserToAddRows = False
        Me.dgvProjects.AllowUserToDeleteRows = True
        Me.dgvProjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.dgvProjects.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvProjects.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.dgvProjects.ColumnHeadersVisible = True
        Me.dgvProjects.DataSource = Nothing
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgvProjects.DefaultCellStyle = DataGridViewCellStyle12
        Me.dgvProjects.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.dgvProjects.FirstDisplayedScrollingRowIndex = -1
        Me.dgvProjects.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvProjects.Location = New System.Drawing.Point(59, 592)
        Me.dgvProjects.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.dgvProjects.Name = "dgvProjects"
        Me.dgvProjects.RowHeadersVisible = True
        Me.dgvProjects.RowHeight = 22
        Me.dgvProjects.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvProjects.Size = New System.Drawing.Size(302, 225)
        Me.dgvProjects.TabIndex = 29
        '
        'txtNotes
        '
        Me.txtNotes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotes.Location = New System.Drawing.Point(9, 468)
        Me.txtNotes.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(746, 89)
        Me.txtNotes.TabIndex = 27
        '
        'txtOutcomes
        '
        Me.txtOutcomes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutcomes.Location = New System.Drawing.Point(9, 361)
        Me.txtOutcomes.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtOutcomes.Multiline = True
        Me.txtOutcomes.Name = "txtOutcomes"
        Me.txtOutcomes.Size = New System.Drawing.Size(746, 79)
        Me.txtOutcomes.TabIndex = 25
        '
        'txtObjectives
        '
        Me.txtObjectives.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtObjectives.Location = New System.Drawing.Point(7, 271)
        Me.txtObjectives.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.txtObjectives.Multiline = True
        Me.txtObjectives.Name = "txtObjectives"
        Me.txtObjectives.Size = New System.Drawing.Size(748, 62)
        Me.txtObjectives.TabIndex = 23
        '
        'lblObjectives
        '
        Me.lblObjectives.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblObjectives.Location = New System.Drawing.Point(3, 247)
        Me.lblObjectives.Name = "lblObjectives"
        Me.lblObjectives.Size = New System.Drawing.Size(195, 20)
        Me.lblObjectives.TabIndex = 22
        Me.lblObjectives.Text = "&Objectives"
        '
        'lblOutcomes
        '
        Me.lblOutcomes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblOutcomes.Location = New System.Drawing.Point(6, 337)
        Me.lblOutcomes.Name = "lblOutcomes"
        Me.lblOutcomes.Size = New System.Drawing.Size(195, 20)
        Me.lblOutcomes.TabIndex = 24
        Me.lblOutcomes.Text = "O&utcomes"
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblNotes.Location = New System.Drawing.Point(6, 444)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(195, 20)
        Me.lblNotes.TabIndex = 26
        Me.lblNotes.Text = "&Notes"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Blue
        Me.Label4.Location = New System.Drawing.Point(70, 822)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(618, 20)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "To delete an item in the grid, select the row and hit the Delete key."
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(56, 570)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(159, 18)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "Add / Edit &Projects"
        '
        'navBar
        '
        Me.navBar.AccessibleName = "Record Navigator"
        Me.navBar.AutoSave = False
        Me.navBar.BackColor = System.Drawing.Color.Transparent
        Me.navBar.BindingSource = Nothing
        Me.navBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.navBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible
        Me.navBar.Location = New System.Drawing.Point(0, 596)
        Me.navBar.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.navBar.Name = "navBar"
        Me.navBar.ReloadOnNavigate = True
        Me.navBar.ShowAddNewButton = False
        Me.navBar.ShowDeleteButton = False
        Me.navBar.ShowReloadButton = False
        Me.navBar.ShowSaveButton = False
        Me.navBar.Size = New System.Drawing.Size(784, 22)
        Me.navBar.TabIndex = 7
        Me.navBar.TabStop = False
        '
        'pnlButtons
        '
        Me.pnlButtons.BackColor = System.Drawing.SystemColors.Window
        Me.pnlButtons.Controls.Add(Me.btnSpell)
        Me.pnlButtons.Controls.Add(Me.btnExit)
        Me.pnlButtons.Controls.Add(Me.btnNew)
        Me.pnlButtons.Controls.Add(Me.btnDelete)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 512)
        Me.pnlButtons.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(784, 84)
        Me.pnlButtons.TabIndex = 84
        '
        'btnSpell
        '
        Me.btnSpell.AccessibleName = ""
        Me.btnSpell.BackColor = System.Drawing.SystemColors.Control
        Me.btnSpell.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSpell.ForeColor = System.Drawing.Color.Red
        Me.btnSpell.Location = New System.Drawing.Point(14, 7)
        Me.btnSpell.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnSpell.Name = "btnSpell"
        Me.btnSpell.Size = New System.Drawing.Size(104, 64)
        Me.btnSpell.TabIndex = 32
        Me.btnSpell.Text = "Spe&ll Check"
        Me.btnSpell.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnExit.Location = New System.Drawing.Point(672, 7)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(104, 64)
        Me.btnExit.TabIndex = 2
        Me.btnExit.Text = "E&xit"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.SystemColors.Control
        Me.btnNew.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNew.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNew.Location = New System.Drawing.Point(568, 7)
        Me.btnNew.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(104, 64)
        Me.btnNew.TabIndex = 1
        Me.btnNew.Text = "&New"
        Me.btnNew.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.SystemColors.Control
        Me.btnDelete.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.btnDelete.Location = New System.Drawing.Point(464, 7)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(104, 64)
        Me.btnDelete.TabIndex = 33
        Me.btnDelete.Text = "[F8] Delete"
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'frmCommunityActivities
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 618)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.navBar)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MinimumSize = New System.Drawing.Size(796, 654)
        Me.Name = "frmCommunityActivities"
        Me.Text = "Community Activities"
        Me.pnlMain.ResumeLayout(False)
        Me.pnlMain.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtCommunityActivities As System.Windows.Forms.TextBox
    Friend WithEvents lblCommuntiyActivity As System.Windows.Forms.Label
    Friend WithEvents acGoalType As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblGoalType As System.Windows.Forms.Label
    Friend WithEvents txtStartDate As WinFormControls.txtDateInput
    Friend WithEvents lblStartDate As System.Windows.Forms.Label
    Friend WithEvents txtTargetDate As WinFormControls.txtDateInput
    Friend WithEvents lblTargetDate As System.Windows.Forms.Label
    Friend WithEvents txtEndDate As WinFormControls.txtDateInput
    Friend WithEvents lblEndDate As System.Windows.Forms.Label
    Friend WithEvents acStaff As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblStaff As System.Windows.Forms.Label
    Friend WithEvents acIssue As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblIssue As System.Windows.Forms.Label
    Friend WithEvents acActivityType As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblActivityType As System.Windows.Forms.Label
    Friend WithEvents acOutcomeScore As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblOutcomeScore As System.Windows.Forms.Label
    Friend WithEvents acATTargetedOutreach As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblATTargetedOutreach As System.Windows.Forms.Label
    Friend WithEvents chkAT As System.Windows.Forms.CheckBox
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents navBar As WinFormControls.RecordNavigator
    Friend WithEvents lblObjectives As System.Windows.Forms.Label
    Friend WithEvents txtObjectives As System.Windows.Forms.TextBox
    Friend WithEvents lblOutcomes As System.Windows.Forms.Label
    Friend WithEvents txtOutcomes As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents dgvEvents As WinFormControls.DataTableGridView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dgvProjects As WinFormControls.DataTableGridView
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnSpell As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnConfigIssues As System.Windows.Forms.Button
    Friend WithEvents btnConfigActivities As System.Windows.Forms.Button
End Class
