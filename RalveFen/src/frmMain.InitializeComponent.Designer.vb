Partial Class frmMain
    Inherits GARVADOR.WindowsForms.GARVADORForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.txtOutput = New System.Windows.Forms.TextBox()
        Me.dtStart = New System.Windows.Forms.DateTimePicker()
        Me.dtStop = New System.Windows.Forms.DateTimePicker()
        Me.lblStop = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.gbDateRange = New System.Windows.Forms.GroupBox()
        Me.rbLastMonth = New System.Windows.Forms.RadioButton()
        Me.rbLastYear = New System.Windows.Forms.RadioButton()
        Me.rbLastQuarter = New System.Windows.Forms.RadioButton()
        Me.diagSaveReport = New System.Windows.Forms.SaveFileDialog()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lblFileServer = New System.Windows.Forms.Label()
        Me.btnDoReport = New System.Windows.Forms.Button()
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConnectionsStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransmitDataToDNMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ReceiveDataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScheduleReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScheduleBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CommunityActivitiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConsumerGoalStandardsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DatabaseUsersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisabilitiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTPConfigToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GrantsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HoursAllocationMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MailingListCodesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServicesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SiteProfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckReportConfigToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CombinePeopleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QCReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlineHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoteAssistanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkDoNotResize = New System.Windows.Forms.CheckBox()
        Me.lblGrant = New System.Windows.Forms.Label()
        Me.acReports = New WinFormControls.AutoCompleteComboBox()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.StatusBar = New WinFormControls.ProgressStatus()
        Me.tooltipDoNotResize = New System.Windows.Forms.ToolTip(Me.components)
        Me.bottomSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.chkExcludeCARES = New System.Windows.Forms.CheckBox()
        Me.chkAllGrants = New System.Windows.Forms.CheckBox()
        Me.lstGrants = New System.Windows.Forms.ListBox()
        Me.chkAllCounties = New System.Windows.Forms.CheckBox()
        Me.lblCountyList = New System.Windows.Forms.Label()
        Me.lstCounty = New System.Windows.Forms.ListBox()
        Me.lblLetters = New System.Windows.Forms.Label()
        Me.acLetters = New WinFormControls.AutoCompleteComboBox()
        Me.chkLettersQue = New System.Windows.Forms.CheckBox()
        Me.lblReportName = New System.Windows.Forms.Label()
        Me.acStaff = New WinFormControls.AutoCompleteComboBox()
        Me.lblStaff = New System.Windows.Forms.Label()
        Me.chkIncludeNotes = New System.Windows.Forms.CheckBox()
        Me.chkAnonResults = New System.Windows.Forms.CheckBox()
        Me.gbDateRange.SuspendLayout()
        Me.MainMenu.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        CType(Me.bottomSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.bottomSplitContainer.Panel1.SuspendLayout()
        Me.bottomSplitContainer.Panel2.SuspendLayout()
        Me.bottomSplitContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtOutput
        '
        Me.txtOutput.AccessibleName = "Report Progress"
        Me.txtOutput.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txtOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtOutput.Font = New System.Drawing.Font("Consolas", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOutput.Location = New System.Drawing.Point(8, 8)
        Me.txtOutput.Multiline = True
        Me.txtOutput.Name = "txtOutput"
        Me.txtOutput.ReadOnly = True
        Me.txtOutput.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtOutput.Size = New System.Drawing.Size(986, 186)
        Me.txtOutput.TabIndex = 0
        Me.txtOutput.TabStop = False
        Me.txtOutput.WordWrap = False
        '
        'dtStart
        '
        Me.dtStart.AccessibleName = "Start Date"
        Me.dtStart.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtStart.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtStart.Location = New System.Drawing.Point(94, 117)
        Me.dtStart.Name = "dtStart"
        Me.dtStart.Size = New System.Drawing.Size(134, 28)
        Me.dtStart.TabIndex = 6
        '
        'dtStop
        '
        Me.dtStop.AccessibleName = "End Date"
        Me.dtStop.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtStop.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtStop.Location = New System.Drawing.Point(353, 117)
        Me.dtStop.Name = "dtStop"
        Me.dtStop.Size = New System.Drawing.Size(134, 28)
        Me.dtStop.TabIndex = 8
        '
        'lblStop
        '
        Me.lblStop.AutoSize = True
        Me.lblStop.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStop.Location = New System.Drawing.Point(263, 121)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.Size = New System.Drawing.Size(71, 21)
        Me.lblStop.TabIndex = 7
        Me.lblStop.Text = "&Month:"
        Me.lblStop.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblStart
        '
        Me.lblStart.AutoSize = True
        Me.lblStart.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStart.Location = New System.Drawing.Point(17, 121)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(60, 21)
        Me.lblStart.TabIndex = 5
        Me.lblStart.Text = "&From:"
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gbDateRange
        '
        Me.gbDateRange.Controls.Add(Me.rbLastMonth)
        Me.gbDateRange.Controls.Add(Me.rbLastYear)
        Me.gbDateRange.Controls.Add(Me.rbLastQuarter)
        Me.gbDateRange.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDateRange.Location = New System.Drawing.Point(13, 46)
        Me.gbDateRange.Name = "gbDateRange"
        Me.gbDateRange.Size = New System.Drawing.Size(474, 63)
        Me.gbDateRange.TabIndex = 2
        Me.gbDateRange.TabStop = False
        Me.gbDateRange.Text = "Date Range"
        '
        'rbLastMonth
        '
        Me.rbLastMonth.AccessibleName = "Default Dates to Last Month"
        Me.rbLastMonth.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLastMonth.Location = New System.Drawing.Point(188, 29)
        Me.rbLastMonth.Name = "rbLastMonth"
        Me.rbLastMonth.Size = New System.Drawing.Size(140, 29)
        Me.rbLastMonth.TabIndex = 4
        Me.rbLastMonth.Text = "Last Mo&nth"
        '
        'rbLastYear
        '
        Me.rbLastYear.AccessibleName = "Default Dates to Last Year"
        Me.rbLastYear.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLastYear.Location = New System.Drawing.Point(336, 29)
        Me.rbLastYear.Name = "rbLastYear"
        Me.rbLastYear.Size = New System.Drawing.Size(134, 29)
        Me.rbLastYear.TabIndex = 5
        Me.rbLastYear.Text = "Last &Year"
        '
        'rbLastQuarter
        '
        Me.rbLastQuarter.AccessibleName = "Default Dates to Last Quarter"
        Me.rbLastQuarter.Checked = True
        Me.rbLastQuarter.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbLastQuarter.Location = New System.Drawing.Point(34, 29)
        Me.rbLastQuarter.Name = "rbLastQuarter"
        Me.rbLastQuarter.Size = New System.Drawing.Size(145, 29)
        Me.rbLastQuarter.TabIndex = 3
        Me.rbLastQuarter.TabStop = True
        Me.rbLastQuarter.Text = "Last &Quarter"
        '
        'btnExit
        '
        Me.btnExit.AccessibleName = "Exit Application"
        Me.btnExit.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.Red
        Me.btnExit.Location = New System.Drawing.Point(87, 134)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(147, 96)
        Me.btnExit.TabIndex = 11
        Me.btnExit.Text = "E&xit"
        Me.btnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'lblFileServer
        '
        Me.lblFileServer.AutoEllipsis = True
        Me.lblFileServer.AutoSize = True
        Me.lblFileServer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblFileServer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFileServer.Location = New System.Drawing.Point(0, 600)
        Me.lblFileServer.Name = "lblFileServer"
        Me.lblFileServer.Size = New System.Drawing.Size(97, 17)
        Me.lblFileServer.TabIndex = 9
        Me.lblFileServer.Text = "Connected to:"
        '
        'btnDoReport
        '
        Me.btnDoReport.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDoReport.Image = CType(resources.GetObject("btnDoReport.Image"), System.Drawing.Image)
        Me.btnDoReport.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnDoReport.Location = New System.Drawing.Point(87, 19)
        Me.btnDoReport.Name = "btnDoReport"
        Me.btnDoReport.Size = New System.Drawing.Size(147, 96)
        Me.btnDoReport.TabIndex = 10
        Me.btnDoReport.Text = "&Generate Report"
        Me.btnDoReport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnDoReport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'MainMenu
        '
        Me.MainMenu.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ConfigToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Size = New System.Drawing.Size(1002, 32)
        Me.MainMenu.TabIndex = 10
        Me.MainMenu.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UpdateToolStripMenuItem, Me.ConnectToolStripMenuItem, Me.ConnectionsStripMenuItem, Me.TransmitDataToDNMToolStripMenuItem, Me.ToolStripSeparator2, Me.ReceiveDataToolStripMenuItem, Me.BackupToolStripMenuItem, Me.ScheduleReportsToolStripMenuItem, Me.ScheduleBackupToolStripMenuItem, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(53, 28)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'UpdateToolStripMenuItem
        '
        Me.UpdateToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.UpdateToolStripMenuItem.Name = "UpdateToolStripMenuItem"
        Me.UpdateToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.UpdateToolStripMenuItem.Text = "Check for &Updates"
        '
        'ConnectToolStripMenuItem
        '
        Me.ConnectToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ConnectToolStripMenuItem.Name = "ConnectToolStripMenuItem"
        Me.ConnectToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ConnectToolStripMenuItem.Text = "&Connect"
        '
        'ConnectionsStripMenuItem
        '
        Me.ConnectionsStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ConnectionsStripMenuItem.Name = "ConnectionsStripMenuItem"
        Me.ConnectionsStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ConnectionsStripMenuItem.Text = "&View Connections"
        '
        'TransmitDataToDNMToolStripMenuItem
        '
        Me.TransmitDataToDNMToolStripMenuItem.Name = "TransmitDataToDNMToolStripMenuItem"
        Me.TransmitDataToDNMToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.TransmitDataToDNMToolStripMenuItem.Text = "Transmit Data to &MI SILC"
        Me.TransmitDataToDNMToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(324, 6)
        '
        'ReceiveDataToolStripMenuItem
        '
        Me.ReceiveDataToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ReceiveDataToolStripMenuItem.Name = "ReceiveDataToolStripMenuItem"
        Me.ReceiveDataToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ReceiveDataToolStripMenuItem.Text = "Receive &Data"
        Me.ReceiveDataToolStripMenuItem.Visible = False
        '
        'BackupToolStripMenuItem
        '
        Me.BackupToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BackupToolStripMenuItem.Name = "BackupToolStripMenuItem"
        Me.BackupToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.BackupToolStripMenuItem.Text = "&Transmit Data to Contoso"
        '
        'ScheduleReportsToolStripMenuItem
        '
        Me.ScheduleReportsToolStripMenuItem.Name = "ScheduleReportsToolStripMenuItem"
        Me.ScheduleReportsToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ScheduleReportsToolStripMenuItem.Text = "Schedule &Reports"
        Me.ScheduleReportsToolStripMenuItem.Visible = False
        '
        'ScheduleBackupToolStripMenuItem
        '
        Me.ScheduleBackupToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ScheduleBackupToolStripMenuItem.Name = "ScheduleBackupToolStripMenuItem"
        Me.ScheduleBackupToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ScheduleBackupToolStripMenuItem.Text = "&Schedule Database Backup"
        Me.ScheduleBackupToolStripMenuItem.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(324, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(327, 28)
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ConfigToolStripMenuItem
        '
        Me.ConfigToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CommunityActivitiesToolStripMenuItem, Me.ConsumerGoalStandardsToolStripMenuItem, Me.DatabaseUsersToolStripMenuItem, Me.DisabilitiesToolStripMenuItem, Me.FTPConfigToolStripMenuItem, Me.GrantsToolStripMenuItem, Me.HoursAllocationMenuItem, Me.MailingListCodesToolStripMenuItem, Me.ServicesToolStripMenuItem, Me.SiteProfileToolStripMenuItem, Me.ToolStripSeparator3, Me.CheckReportConfigToolStripMenuItem, Me.CombinePeopleToolStripMenuItem, Me.QCReportToolStripMenuItem})
        Me.ConfigToolStripMenuItem.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConfigToolStripMenuItem.Name = "ConfigToolStripMenuItem"
        Me.ConfigToolStripMenuItem.Size = New System.Drawing.Size(78, 28)
        Me.ConfigToolStripMenuItem.Text = "&Config"
        '
        'CommunityActivitiesToolStripMenuItem
        '
        Me.CommunityActivitiesToolStripMenuItem.Name = "CommunityActivitiesToolStripMenuItem"
        Me.CommunityActivitiesToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.CommunityActivitiesToolStripMenuItem.Text = "Community Acti&vities"
        '
        'ConsumerGoalStandardsToolStripMenuItem
        '
        Me.ConsumerGoalStandardsToolStripMenuItem.Name = "ConsumerGoalStandardsToolStripMenuItem"
        Me.ConsumerGoalStandardsToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.ConsumerGoalStandardsToolStripMenuItem.Text = "C&onsumer Goal Standards"
        '
        'DatabaseUsersToolStripMenuItem
        '
        Me.DatabaseUsersToolStripMenuItem.Name = "DatabaseUsersToolStripMenuItem"
        Me.DatabaseUsersToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.DatabaseUsersToolStripMenuItem.Text = "&Database Users"
        '
        'DisabilitiesToolStripMenuItem
        '
        Me.DisabilitiesToolStripMenuItem.Name = "DisabilitiesToolStripMenuItem"
        Me.DisabilitiesToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.DisabilitiesToolStripMenuItem.Text = "D&isabilities"
        '
        'FTPConfigToolStripMenuItem
        '
        Me.FTPConfigToolStripMenuItem.Name = "FTPConfigToolStripMenuItem"
        Me.FTPConfigToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.FTPConfigToolStripMenuItem.Text = "F&TP Config"
        '
        'GrantsToolStripMenuItem
        '
        Me.GrantsToolStripMenuItem.Name = "GrantsToolStripMenuItem"
        Me.GrantsToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.GrantsToolStripMenuItem.Text = "&Grants"
        '
        'HoursAllocationMenuItem
        '
        Me.HoursAllocationMenuItem.Name = "HoursAllocationMenuItem"
        Me.HoursAllocationMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.HoursAllocationMenuItem.Text = "&Hours Allocation"
        Me.HoursAllocationMenuItem.Visible = False
        '
        'MailingListCodesToolStripMenuItem
        '
        Me.MailingListCodesToolStripMenuItem.Name = "MailingListCodesToolStripMenuItem"
        Me.MailingListCodesToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.MailingListCodesToolStripMenuItem.Text = "&Mailing List Codes"
        '
        'ServicesToolStripMenuItem
        '
        Me.ServicesToolStripMenuItem.Name = "ServicesToolStripMenuItem"
        Me.ServicesToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.ServicesToolStripMenuItem.Text = "&Services"
        '
        'SiteProfileToolStripMenuItem
        '
        Me.SiteProfileToolStripMenuItem.Name = "SiteProfileToolStripMenuItem"
        Me.SiteProfileToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.SiteProfileToolStripMenuItem.Text = "Site &Profile"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(314, 6)
        '
        'CheckReportConfigToolStripMenuItem
        '
        Me.CheckReportConfigToolStripMenuItem.Name = "CheckReportConfigToolStripMenuItem"
        Me.CheckReportConfigToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.CheckReportConfigToolStripMenuItem.Text = "Check &Report Config"
        Me.CheckReportConfigToolStripMenuItem.Visible = False
        '
        'CombinePeopleToolStripMenuItem
        '
        Me.CombinePeopleToolStripMenuItem.Name = "CombinePeopleToolStripMenuItem"
        Me.CombinePeopleToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.CombinePeopleToolStripMenuItem.Text = "Com&bine People"
        '
        'QCReportToolStripMenuItem
        '
        Me.QCReportToolStripMenuItem.Name = "QCReportToolStripMenuItem"
        Me.QCReportToolStripMenuItem.Size = New System.Drawing.Size(317, 28)
        Me.QCReportToolStripMenuItem.Text = "Run &QC Report (MS Excel)"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlineHelpToolStripMenuItem, Me.ToolStripSeparator5, Me.RemoteAssistanceToolStripMenuItem, Me.ToolStripSeparator4, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(63, 28)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'OnlineHelpToolStripMenuItem
        '
        Me.OnlineHelpToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.OnlineHelpToolStripMenuItem.Name = "OnlineHelpToolStripMenuItem"
        Me.OnlineHelpToolStripMenuItem.Size = New System.Drawing.Size(254, 28)
        Me.OnlineHelpToolStripMenuItem.Text = "Online &Help"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(251, 6)
        '
        'RemoteAssistanceToolStripMenuItem
        '
        Me.RemoteAssistanceToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.RemoteAssistanceToolStripMenuItem.Name = "RemoteAssistanceToolStripMenuItem"
        Me.RemoteAssistanceToolStripMenuItem.Size = New System.Drawing.Size(254, 28)
        Me.RemoteAssistanceToolStripMenuItem.Text = "&Remote Assistance"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(251, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(254, 28)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'chkDoNotResize
        '
        Me.chkDoNotResize.AutoSize = True
        Me.chkDoNotResize.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDoNotResize.Location = New System.Drawing.Point(32, 253)
        Me.chkDoNotResize.Name = "chkDoNotResize"
        Me.chkDoNotResize.Size = New System.Drawing.Size(152, 25)
        Me.chkDoNotResize.TabIndex = 20
        Me.chkDoNotResize.Text = "&Do Not Resize"
        Me.chkDoNotResize.UseVisualStyleBackColor = True
        '
        'lblGrant
        '
        Me.lblGrant.AutoSize = True
        Me.lblGrant.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGrant.Location = New System.Drawing.Point(48, 254)
        Me.lblGrant.Name = "lblGrant"
        Me.lblGrant.Size = New System.Drawing.Size(64, 21)
        Me.lblGrant.TabIndex = 11
        Me.lblGrant.Text = "Gr&ant:"
        Me.lblGrant.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'acReports
        '
        Me.acReports.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acReports.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acReports.FormattingEnabled = True
        Me.acReports.Location = New System.Drawing.Point(112, 7)
        Me.acReports.Name = "acReports"
        Me.acReports.Size = New System.Drawing.Size(375, 27)
        Me.acReports.TabIndex = 1
        '
        'pnlTop
        '
        Me.pnlTop.Controls.Add(Me.txtOutput)
        Me.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTop.Location = New System.Drawing.Point(0, 32)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.Padding = New System.Windows.Forms.Padding(8)
        Me.pnlTop.Size = New System.Drawing.Size(1002, 202)
        Me.pnlTop.TabIndex = 14
        '
        'StatusBar
        '
        Me.StatusBar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar.Location = New System.Drawing.Point(0, 617)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.setProgressBar = -1
        Me.StatusBar.Size = New System.Drawing.Size(1002, 34)
        Me.StatusBar.TabIndex = 13
        Me.StatusBar.Text = "Ready"
        '
        'tooltipDoNotResize
        '
        Me.tooltipDoNotResize.IsBalloon = True
        Me.tooltipDoNotResize.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tooltipDoNotResize.ToolTipTitle = "Do Not Resize"
        '
        'bottomSplitContainer
        '
        Me.bottomSplitContainer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bottomSplitContainer.IsSplitterFixed = True
        Me.bottomSplitContainer.Location = New System.Drawing.Point(0, 234)
        Me.bottomSplitContainer.Name = "bottomSplitContainer"
        '
        'bottomSplitContainer.Panel1
        '
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.chkExcludeCARES)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.chkAllGrants)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lstGrants)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.chkAllCounties)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblCountyList)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lstCounty)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblLetters)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.acLetters)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.chkLettersQue)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblReportName)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.acStaff)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblStaff)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblGrant)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.acReports)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblStart)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.gbDateRange)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.dtStart)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.dtStop)
        Me.bottomSplitContainer.Panel1.Controls.Add(Me.lblStop)
        '
        'bottomSplitContainer.Panel2
        '
        Me.bottomSplitContainer.Panel2.Controls.Add(Me.chkIncludeNotes)
        Me.bottomSplitContainer.Panel2.Controls.Add(Me.chkAnonResults)
        Me.bottomSplitContainer.Panel2.Controls.Add(Me.chkDoNotResize)
        Me.bottomSplitContainer.Panel2.Controls.Add(Me.btnDoReport)
        Me.bottomSplitContainer.Panel2.Controls.Add(Me.btnExit)
        Me.bottomSplitContainer.Size = New System.Drawing.Size(1002, 366)
        Me.bottomSplitContainer.SplitterDistance = 691
        Me.bottomSplitContainer.TabIndex = 1
        '
        'chkExcludeCARES
        '
        Me.chkExcludeCARES.AccessibleDescription = "Check this box to exclude people who only received CARES funding"
        Me.chkExcludeCARES.AccessibleName = "CARES exclusion checkbox"
        Me.chkExcludeCARES.AutoSize = True
        Me.chkExcludeCARES.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExcludeCARES.Location = New System.Drawing.Point(130, 285)
        Me.chkExcludeCARES.Name = "chkExcludeCARES"
        Me.chkExcludeCARES.Size = New System.Drawing.Size(213, 25)
        Me.chkExcludeCARES.TabIndex = 25
        Me.chkExcludeCARES.Text = "Exclude CARES Only?"
        Me.chkExcludeCARES.UseVisualStyleBackColor = True
        '
        'chkAllGrants
        '
        Me.chkAllGrants.AccessibleDescription = "Check this box for all Grants"
        Me.chkAllGrants.AccessibleName = "All Grants Check Box"
        Me.chkAllGrants.AutoSize = True
        Me.chkAllGrants.Checked = True
        Me.chkAllGrants.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllGrants.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllGrants.Location = New System.Drawing.Point(132, 254)
        Me.chkAllGrants.Name = "chkAllGrants"
        Me.chkAllGrants.Size = New System.Drawing.Size(126, 25)
        Me.chkAllGrants.TabIndex = 24
        Me.chkAllGrants.Text = "All Grants?"
        Me.chkAllGrants.UseVisualStyleBackColor = True
        '
        'lstGrants
        '
        Me.lstGrants.AccessibleDescription = "Select a Grant in this box"
        Me.lstGrants.AccessibleName = "Grant Multi Select List Box"
        Me.lstGrants.AllowDrop = True
        Me.lstGrants.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGrants.FormattingEnabled = True
        Me.lstGrants.ItemHeight = 19
        Me.lstGrants.Location = New System.Drawing.Point(349, 254)
        Me.lstGrants.Name = "lstGrants"
        Me.lstGrants.ScrollAlwaysVisible = True
        Me.lstGrants.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstGrants.Size = New System.Drawing.Size(336, 61)
        Me.lstGrants.TabIndex = 23
        '
        'chkAllCounties
        '
        Me.chkAllCounties.AccessibleDescription = "Check box for all Counties"
        Me.chkAllCounties.AccessibleName = "The All Counties check box"
        Me.chkAllCounties.AutoSize = True
        Me.chkAllCounties.Checked = True
        Me.chkAllCounties.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAllCounties.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllCounties.Location = New System.Drawing.Point(498, 57)
        Me.chkAllCounties.Name = "chkAllCounties"
        Me.chkAllCounties.Size = New System.Drawing.Size(144, 25)
        Me.chkAllCounties.TabIndex = 22
        Me.chkAllCounties.Text = "All Counties?"
        Me.chkAllCounties.UseVisualStyleBackColor = True
        '
        'lblCountyList
        '
        Me.lblCountyList.AutoSize = True
        Me.lblCountyList.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCountyList.Location = New System.Drawing.Point(494, 21)
        Me.lblCountyList.Name = "lblCountyList"
        Me.lblCountyList.Size = New System.Drawing.Size(77, 21)
        Me.lblCountyList.TabIndex = 21
        Me.lblCountyList.Text = "C&ounty:"
        Me.lblCountyList.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstCounty
        '
        Me.lstCounty.AccessibleDescription = "Select a County in this box"
        Me.lstCounty.AccessibleName = "County Multi Select List Box"
        Me.lstCounty.AllowDrop = True
        Me.lstCounty.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCounty.FormattingEnabled = True
        Me.lstCounty.ItemHeight = 19
        Me.lstCounty.Location = New System.Drawing.Point(497, 91)
        Me.lstCounty.Name = "lstCounty"
        Me.lstCounty.ScrollAlwaysVisible = True
        Me.lstCounty.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.lstCounty.Size = New System.Drawing.Size(188, 80)
        Me.lstCounty.TabIndex = 20
        '
        'lblLetters
        '
        Me.lblLetters.AutoSize = True
        Me.lblLetters.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLetters.Location = New System.Drawing.Point(45, 185)
        Me.lblLetters.Name = "lblLetters"
        Me.lblLetters.Size = New System.Drawing.Size(67, 21)
        Me.lblLetters.TabIndex = 19
        Me.lblLetters.Text = "&Letter:"
        Me.lblLetters.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'acLetters
        '
        Me.acLetters.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acLetters.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acLetters.FormattingEnabled = True
        Me.acLetters.Location = New System.Drawing.Point(130, 182)
        Me.acLetters.Name = "acLetters"
        Me.acLetters.Size = New System.Drawing.Size(361, 27)
        Me.acLetters.TabIndex = 18
        '
        'chkLettersQue
        '
        Me.chkLettersQue.AutoSize = True
        Me.chkLettersQue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLettersQue.Location = New System.Drawing.Point(39, 153)
        Me.chkLettersQue.Name = "chkLettersQue"
        Me.chkLettersQue.Size = New System.Drawing.Size(229, 22)
        Me.chkLettersQue.TabIndex = 17
        Me.chkLettersQue.Text = "S&end letter using report results"
        Me.chkLettersQue.UseVisualStyleBackColor = True
        '
        'lblReportName
        '
        Me.lblReportName.AccessibleDescription = "Report Dropdown label"
        Me.lblReportName.AutoSize = True
        Me.lblReportName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblReportName.Location = New System.Drawing.Point(17, 10)
        Me.lblReportName.Name = "lblReportName"
        Me.lblReportName.Size = New System.Drawing.Size(68, 21)
        Me.lblReportName.TabIndex = 0
        Me.lblReportName.Text = "&Report"
        '
        'acStaff
        '
        Me.acStaff.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acStaff.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acStaff.FormattingEnabled = True
        Me.acStaff.Location = New System.Drawing.Point(130, 215)
        Me.acStaff.Name = "acStaff"
        Me.acStaff.Size = New System.Drawing.Size(361, 27)
        Me.acStaff.TabIndex = 12
        '
        'lblStaff
        '
        Me.lblStaff.AutoSize = True
        Me.lblStaff.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblStaff.Location = New System.Drawing.Point(55, 217)
        Me.lblStaff.Name = "lblStaff"
        Me.lblStaff.Size = New System.Drawing.Size(58, 21)
        Me.lblStaff.TabIndex = 13
        Me.lblStaff.Text = "&Staff:"
        '
        'chkIncludeNotes
        '
        Me.chkIncludeNotes.AutoSize = True
        Me.chkIncludeNotes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeNotes.Location = New System.Drawing.Point(34, 316)
        Me.chkIncludeNotes.Name = "chkIncludeNotes"
        Me.chkIncludeNotes.Size = New System.Drawing.Size(152, 25)
        Me.chkIncludeNotes.TabIndex = 22
        Me.chkIncludeNotes.Text = "&Include Notes"
        Me.chkIncludeNotes.UseVisualStyleBackColor = True
        Me.chkIncludeNotes.Visible = False
        '
        'chkAnonResults
        '
        Me.chkAnonResults.AccessibleName = "Make results anonymous"
        Me.chkAnonResults.AutoSize = True
        Me.chkAnonResults.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.chkAnonResults.Location = New System.Drawing.Point(32, 284)
        Me.chkAnonResults.Name = "chkAnonResults"
        Me.chkAnonResults.Size = New System.Drawing.Size(202, 25)
        Me.chkAnonResults.TabIndex = 21
        Me.chkAnonResults.Text = "Anonymo&us Results"
        Me.chkAnonResults.UseVisualStyleBackColor = True
        Me.chkAnonResults.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 17)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1002, 651)
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.bottomSplitContainer)
        Me.Controls.Add(Me.MainMenu)
        Me.Controls.Add(Me.lblFileServer)
        Me.Controls.Add(Me.StatusBar)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainMenu
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "ZenviNix Manager"
        Me.gbDateRange.ResumeLayout(False)
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.pnlTop.ResumeLayout(False)
        Me.pnlTop.PerformLayout()
        Me.bottomSplitContainer.Panel1.ResumeLayout(False)
        Me.bottomSplitContainer.Panel1.PerformLayout()
        Me.bottomSplitContainer.Panel2.ResumeLayout(False)
        Me.bottomSplitContainer.Panel2.PerformLayout()
        CType(Me.bottomSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.bottomSplitContainer.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
