Partial Class frmIRLog_i
    Inherits GARVADOR.WindowsForms.GARVADORForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: the following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIRLog_i))
        Me.lblLNameSearch = New System.Windows.Forms.Label()
        Me.txtLastNameSearch = New System.Windows.Forms.TextBox()
        Me.btnShow = New System.Windows.Forms.Button()
        Me.txtHomePhone = New WinFormControls.txtPhoneInput()
        Me.lblHomePhone = New System.Windows.Forms.Label()
        Me.lblLastSearch = New System.Windows.Forms.Label()
        Me.lblSearchResults = New System.Windows.Forms.Label()
        Me.lblF9 = New System.Windows.Forms.Label()
        Me.lblF11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.acRefToOrg = New WinFormControls.AutoCompleteComboBox()
        Me.acRefFromOrg = New WinFormControls.AutoCompleteComboBox()
        Me.btnStoreAnon = New System.Windows.Forms.Button()
        Me.lblRefFromOrg = New System.Windows.Forms.Label()
        Me.lblRefToOrg = New System.Windows.Forms.Label()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.oStatusBar = New System.Windows.Forms.StatusBar()
        Me.sbpFSPath = New System.Windows.Forms.StatusBarPanel()
        Me.sbpAnonAdded = New System.Windows.Forms.StatusBarPanel()
        Me.lblAddbyName = New System.Windows.Forms.Label()
        Me.lblF5 = New System.Windows.Forms.Label()
        Me.dgSummary = New WinFormControls.DataTableGridView()
        Me.pnlTopSearch = New System.Windows.Forms.Panel()
        Me.acAddByName = New WinFormControls.AutoCompleteComboBox()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.btnExportToExcel = New System.Windows.Forms.Button()
        Me.chkDoNotResize = New System.Windows.Forms.CheckBox()
        Me.dtFrom = New System.Windows.Forms.DateTimePicker()
        Me.dtTo = New System.Windows.Forms.DateTimePicker()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsConnect = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsNewContact = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsNewService = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsNewOrg = New System.Windows.Forms.ToolStripButton()
        Me.tsSeparatorCheckForUpdates = New System.Windows.Forms.ToolStripSeparator()
        Me.tsCheckForUpdates = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsAbout = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsExit = New System.Windows.Forms.ToolStripButton()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tooltipExportToExcel = New System.Windows.Forms.ToolTip(Me.components)
        Me.tooltipDoNotResize = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.sbpFSPath, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpAnonAdded, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlTopSearch.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLNameSearch
        '
        Me.lblLNameSearch.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLNameSearch.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblLNameSearch.Location = New System.Drawing.Point(281, 5)
        Me.lblLNameSearch.Name = "lblLNameSearch"
        Me.lblLNameSearch.Size = New System.Drawing.Size(120, 16)
        Me.lblLNameSearch.TabIndex = 4
        Me.lblLNameSearch.Text = "Last Name"
        '
        'txtLastNameSearch
        '
        Me.txtLastNameSearch.AccessibleName = "Last Name Search"
        Me.txtLastNameSearch.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtLastNameSearch.Location = New System.Drawing.Point(284, 24)
        Me.txtLastNameSearch.Name = "txtLastNameSearch"
        Me.txtLastNameSearch.Size = New System.Drawing.Size(128, 24)
        Me.txtLastNameSearch.TabIndex = 5
        '
        'btnShow
        '
        Me.btnShow.AccessibleName = "Show all I&R Records between selected Dates"
        Me.btnShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShow.Location = New System.Drawing.Point(612, 2)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(88, 24)
        Me.btnShow.TabIndex = 17
        Me.btnShow.Text = "Sho&w"
        Me.btnShow.UseVisualStyleBackColor = False
        '
        'txtHomePhone
        '
        Me.txtHomePhone.AccessibleName = "Home Phone Search"
        Me.txtHomePhone.ErrColor = System.Drawing.Color.Red
        Me.txtHomePhone.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtHomePhone.FontColor = System.Drawing.Color.Black
        Me.txtHomePhone.ForeColor = System.Drawing.Color.Black
        Me.txtHomePhone.Location = New System.Drawing.Point(460, 24)
        Me.txtHomePhone.Mask = "(999) 000-0000"
        Me.txtHomePhone.Name = "txtHomePhone"
        Me.txtHomePhone.PromptChar = Global.Microsoft.VisualBasic.ChrW(95)
        Me.txtHomePhone.Size = New System.Drawing.Size(112, 24)
        Me.txtHomePhone.TabIndex = 8
        Me.txtHomePhone.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.txtHomePhone.ToolTipText = "Home Phone Number"
        '
        'lblHomePhone
        '
        Me.lblHomePhone.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblHomePhone.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblHomePhone.Location = New System.Drawing.Point(457, 5)
        Me.lblHomePhone.Name = "lblHomePhone"
        Me.lblHomePhone.Size = New System.Drawing.Size(104, 16)
        Me.lblHomePhone.TabIndex = 7
        Me.lblHomePhone.Text = "Home Phone"
        '
        'lblLastSearch
        '
        Me.lblLastSearch.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblLastSearch.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblLastSearch.Location = New System.Drawing.Point(583, 5)
        Me.lblLastSearch.Name = "lblLastSearch"
        Me.lblLastSearch.Size = New System.Drawing.Size(100, 16)
        Me.lblLastSearch.TabIndex = 9
        Me.lblLastSearch.Text = "Last Search:"
        '
        'lblSearchResults
        '
        Me.lblSearchResults.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblSearchResults.ForeColor = System.Drawing.Color.Firebrick
        Me.lblSearchResults.Location = New System.Drawing.Point(583, 24)
        Me.lblSearchResults.Name = "lblSearchResults"
        Me.lblSearchResults.Size = New System.Drawing.Size(191, 24)
        Me.lblSearchResults.TabIndex = 10
        Me.lblSearchResults.Text = "None"
        Me.lblSearchResults.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblF9
        '
        Me.lblF9.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblF9.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblF9.Location = New System.Drawing.Point(252, 24)
        Me.lblF9.Name = "lblF9"
        Me.lblF9.Size = New System.Drawing.Size(40, 24)
        Me.lblF9.TabIndex = 3
        Me.lblF9.Text = "[F9]"
        '
        'lblF11
        '
        Me.lblF11.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblF11.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblF11.Location = New System.Drawing.Point(419, 24)
        Me.lblF11.Name = "lblF11"
        Me.lblF11.Size = New System.Drawing.Size(48, 24)
        Me.lblF11.TabIndex = 6
        Me.lblF11.Text = "[F11]"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtNotes)
        Me.GroupBox1.Controls.Add(Me.acRefToOrg)
        Me.GroupBox1.Controls.Add(Me.acRefFromOrg)
        Me.GroupBox1.Controls.Add(Me.btnStoreAnon)
        Me.GroupBox1.Controls.Add(Me.lblRefFromOrg)
        Me.GroupBox1.Controls.Add(Me.lblRefToOrg)
        Me.GroupBox1.Controls.Add(Me.lblNotes)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 63)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(778, 72)
        Me.GroupBox1.TabIndex = 11
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "&Anonymous I&&R Quick Entry"
        '
        'txtNotes
        '
        Me.txtNotes.AccessibleDescription = ""
        Me.txtNotes.AccessibleName = "Notes - Anonymous I&R Entry"
        Me.txtNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNotes.Location = New System.Drawing.Point(456, 40)
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(192, 24)
        Me.txtNotes.TabIndex = 5
        '
        'acRefToOrg
        '
        Me.acRefToOrg.AccessibleDescription = ""
        Me.acRefToOrg.AccessibleName = "Referred to Organization - Anonymous I&R Entry"
        Me.acRefToOrg.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acRefToOrg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acRefToOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acRefToOrg.Location = New System.Drawing.Point(232, 40)
        Me.acRefToOrg.Name = "acRefToOrg"
        Me.acRefToOrg.Size = New System.Drawing.Size(216, 24)
        Me.acRefToOrg.TabIndex = 3
        '
        'acRefFromOrg
        '
        Me.acRefFromOrg.AccessibleDescription = ""
        Me.acRefFromOrg.AccessibleName = "Referred from Organization - Anonymous I&R Entry"
        Me.acRefFromOrg.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acRefFromOrg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acRefFromOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acRefFromOrg.Location = New System.Drawing.Point(8, 40)
        Me.acRefFromOrg.Name = "acRefFromOrg"
        Me.acRefFromOrg.Size = New System.Drawing.Size(216, 24)
        Me.acRefFromOrg.TabIndex = 1
        '
        'btnStoreAnon
        '
        Me.btnStoreAnon.AccessibleName = "Store Anonymous I&R Record"
        Me.btnStoreAnon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStoreAnon.Location = New System.Drawing.Point(664, 14)
        Me.btnStoreAnon.Name = "btnStoreAnon"
        Me.btnStoreAnon.Size = New System.Drawing.Size(104, 50)
        Me.btnStoreAnon.TabIndex = 6
        Me.btnStoreAnon.Text = "S&tore Anonymous I&&R Service"
        '
        'lblRefFromOrg
        '
        Me.lblRefFromOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefFromOrg.Location = New System.Drawing.Point(8, 24)
        Me.lblRefFromOrg.Name = "lblRefFromOrg"
        Me.lblRefFromOrg.Size = New System.Drawing.Size(216, 16)
        Me.lblRefFromOrg.TabIndex = 0
        Me.lblRefFromOrg.Text = "Referred from Or&ganization"
        '
        'lblRefToOrg
        '
        Me.lblRefToOrg.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRefToOrg.Location = New System.Drawing.Point(232, 24)
        Me.lblRefToOrg.Name = "lblRefToOrg"
        Me.lblRefToOrg.Size = New System.Drawing.Size(216, 16)
        Me.lblRefToOrg.TabIndex = 2
        Me.lblRefToOrg.Text = "Referred to Or&ganization"
        '
        'lblNotes
        '
        Me.lblNotes.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotes.Location = New System.Drawing.Point(456, 24)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(192, 16)
        Me.lblNotes.TabIndex = 4
        Me.lblNotes.Text = "&Notes"
        '
        'oStatusBar
        '
        Me.oStatusBar.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.oStatusBar.Location = New System.Drawing.Point(0, 542)
        Me.oStatusBar.Name = "oStatusBar"
        Me.oStatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpFSPath, Me.sbpAnonAdded})
        Me.oStatusBar.ShowPanels = True
        Me.oStatusBar.Size = New System.Drawing.Size(784, 22)
        Me.oStatusBar.TabIndex = 1
        '
        'sbpFSPath
        '
        Me.sbpFSPath.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpFSPath.Name = "sbpFSPath"
        Me.sbpFSPath.Width = 468
        '
        'sbpAnonAdded
        '
        Me.sbpAnonAdded.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpAnonAdded.Name = "sbpAnonAdded"
        Me.sbpAnonAdded.Text = "No Anonymous I&R Services Recorded this Session."
        Me.sbpAnonAdded.Width = 299
        '
        'lblAddbyName
        '
        Me.lblAddbyName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblAddbyName.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblAddbyName.Location = New System.Drawing.Point(33, 5)
        Me.lblAddbyName.Name = "lblAddbyName"
        Me.lblAddbyName.Size = New System.Drawing.Size(184, 16)
        Me.lblAddbyName.TabIndex = 1
        Me.lblAddbyName.Text = "Person"
        '
        'lblF5
        '
        Me.lblF5.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblF5.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblF5.Location = New System.Drawing.Point(4, 24)
        Me.lblF5.Name = "lblF5"
        Me.lblF5.Size = New System.Drawing.Size(44, 24)
        Me.lblF5.TabIndex = 0
        Me.lblF5.Text = "[F5]"
        '
        'dgSummary
        '
        Me.dgSummary.AllowUserToAddRows = False
        Me.dgSummary.AllowUserToDeleteRows = True
        Me.dgSummary.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.None
        Me.dgSummary.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.None
        Me.dgSummary.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgSummary.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.dgSummary.ColumnHeadersVisible = True
        Me.dgSummary.DataSource = Nothing
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgSummary.DefaultCellStyle = DataGridViewCellStyle4
        Me.dgSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgSummary.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
        Me.dgSummary.FirstDisplayedScrollingRowIndex = -1
        Me.dgSummary.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgSummary.Location = New System.Drawing.Point(3, 142)
        Me.dgSummary.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.dgSummary.Name = "dgSummary"
        Me.dgSummary.RowHeadersVisible = False
        Me.dgSummary.RowHeight = 22
        Me.dgSummary.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgSummary.Size = New System.Drawing.Size(778, 332)
        Me.dgSummary.TabIndex = 12
        '
        'pnlTopSearch
        '
        Me.pnlTopSearch.Controls.Add(Me.txtHomePhone)
        Me.pnlTopSearch.Controls.Add(Me.txtLastNameSearch)
        Me.pnlTopSearch.Controls.Add(Me.acAddByName)
        Me.pnlTopSearch.Controls.Add(Me.lblSearchResults)
        Me.pnlTopSearch.Controls.Add(Me.lblLastSearch)
        Me.pnlTopSearch.Controls.Add(Me.lblF5)
        Me.pnlTopSearch.Controls.Add(Me.lblF9)
        Me.pnlTopSearch.Controls.Add(Me.lblF11)
        Me.pnlTopSearch.Controls.Add(Me.lblAddbyName)
        Me.pnlTopSearch.Controls.Add(Me.lblLNameSearch)
        Me.pnlTopSearch.Controls.Add(Me.lblHomePhone)
        Me.pnlTopSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTopSearch.Location = New System.Drawing.Point(3, 3)
        Me.pnlTopSearch.Name = "pnlTopSearch"
        Me.pnlTopSearch.Size = New System.Drawing.Size(778, 54)
        Me.pnlTopSearch.TabIndex = 20
        '
        'acAddByName
        '
        Me.acAddByName.AccessibleName = "People Search"
        Me.acAddByName.AccessibleRole = System.Windows.Forms.AccessibleRole.DropList
        Me.acAddByName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.acAddByName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.acAddByName.Location = New System.Drawing.Point(36, 24)
        Me.acAddByName.Name = "acAddByName"
        Me.acAddByName.Size = New System.Drawing.Size(208, 24)
        Me.acAddByName.TabIndex = 2
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.btnExportToExcel)
        Me.pnlBottom.Controls.Add(Me.btnShow)
        Me.pnlBottom.Controls.Add(Me.chkDoNotResize)
        Me.pnlBottom.Controls.Add(Me.dtFrom)
        Me.pnlBottom.Controls.Add(Me.dtTo)
        Me.pnlBottom.Controls.Add(Me.lblFrom)
        Me.pnlBottom.Controls.Add(Me.lblTo)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBottom.Location = New System.Drawing.Point(3, 481)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(778, 33)
        Me.pnlBottom.TabIndex = 19
        '
        'btnExportToExcel
        '
        Me.btnExportToExcel.AccessibleDescription = "Export to Excel"
        Me.btnExportToExcel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportToExcel.Image = CType(resources.GetObject("btnExportToExcel.Image"), System.Drawing.Image)
        Me.btnExportToExcel.Location = New System.Drawing.Point(721, 2)
        Me.btnExportToExcel.Name = "btnExportToExcel"
        Me.btnExportToExcel.Size = New System.Drawing.Size(47, 24)
        Me.btnExportToExcel.TabIndex = 18
        Me.btnExportToExcel.UseVisualStyleBackColor = False
        '
        'chkDoNotResize
        '
        Me.chkDoNotResize.AutoSize = True
        Me.chkDoNotResize.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDoNotResize.Location = New System.Drawing.Point(7, 5)
        Me.chkDoNotResize.Name = "chkDoNotResize"
        Me.chkDoNotResize.Size = New System.Drawing.Size(116, 20)
        Me.chkDoNotResize.TabIndex = 19
        Me.chkDoNotResize.Text = "Do Not Resize"
        Me.chkDoNotResize.UseVisualStyleBackColor = True
        '
        'dtFrom
        '
        Me.dtFrom.AccessibleName = "From Date for Displaying a Range of I&R Records"
        Me.dtFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtFrom.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFrom.Location = New System.Drawing.Point(344, 2)
        Me.dtFrom.Name = "dtFrom"
        Me.dtFrom.Size = New System.Drawing.Size(104, 24)
        Me.dtFrom.TabIndex = 14
        '
        'dtTo
        '
        Me.dtTo.AccessibleName = "To Date for Displaying a Range of I&R Records"
        Me.dtTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtTo.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtTo.Location = New System.Drawing.Point(502, 2)
        Me.dtTo.Name = "dtTo"
        Me.dtTo.Size = New System.Drawing.Size(104, 24)
        Me.dtTo.TabIndex = 16
        '
        'lblFrom
        '
        Me.lblFrom.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrom.Location = New System.Drawing.Point(274, 6)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(64, 16)
        Me.lblFrom.TabIndex = 13
        Me.lblFrom.Text = "&From:"
        Me.lblFrom.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTo
        '
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.Location = New System.Drawing.Point(455, 6)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(41, 16)
        Me.lblTo.TabIndex = 15
        Me.lblTo.Text = "&To:"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsConnect, Me.ToolStripSeparator1, Me.tsNewContact, Me.ToolStripSeparator2, Me.tsNewService, Me.ToolStripSeparator3, Me.tsNewOrg, Me.tsSeparatorCheckForUpdates, Me.tsCheckForUpdates, Me.ToolStripSeparator6, Me.tsAbout, Me.ToolStripSeparator5, Me.tsExit})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(784, 25)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsConnect
        '
        Me.tsConnect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsConnect.Image = CType(resources.GetObject("tsConnect.Image"), System.Drawing.Image)
        Me.tsConnect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsConnect.Name = "tsConnect"
        Me.tsConnect.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsConnect.Size = New System.Drawing.Size(63, 22)
        Me.tsConnect.Text = "&Connect"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'tsNewContact
        '
        Me.tsNewContact.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsNewContact.Image = CType(resources.GetObject("tsNewContact.Image"), System.Drawing.Image)
        Me.tsNewContact.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNewContact.Name = "tsNewContact"
        Me.tsNewContact.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsNewContact.Size = New System.Drawing.Size(112, 22)
        Me.tsNewContact.Text = "New &I&&R Contact"
        Me.tsNewContact.ToolTipText = "New I&R Contact"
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
        Me.tsNewService.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsNewService.Size = New System.Drawing.Size(110, 22)
        Me.tsNewService.Text = "New I&&R &Service"
        Me.tsNewService.ToolTipText = "New I&R Service"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsNewOrg
        '
        Me.tsNewOrg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsNewOrg.Image = CType(resources.GetObject("tsNewOrg.Image"), System.Drawing.Image)
        Me.tsNewOrg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsNewOrg.Name = "tsNewOrg"
        Me.tsNewOrg.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsNewOrg.Size = New System.Drawing.Size(115, 22)
        Me.tsNewOrg.Text = "New &Organization"
        '
        'tsSeparatorCheckForUpdates
        '
        Me.tsSeparatorCheckForUpdates.Name = "tsSeparatorCheckForUpdates"
        Me.tsSeparatorCheckForUpdates.Size = New System.Drawing.Size(6, 25)
        '
        'tsCheckForUpdates
        '
        Me.tsCheckForUpdates.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsCheckForUpdates.Image = CType(resources.GetObject("tsCheckForUpdates.Image"), System.Drawing.Image)
        Me.tsCheckForUpdates.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsCheckForUpdates.Name = "tsCheckForUpdates"
        Me.tsCheckForUpdates.Size = New System.Drawing.Size(114, 22)
        Me.tsCheckForUpdates.Text = "Check for &Updates"
        Me.tsCheckForUpdates.ToolTipText = "Check for Updates to I&R Log"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tsAbout
        '
        Me.tsAbout.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsAbout.Image = CType(resources.GetObject("tsAbout.Image"), System.Drawing.Image)
        Me.tsAbout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsAbout.Name = "tsAbout"
        Me.tsAbout.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsAbout.Size = New System.Drawing.Size(51, 22)
        Me.tsAbout.Text = "A&bout"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsExit
        '
        Me.tsExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsExit.Image = CType(resources.GetObject("tsExit.Image"), System.Drawing.Image)
        Me.tsExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsExit.Name = "tsExit"
        Me.tsExit.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.tsExit.Size = New System.Drawing.Size(38, 22)
        Me.tsExit.Text = "E&xit"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.pnlBottom, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.dgSummary, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlTopSearch, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.GroupBox1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 25)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 78.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(784, 517)
        Me.TableLayoutPanel1.TabIndex = 6
        '
        'tooltipExportToExcel
        '
        Me.tooltipExportToExcel.IsBalloon = True
        Me.tooltipExportToExcel.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tooltipExportToExcel.ToolTipTitle = "Export Data To Excel"
        '
        'tooltipDoNotResize
        '
        Me.tooltipDoNotResize.IsBalloon = True
        Me.tooltipDoNotResize.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.tooltipDoNotResize.ToolTipTitle = "Do Not Resize"
        '
        'frmIRLog_i
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ClientSize = New System.Drawing.Size(784, 564)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.oStatusBar)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MinimumSize = New System.Drawing.Size(404, 344)
        Me.Name = "frmIRLog_i"
        Me.Text = "ZenviNix IR Log"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.sbpFSPath, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpAnonAdded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlTopSearch.ResumeLayout(False)
        Me.pnlTopSearch.PerformLayout()
        Me.pnlBottom.ResumeLayout(False)
        Me.pnlBottom.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tsCheckForUpdates As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents chkDoNotResize As System.Windows.Forms.CheckBox
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnExportToExcel As System.Windows.Forms.Button
    Friend WithEvents tooltipExportToExcel As System.Windows.Forms.ToolTip
    Friend WithEvents tooltipDoNotResize As System.Windows.Forms.ToolTip
    Friend WithEvents pnlTopSearch As System.Windows.Forms.Panel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsConnect As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsNewContact As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsNewService As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsNewOrg As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsSeparatorCheckForUpdates As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsAbout As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dgSummary As WinFormControls.DataTableGridView
    Friend WithEvents tsExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblLNameSearch As System.Windows.Forms.Label
    Friend WithEvents txtLastNameSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnShow As System.Windows.Forms.Button
    Friend WithEvents txtHomePhone As WinFormControls.txtPhoneInput
    Friend WithEvents lblHomePhone As System.Windows.Forms.Label
    Friend WithEvents lblLastSearch As System.Windows.Forms.Label
    Friend WithEvents lblSearchResults As System.Windows.Forms.Label
    Friend WithEvents lblF9 As System.Windows.Forms.Label
    Friend WithEvents lblF11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents acRefFromOrg As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblRefFromOrg As System.Windows.Forms.Label
    Friend WithEvents acRefToOrg As WinFormControls.AutoCompleteComboBox
    Friend WithEvents lblRefToOrg As System.Windows.Forms.Label
    Friend WithEvents btnStoreAnon As System.Windows.Forms.Button
    Friend WithEvents oStatusBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpFSPath As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpAnonAdded As System.Windows.Forms.StatusBarPanel
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblAddbyName As System.Windows.Forms.Label
    Friend WithEvents lblF5 As System.Windows.Forms.Label
    Friend WithEvents dtFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblFrom As System.Windows.Forms.Label
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents acAddByName As WinFormControls.AutoCompleteComboBox
End Class
