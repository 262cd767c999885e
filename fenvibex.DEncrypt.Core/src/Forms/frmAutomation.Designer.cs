namespace fenvibex.DEncrypt.Core.Forms
{
    partial class frmAutomation
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.TreeNode treeNode1 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode("Computer", 11, 11, new System.Windows.Forms.TreeNode[] {
            treeNode1});
            System.Windows.Forms.TreeNode treeNode3 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode4 = new System.Windows.Forms.TreeNode("Control Panel", 29, 29, new System.Windows.Forms.TreeNode[] {
            treeNode3});
            System.Windows.Forms.TreeNode treeNode5 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode6 = new System.Windows.Forms.TreeNode("User", 30, 30, new System.Windows.Forms.TreeNode[] {
            treeNode5});
            System.Windows.Forms.TreeNode treeNode7 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode8 = new System.Windows.Forms.TreeNode("Homegroup", 9, 9, new System.Windows.Forms.TreeNode[] {
            treeNode7});
            System.Windows.Forms.TreeNode treeNode9 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode10 = new System.Windows.Forms.TreeNode("Libraries", 15, 15, new System.Windows.Forms.TreeNode[] {
            treeNode9});
            System.Windows.Forms.TreeNode treeNode11 = new System.Windows.Forms.TreeNode(" : ");
            System.Windows.Forms.TreeNode treeNode12 = new System.Windows.Forms.TreeNode("Network", 16, 16, new System.Windows.Forms.TreeNode[] {
            treeNode11});
            System.Windows.Forms.TreeNode treeNode13 = new System.Windows.Forms.TreeNode("Recycle Bin", 31, 31);
            System.Windows.Forms.TreeNode treeNode14 = new System.Windows.Forms.TreeNode("God Mode.{ED7BA470-8E54-465E-825C-99712043E01C}", 29, 29);
            System.Windows.Forms.TreeNode treeNode15 = new System.Windows.Forms.TreeNode("remodeling ideas", 1, 18);
            System.Windows.Forms.TreeNode treeNode16 = new System.Windows.Forms.TreeNode("Desktop", 8, 8, new System.Windows.Forms.TreeNode[] {
            treeNode2,
            treeNode4,
            treeNode6,
            treeNode8,
            treeNode10,
            treeNode12,
            treeNode13,
            treeNode14,
            treeNode15});
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmAutomation));
            this.label2 = new System.Windows.Forms.Label();
            this.splitContainerMain = new System.Windows.Forms.SplitContainer();
            this.splitContainerTop = new System.Windows.Forms.SplitContainer();
            this.expFolders = new WinFormControls.ExpTree();
            this.lstFolders = new WinFormControls.FileListView();
            this.panel6 = new System.Windows.Forms.Panel();
            this.btnRemoveFolder = new System.Windows.Forms.Button();
            this.btnAddFolder = new System.Windows.Forms.Button();
            this.lblSelectedFolders = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.flowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this.label6 = new System.Windows.Forms.Label();
            this.txtEncryptionKey = new System.Windows.Forms.MaskedTextBox();
            this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            this.chkCompressDestination = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.txtDestinationFolder = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.btnBrowseDestination = new System.Windows.Forms.Button();
            this.chkKeepMonthly = new System.Windows.Forms.CheckBox();
            this.chkEncryptSource = new System.Windows.Forms.CheckBox();
            this.chkRemoveSource = new System.Windows.Forms.CheckBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.label7 = new System.Windows.Forms.Label();
            this.txtIncludeFilePatterns = new System.Windows.Forms.TextBox();
            this.label10 = new System.Windows.Forms.Label();
            this.panel4 = new System.Windows.Forms.Panel();
            this.txtExcludeFilePatterns = new System.Windows.Forms.TextBox();
            this.label11 = new System.Windows.Forms.Label();
            this.panel5 = new System.Windows.Forms.Panel();
            this.txtCopyOnlyFilePatterns = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.chkFTP = new System.Windows.Forms.CheckBox();
            this.cmbFTPSites = new System.Windows.Forms.ComboBox();
            this.btnFTPSites = new System.Windows.Forms.Button();
            this.label5 = new System.Windows.Forms.Label();
            this.txtFtpFolder = new System.Windows.Forms.TextBox();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.label15 = new System.Windows.Forms.Label();
            this.txtEncryptedVersionsToKeep = new WinFormControls.txtNumericInput();
            this.chkRecurse = new System.Windows.Forms.CheckBox();
            this.chkCompressSingleZip = new System.Windows.Forms.CheckBox();
            this.ttDestination = new System.Windows.Forms.ToolTip(this.components);
            this.ttEncryptSource = new System.Windows.Forms.ToolTip(this.components);
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripSchedule = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSaveAndExit = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripCancelAndClose = new System.Windows.Forms.ToolStripButton();
            this.txtLogPath = new System.Windows.Forms.TextBox();
            this.btnBrowseLogPath = new System.Windows.Forms.Button();
            this.pnlTop = new System.Windows.Forms.TableLayoutPanel();
            this.radEventLog = new System.Windows.Forms.RadioButton();
            this.label1 = new System.Windows.Forms.Label();
            this.radLogFile = new System.Windows.Forms.RadioButton();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).BeginInit();
            this.splitContainerMain.Panel1.SuspendLayout();
            this.splitContainerMain.Panel2.SuspendLayout();
            this.splitContainerMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTop)).BeginInit();
            this.splitContainerTop.Panel1.SuspendLayout();
            this.splitContainerTop.Panel2.SuspendLayout();
            this.splitContainerTop.SuspendLayout();
            this.panel6.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.flowLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel4.SuspendLayout();
            this.panel5.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.flowLayoutPanel2.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.pnlTop.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Padding = new System.Windows.Forms.Padding(0, 6, 0, 0);
            this.label2.Size = new System.Drawing.Size(105, 21);
            this.label2.TabIndex = 1;
            this.label2.Text = "Folders to Encrypt:";
            // 
            // splitContainerMain
            // 
            this.splitContainerMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerMain.Location = new System.Drawing.Point(0, 0);
            this.splitContainerMain.Name = "splitContainerMain";
            this.splitContainerMain.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerMain.Panel1
            // 
            this.splitContainerMain.Panel1.Controls.Add(this.splitContainerTop);
            // 
            // splitContainerMain.Panel2
            // 
            this.splitContainerMain.Panel2.Controls.Add(this.tableLayoutPanel1);
            this.splitContainerMain.Size = new System.Drawing.Size(1101, 579);
            this.splitContainerMain.SplitterDistance = 222;
            this.splitContainerMain.SplitterWidth = 5;
            this.splitContainerMain.TabIndex = 32;
            // 
            // splitContainerTop
            // 
            this.splitContainerTop.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerTop.Location = new System.Drawing.Point(0, 0);
            this.splitContainerTop.Name = "splitContainerTop";
            // 
            // splitContainerTop.Panel1
            // 
            this.splitContainerTop.Panel1.Controls.Add(this.expFolders);
            this.splitContainerTop.Panel1.Controls.Add(this.label2);
            // 
            // splitContainerTop.Panel2
            // 
            this.splitContainerTop.Panel2.Controls.Add(this.lstFolders);
            this.splitContainerTop.Panel2.Controls.Add(this.panel6);
            this.splitContainerTop.Panel2.Controls.Add(this.lblSelectedFolders);
            this.splitContainerTop.Size = new System.Drawing.Size(1097, 218);
            this.splitContainerTop.SplitterDistance = 394;
            this.splitContainerTop.SplitterWidth = 5;
            this.splitContainerTop.TabIndex = 33;
            this.splitContainerTop.SplitterMoved += new System.Windows.Forms.SplitterEventHandler(this.splitContainerTop_SplitterMoved);
            // 
            // expFolders
            // 
            this.expFolders.AllowDrop = true;
            this.expFolders.Cursor = System.Windows.Forms.Cursors.Default;
            this.expFolders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.expFolders.LabelEdit = false;
            this.expFolders.Location = new System.Drawing.Point(0, 21);
            this.expFolders.Name = "expFolders";
            treeNode1.Name = "";
            treeNode1.Text = " : ";
            treeNode2.ImageIndex = 11;
            treeNode2.Name = "";
            treeNode2.SelectedImageIndex = 11;
            treeNode2.Text = "Computer";
            treeNode3.Name = "";
            treeNode3.Text = " : ";
            treeNode4.ImageIndex = 29;
            treeNode4.Name = "";
            treeNode4.SelectedImageIndex = 29;
            treeNode4.Text = "Control Panel";
            treeNode5.Name = "";
            treeNode5.Text = " : ";
            treeNode6.ImageIndex = 30;
            treeNode6.Name = "";
            treeNode6.SelectedImageIndex = 30;
            treeNode6.Text = "User";
            treeNode7.Name = "";
            treeNode7.Text = " : ";
            treeNode8.ImageIndex = 9;
            treeNode8.Name = "";
            treeNode8.SelectedImageIndex = 9;
            treeNode8.Text = "Homegroup";
            treeNode9.Name = "";
            treeNode9.Text = " : ";
            treeNode10.ImageIndex = 15;
            treeNode10.Name = "";
            treeNode10.SelectedImageIndex = 15;
            treeNode10.Text = "Libraries";
            treeNode11.Name = "";
            treeNode11.Text = " : ";
            treeNode12.ImageIndex = 16;
            treeNode12.Name = "";
            treeNode12.SelectedImageIndex = 16;
            treeNode12.Text = "Network";
            treeNode13.ImageIndex = 31;
            treeNode13.Name = "";
            treeNode13.SelectedImageIndex = 31;
            treeNode13.Text = "Recycle Bin";
            treeNode14.ImageIndex = 29;
            treeNode14.Name = "";
            treeNode14.SelectedImageIndex = 29;
            treeNode14.Text = "God Mode.{ED7BA470-8E54-465E-825C-99712043E01C}";
            treeNode15.ImageIndex = 1;
            treeNode15.Name = "";
            treeNode15.SelectedImageIndex = 18;
            treeNode15.Text = "remodeling ideas";
            treeNode16.ImageIndex = 8;
            treeNode16.Name = "";
            treeNode16.SelectedImageIndex = 8;
            treeNode16.Text = "Desktop";
            this.expFolders.SelectedNode = treeNode16;
            this.expFolders.ShowRootLines = false;
            this.expFolders.Size = new System.Drawing.Size(394, 197);
            this.expFolders.TabIndex = 32;
            // 
            // lstFolders
            // 
            this.lstFolders.AllowDrop = true;
            this.lstFolders.BackColor = System.Drawing.SystemColors.ControlDark;
            this.lstFolders.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstFolders.FullRowSelect = true;
            this.lstFolders.HideSelection = false;
            this.lstFolders.Location = new System.Drawing.Point(41, 21);
            this.lstFolders.Name = "lstFolders";
            this.lstFolders.SelectedIndex = -1;
            this.lstFolders.ShowFullPath = true;
            this.lstFolders.ShowItemToolTips = true;
            this.lstFolders.Size = new System.Drawing.Size(657, 197);
            this.lstFolders.TabIndex = 31;
            this.lstFolders.SelectedIndexChanged += new WinFormControls.FileListView.SelectedIndexChangedEventHandler(this.lstFolders_SelectedIndexChanged);
            // 
            // panel6
            // 
            this.panel6.Controls.Add(this.btnRemoveFolder);
            this.panel6.Controls.Add(this.btnAddFolder);
            this.panel6.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel6.Location = new System.Drawing.Point(0, 21);
            this.panel6.Name = "panel6";
            this.panel6.Size = new System.Drawing.Size(41, 197);
            this.panel6.TabIndex = 32;
            // 
            // btnRemoveFolder
            // 
            this.btnRemoveFolder.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.btnRemoveFolder.AutoSize = true;
            this.btnRemoveFolder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRemoveFolder.Location = new System.Drawing.Point(6, 136);
            this.btnRemoveFolder.Name = "btnRemoveFolder";
            this.btnRemoveFolder.Size = new System.Drawing.Size(31, 24);
            this.btnRemoveFolder.TabIndex = 34;
            this.btnRemoveFolder.Text = "<<";
            this.btnRemoveFolder.UseVisualStyleBackColor = true;
            this.btnRemoveFolder.Click += new System.EventHandler(this.btnRemoveFolder_Click);
            // 
            // btnAddFolder
            // 
            this.btnAddFolder.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.btnAddFolder.AutoSize = true;
            this.btnAddFolder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnAddFolder.Location = new System.Drawing.Point(6, 6);
            this.btnAddFolder.Name = "btnAddFolder";
            this.btnAddFolder.Size = new System.Drawing.Size(31, 24);
            this.btnAddFolder.TabIndex = 33;
            this.btnAddFolder.Text = ">>";
            this.btnAddFolder.UseVisualStyleBackColor = true;
            this.btnAddFolder.Click += new System.EventHandler(this.btnAddFolder_Click);
            // 
            // lblSelectedFolders
            // 
            this.lblSelectedFolders.AutoSize = true;
            this.lblSelectedFolders.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblSelectedFolders.Location = new System.Drawing.Point(0, 0);
            this.lblSelectedFolders.Name = "lblSelectedFolders";
            this.lblSelectedFolders.Padding = new System.Windows.Forms.Padding(0, 6, 0, 0);
            this.lblSelectedFolders.Size = new System.Drawing.Size(173, 21);
            this.lblSelectedFolders.TabIndex = 33;
            this.lblSelectedFolders.Text = "Selected Folders for Encryption:";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoScroll = true;
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel3, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.chkCompressDestination, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel2, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.chkKeepMonthly, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.chkEncryptSource, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.chkRemoveSource, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.panel3, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.panel4, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.panel5, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel1, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel2, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.chkRecurse, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.chkCompressSingleZip, 1, 2);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 6;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(1097, 348);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // flowLayoutPanel3
            // 
            this.flowLayoutPanel3.Controls.Add(this.label6);
            this.flowLayoutPanel3.Controls.Add(this.txtEncryptionKey);
            this.flowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel3.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.flowLayoutPanel3.Location = new System.Drawing.Point(544, 3);
            this.flowLayoutPanel3.Name = "flowLayoutPanel3";
            this.flowLayoutPanel3.Size = new System.Drawing.Size(550, 51);
            this.flowLayoutPanel3.TabIndex = 34;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(3, 0);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(120, 15);
            this.label6.TabIndex = 0;
            this.label6.Text = "Encryption Password:";
            // 
            // txtEncryptionKey
            // 
            this.txtEncryptionKey.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "EncryptionKey", true));
            this.txtEncryptionKey.Location = new System.Drawing.Point(3, 18);
            this.txtEncryptionKey.Name = "txtEncryptionKey";
            this.txtEncryptionKey.Size = new System.Drawing.Size(155, 23);
            this.txtEncryptionKey.TabIndex = 2;
            this.txtEncryptionKey.UseSystemPasswordChar = true;
            this.txtEncryptionKey.Validating += new System.ComponentModel.CancelEventHandler(this.txtEncryptionKey_Validating);
            // 
            // bindingSource1
            // 
            this.bindingSource1.AllowNew = true;
            this.bindingSource1.DataSource = typeof(AutomationEntry);
            // 
            // chkCompressDestination
            // 
            this.chkCompressDestination.AutoSize = true;
            this.chkCompressDestination.Checked = true;
            this.chkCompressDestination.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkCompressDestination.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "CompressFiles", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.chkCompressDestination.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkCompressDestination.Location = new System.Drawing.Point(270, 60);
            this.chkCompressDestination.Name = "chkCompressDestination";
            this.chkCompressDestination.Size = new System.Drawing.Size(268, 22);
            this.chkCompressDestination.TabIndex = 17;
            this.chkCompressDestination.Text = "Compress destination files before encrypting.";
            this.chkCompressDestination.UseVisualStyleBackColor = true;
            this.chkCompressDestination.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel1.SetColumnSpan(this.tableLayoutPanel2, 2);
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.Controls.Add(this.txtDestinationFolder, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.label3, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.btnBrowseDestination, 1, 1);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 2;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.Size = new System.Drawing.Size(535, 51);
            this.tableLayoutPanel2.TabIndex = 34;
            // 
            // txtDestinationFolder
            // 
            this.txtDestinationFolder.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "DestinationFolder", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.txtDestinationFolder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtDestinationFolder.Location = new System.Drawing.Point(3, 20);
            this.txtDestinationFolder.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.txtDestinationFolder.Name = "txtDestinationFolder";
            this.txtDestinationFolder.Size = new System.Drawing.Size(488, 23);
            this.txtDestinationFolder.TabIndex = 13;
            this.txtDestinationFolder.TextChanged += new System.EventHandler(this.txtDestinationFolder_TextChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Dock = System.Windows.Forms.DockStyle.Top;
            this.label3.Location = new System.Drawing.Point(3, 0);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(488, 15);
            this.label3.TabIndex = 1;
            this.label3.Text = "Destination Folder:";
            // 
            // btnBrowseDestination
            // 
            this.btnBrowseDestination.Dock = System.Windows.Forms.DockStyle.Top;
            this.btnBrowseDestination.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseDestination.Image")));
            this.btnBrowseDestination.Location = new System.Drawing.Point(497, 18);
            this.btnBrowseDestination.Name = "btnBrowseDestination";
            this.btnBrowseDestination.Size = new System.Drawing.Size(35, 27);
            this.btnBrowseDestination.TabIndex = 14;
            this.btnBrowseDestination.UseVisualStyleBackColor = true;
            this.btnBrowseDestination.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // chkKeepMonthly
            // 
            this.chkKeepMonthly.AutoSize = true;
            this.chkKeepMonthly.Checked = true;
            this.chkKeepMonthly.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkKeepMonthly.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "KeepMonthlyFiles", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.chkKeepMonthly.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkKeepMonthly.Location = new System.Drawing.Point(544, 60);
            this.chkKeepMonthly.Name = "chkKeepMonthly";
            this.chkKeepMonthly.Size = new System.Drawing.Size(550, 22);
            this.chkKeepMonthly.TabIndex = 24;
            this.chkKeepMonthly.Text = "Keep encrypted monthly file.";
            this.chkKeepMonthly.UseVisualStyleBackColor = true;
            this.chkKeepMonthly.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // chkEncryptSource
            // 
            this.chkEncryptSource.AutoSize = true;
            this.chkEncryptSource.Checked = true;
            this.chkEncryptSource.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkEncryptSource.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "EncryptSourceFiles", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.chkEncryptSource.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkEncryptSource.Location = new System.Drawing.Point(3, 60);
            this.chkEncryptSource.Name = "chkEncryptSource";
            this.chkEncryptSource.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.chkEncryptSource.Size = new System.Drawing.Size(261, 22);
            this.chkEncryptSource.TabIndex = 16;
            this.chkEncryptSource.Text = "Encrypt source/original files.";
            this.chkEncryptSource.UseVisualStyleBackColor = true;
            this.chkEncryptSource.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // chkRemoveSource
            // 
            this.chkRemoveSource.AutoSize = true;
            this.chkRemoveSource.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "RemoveSourceFiles", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.chkRemoveSource.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkRemoveSource.Location = new System.Drawing.Point(3, 88);
            this.chkRemoveSource.Name = "chkRemoveSource";
            this.chkRemoveSource.Size = new System.Drawing.Size(261, 30);
            this.chkRemoveSource.TabIndex = 31;
            this.chkRemoveSource.Text = "Delete original file after encrypting.";
            this.chkRemoveSource.UseVisualStyleBackColor = true;
            this.chkRemoveSource.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.label7);
            this.panel3.Controls.Add(this.txtIncludeFilePatterns);
            this.panel3.Controls.Add(this.label10);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 146);
            this.panel3.Margin = new System.Windows.Forms.Padding(0);
            this.panel3.Name = "panel3";
            this.panel3.Padding = new System.Windows.Forms.Padding(6);
            this.panel3.Size = new System.Drawing.Size(267, 125);
            this.panel3.TabIndex = 4;
            // 
            // label7
            // 
            this.label7.Dock = System.Windows.Forms.DockStyle.Top;
            this.label7.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label7.Location = new System.Drawing.Point(6, 94);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(255, 36);
            this.label7.TabIndex = 20;
            this.label7.Text = "If left blank, then ALL files will be included in the process.";
            // 
            // txtIncludeFilePatterns
            // 
            this.txtIncludeFilePatterns.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "FilePatterns_Include", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.txtIncludeFilePatterns.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtIncludeFilePatterns.Location = new System.Drawing.Point(6, 71);
            this.txtIncludeFilePatterns.Name = "txtIncludeFilePatterns";
            this.txtIncludeFilePatterns.Size = new System.Drawing.Size(255, 23);
            this.txtIncludeFilePatterns.TabIndex = 19;
            // 
            // label10
            // 
            this.label10.Dock = System.Windows.Forms.DockStyle.Top;
            this.label10.Location = new System.Drawing.Point(6, 6);
            this.label10.Margin = new System.Windows.Forms.Padding(3, 23, 3, 0);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(255, 65);
            this.label10.TabIndex = 18;
            this.label10.Text = "File Patterns to Include (comma-delimited list e.g. \"*.zip,*.mdb\"):";
            this.label10.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.txtExcludeFilePatterns);
            this.panel4.Controls.Add(this.label11);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(267, 146);
            this.panel4.Margin = new System.Windows.Forms.Padding(0);
            this.panel4.Name = "panel4";
            this.panel4.Padding = new System.Windows.Forms.Padding(6);
            this.panel4.Size = new System.Drawing.Size(274, 125);
            this.panel4.TabIndex = 4;
            // 
            // txtExcludeFilePatterns
            // 
            this.txtExcludeFilePatterns.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "FilePatterns_Exclude", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.txtExcludeFilePatterns.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtExcludeFilePatterns.Location = new System.Drawing.Point(6, 71);
            this.txtExcludeFilePatterns.Name = "txtExcludeFilePatterns";
            this.txtExcludeFilePatterns.Size = new System.Drawing.Size(262, 23);
            this.txtExcludeFilePatterns.TabIndex = 21;
            // 
            // label11
            // 
            this.label11.Dock = System.Windows.Forms.DockStyle.Top;
            this.label11.Location = new System.Drawing.Point(6, 6);
            this.label11.Margin = new System.Windows.Forms.Padding(3, 12, 3, 0);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(262, 65);
            this.label11.TabIndex = 20;
            this.label11.Text = "File Patterns to Exclude (comma-delimited list e.g. \"*.aspx,*.exe\"):";
            this.label11.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.txtCopyOnlyFilePatterns);
            this.panel5.Controls.Add(this.label4);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel5.Location = new System.Drawing.Point(541, 146);
            this.panel5.Margin = new System.Windows.Forms.Padding(0);
            this.panel5.Name = "panel5";
            this.panel5.Padding = new System.Windows.Forms.Padding(6);
            this.panel5.Size = new System.Drawing.Size(556, 125);
            this.panel5.TabIndex = 4;
            // 
            // txtCopyOnlyFilePatterns
            // 
            this.txtCopyOnlyFilePatterns.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "FilePatterns_CopyOnly", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.txtCopyOnlyFilePatterns.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtCopyOnlyFilePatterns.Location = new System.Drawing.Point(6, 71);
            this.txtCopyOnlyFilePatterns.Name = "txtCopyOnlyFilePatterns";
            this.txtCopyOnlyFilePatterns.Size = new System.Drawing.Size(544, 23);
            this.txtCopyOnlyFilePatterns.TabIndex = 23;
            // 
            // label4
            // 
            this.label4.Dock = System.Windows.Forms.DockStyle.Top;
            this.label4.Location = new System.Drawing.Point(6, 6);
            this.label4.Margin = new System.Windows.Forms.Padding(3, 12, 3, 0);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(544, 65);
            this.label4.TabIndex = 22;
            this.label4.Text = "File Patterns to copy (or move depending on the above \"Remove Original\" checkbox) WITHOUT encrypting (comma-delimited list e.g. \"*.enc,*.sha\"):";
            this.label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // flowLayoutPanel1
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.flowLayoutPanel1, 3);
            this.flowLayoutPanel1.Controls.Add(this.chkFTP);
            this.flowLayoutPanel1.Controls.Add(this.cmbFTPSites);
            this.flowLayoutPanel1.Controls.Add(this.btnFTPSites);
            this.flowLayoutPanel1.Controls.Add(this.label5);
            this.flowLayoutPanel1.Controls.Add(this.txtFtpFolder);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(3, 274);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Padding = new System.Windows.Forms.Padding(5);
            this.flowLayoutPanel1.Size = new System.Drawing.Size(746, 35);
            this.flowLayoutPanel1.TabIndex = 33;
            // 
            // chkFTP
            // 
            this.chkFTP.AutoSize = true;
            this.chkFTP.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "FtpFiles", true));
            this.chkFTP.Location = new System.Drawing.Point(8, 10);
            this.chkFTP.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
            this.chkFTP.Name = "chkFTP";
            this.chkFTP.Size = new System.Drawing.Size(87, 19);
            this.chkFTP.TabIndex = 29;
            this.chkFTP.Text = "FTP files to:";
            this.chkFTP.UseVisualStyleBackColor = true;
            this.chkFTP.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // cmbFTPSites
            // 
            this.cmbFTPSites.DisplayMember = "ID";
            this.cmbFTPSites.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFTPSites.Enabled = false;
            this.cmbFTPSites.FormattingEnabled = true;
            this.cmbFTPSites.Location = new System.Drawing.Point(101, 8);
            this.cmbFTPSites.Name = "cmbFTPSites";
            this.cmbFTPSites.Size = new System.Drawing.Size(215, 23);
            this.cmbFTPSites.TabIndex = 30;
            this.cmbFTPSites.ValueMember = "ID";
            this.cmbFTPSites.SelectedIndexChanged += new System.EventHandler(this.cmbFTPSites_SelectedIndexChanged);
            // 
            // btnFTPSites
            // 
            this.btnFTPSites.Enabled = false;
            this.btnFTPSites.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnFTPSites.Location = new System.Drawing.Point(322, 8);
            this.btnFTPSites.Name = "btnFTPSites";
            this.btnFTPSites.Size = new System.Drawing.Size(68, 23);
            this.btnFTPSites.TabIndex = 31;
            this.btnFTPSites.Text = "add/edit";
            this.btnFTPSites.UseVisualStyleBackColor = true;
            this.btnFTPSites.Click += new System.EventHandler(this.btnFTPSites_Click);
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(396, 10);
            this.label5.Margin = new System.Windows.Forms.Padding(3, 5, 3, 0);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(71, 15);
            this.label5.TabIndex = 33;
            this.label5.Text = "Root Folder:";
            // 
            // txtFtpFolder
            // 
            this.txtFtpFolder.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "FtpFolder", true));
            this.txtFtpFolder.Enabled = false;
            this.txtFtpFolder.Location = new System.Drawing.Point(473, 8);
            this.txtFtpFolder.Name = "txtFtpFolder";
            this.txtFtpFolder.Size = new System.Drawing.Size(256, 23);
            this.txtFtpFolder.TabIndex = 32;
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.Controls.Add(this.label15);
            this.flowLayoutPanel2.Controls.Add(this.txtEncryptedVersionsToKeep);
            this.flowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowLayoutPanel2.Location = new System.Drawing.Point(544, 88);
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size(550, 30);
            this.flowLayoutPanel2.TabIndex = 35;
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(3, 5);
            this.label15.Margin = new System.Windows.Forms.Padding(3, 5, 3, 0);
            this.label15.Name = "label15";
            this.label15.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.label15.Size = new System.Drawing.Size(153, 18);
            this.label15.TabIndex = 25;
            this.label15.Text = "Encrypted Versions to Keep:";
            // 
            // txtEncryptedVersionsToKeep
            // 
            this.txtEncryptedVersionsToKeep.AllowNegative = false;
            this.txtEncryptedVersionsToKeep.AllowZero = false;
            this.txtEncryptedVersionsToKeep.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.bindingSource1, "VersionsToKeep", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged, "3", "N0"));
            this.txtEncryptedVersionsToKeep.Location = new System.Drawing.Point(162, 3);
            this.txtEncryptedVersionsToKeep.Name = "txtEncryptedVersionsToKeep";
            this.txtEncryptedVersionsToKeep.Size = new System.Drawing.Size(52, 23);
            this.txtEncryptedVersionsToKeep.TabIndex = 27;
            this.txtEncryptedVersionsToKeep.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.txtEncryptedVersionsToKeep.TextChanged += new System.EventHandler(this.txtEncryptedVersionsToKeep_TextChanged);
            // 
            // chkRecurse
            // 
            this.chkRecurse.AutoSize = true;
            this.chkRecurse.Checked = true;
            this.chkRecurse.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkRecurse.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "RecurseSubdirectories", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.chkRecurse.Location = new System.Drawing.Point(3, 124);
            this.chkRecurse.Name = "chkRecurse";
            this.chkRecurse.Size = new System.Drawing.Size(147, 19);
            this.chkRecurse.TabIndex = 15;
            this.chkRecurse.Text = "Recurse subdirectories.";
            this.chkRecurse.UseVisualStyleBackColor = true;
            this.chkRecurse.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // chkCompressSingleZip
            // 
            this.chkCompressSingleZip.AutoSize = true;
            this.chkCompressSingleZip.DataBindings.Add(new System.Windows.Forms.Binding("Checked", this.bindingSource1, "CompressSingleZip", true));
            this.chkCompressSingleZip.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkCompressSingleZip.Location = new System.Drawing.Point(270, 88);
            this.chkCompressSingleZip.Name = "chkCompressSingleZip";
            this.chkCompressSingleZip.Size = new System.Drawing.Size(268, 30);
            this.chkCompressSingleZip.TabIndex = 36;
            this.chkCompressSingleZip.Text = "Compress ALL matching files into a single zip.";
            this.chkCompressSingleZip.UseVisualStyleBackColor = true;
            this.chkCompressSingleZip.CheckedChanged += new System.EventHandler(this.CheckBoxOption_CheckedChanged);
            // 
            // ttDestination
            // 
            this.ttDestination.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.ttDestination.ToolTipTitle = "Destination Folder";
            // 
            // ttEncryptSource
            // 
            this.ttEncryptSource.ToolTipTitle = "Encrypt Source/Original Files";
            // 
            // toolStrip1
            // 
            this.toolStrip1.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSchedule,
            this.toolStripSeparator1,
            this.toolStripSaveAndExit,
            this.toolStripSeparator2,
            this.toolStripCancelAndClose});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(1101, 25);
            this.toolStrip1.TabIndex = 34;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // toolStripSchedule
            // 
            this.toolStripSchedule.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripSchedule.Image = ((System.Drawing.Image)(resources.GetObject("toolStripSchedule.Image")));
            this.toolStripSchedule.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripSchedule.Name = "toolStripSchedule";
            this.toolStripSchedule.Size = new System.Drawing.Size(67, 22);
            this.toolStripSchedule.Text = "Schedule";
            this.toolStripSchedule.Click += new System.EventHandler(this.toolStripSchedule_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripSaveAndExit
            // 
            this.toolStripSaveAndExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripSaveAndExit.ForeColor = System.Drawing.Color.Blue;
            this.toolStripSaveAndExit.Image = ((System.Drawing.Image)(resources.GetObject("toolStripSaveAndExit.Image")));
            this.toolStripSaveAndExit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripSaveAndExit.Name = "toolStripSaveAndExit";
            this.toolStripSaveAndExit.Size = new System.Drawing.Size(82, 22);
            this.toolStripSaveAndExit.Text = "Save && Exit";
            this.toolStripSaveAndExit.ToolTipText = "Save & Exit";
            this.toolStripSaveAndExit.Click += new System.EventHandler(this.toolStripSaveAndExit_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // toolStripCancelAndClose
            // 
            this.toolStripCancelAndClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolStripCancelAndClose.ForeColor = System.Drawing.Color.Red;
            this.toolStripCancelAndClose.Image = ((System.Drawing.Image)(resources.GetObject("toolStripCancelAndClose.Image")));
            this.toolStripCancelAndClose.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripCancelAndClose.Name = "toolStripCancelAndClose";
            this.toolStripCancelAndClose.Size = new System.Drawing.Size(104, 22);
            this.toolStripCancelAndClose.Text = "Cancel && Close";
            this.toolStripCancelAndClose.Click += new System.EventHandler(this.toolStripCancelAndClose_Click);
            // 
            // txtLogPath
            // 
            this.txtLogPath.Dock = System.Windows.Forms.DockStyle.Top;
            this.txtLogPath.Enabled = false;
            this.txtLogPath.Location = new System.Drawing.Point(20, 78);
            this.txtLogPath.Margin = new System.Windows.Forms.Padding(20, 5, 3, 3);
            this.txtLogPath.Name = "txtLogPath";
            this.txtLogPath.Size = new System.Drawing.Size(525, 23);
            this.txtLogPath.TabIndex = 16;
            // 
            // btnBrowseLogPath
            // 
            this.btnBrowseLogPath.Enabled = false;
            this.btnBrowseLogPath.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseLogPath.Image")));
            this.btnBrowseLogPath.Location = new System.Drawing.Point(551, 76);
            this.btnBrowseLogPath.Name = "btnBrowseLogPath";
            this.btnBrowseLogPath.Size = new System.Drawing.Size(35, 27);
            this.btnBrowseLogPath.TabIndex = 17;
            this.btnBrowseLogPath.UseVisualStyleBackColor = true;
            this.btnBrowseLogPath.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // pnlTop
            // 
            this.pnlTop.AutoScroll = true;
            this.pnlTop.ColumnCount = 2;
            this.pnlTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.pnlTop.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.pnlTop.Controls.Add(this.btnBrowseLogPath, 1, 3);
            this.pnlTop.Controls.Add(this.txtLogPath, 0, 3);
            this.pnlTop.Controls.Add(this.radEventLog, 0, 1);
            this.pnlTop.Controls.Add(this.label1, 0, 0);
            this.pnlTop.Controls.Add(this.radLogFile, 0, 2);
            this.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlTop.Location = new System.Drawing.Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.RowCount = 4;
            this.pnlTop.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.pnlTop.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.pnlTop.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.pnlTop.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.pnlTop.Size = new System.Drawing.Size(1097, 129);
            this.pnlTop.TabIndex = 21;
            // 
            // radEventLog
            // 
            this.radEventLog.AutoSize = true;
            this.radEventLog.Checked = true;
            this.pnlTop.SetColumnSpan(this.radEventLog, 2);
            this.radEventLog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radEventLog.Location = new System.Drawing.Point(3, 26);
            this.radEventLog.Name = "radEventLog";
            this.radEventLog.Size = new System.Drawing.Size(1091, 19);
            this.radEventLog.TabIndex = 20;
            this.radEventLog.TabStop = true;
            this.radEventLog.Text = "Log Messages to the Application Event Log";
            this.radEventLog.UseVisualStyleBackColor = true;
            this.radEventLog.CheckedChanged += new System.EventHandler(this.radLogging_CheckedChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.pnlTop.SetColumnSpan(this.label1, 2);
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(3, 0);
            this.label1.Name = "label1";
            this.label1.Padding = new System.Windows.Forms.Padding(5);
            this.label1.Size = new System.Drawing.Size(1091, 23);
            this.label1.TabIndex = 19;
            this.label1.Text = "Note:  These settings are machine-specific, and NOT user-specific.  These settings are viewable and editable by all users on this computer.";
            // 
            // radLogFile
            // 
            this.radLogFile.AutoSize = true;
            this.pnlTop.SetColumnSpan(this.radLogFile, 2);
            this.radLogFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.radLogFile.Location = new System.Drawing.Point(3, 51);
            this.radLogFile.Name = "radLogFile";
            this.radLogFile.Size = new System.Drawing.Size(1091, 19);
            this.radLogFile.TabIndex = 21;
            this.radLogFile.Text = "Log messages to a log file located in the folder:";
            this.radLogFile.UseVisualStyleBackColor = true;
            this.radLogFile.CheckedChanged += new System.EventHandler(this.radLogging_CheckedChanged);
            // 
            // splitContainer1
            // 
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(0, 25);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.pnlTop);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainerMain);
            this.splitContainer1.Size = new System.Drawing.Size(1101, 716);
            this.splitContainer1.SplitterDistance = 133;
            this.splitContainer1.TabIndex = 35;
            // 
            // frmAutomation
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1101, 741);
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.toolStrip1);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(952, 653);
            this.Name = "frmAutomation";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Automated Encryption";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmAutomation_FormClosing);
            this.Load += new System.EventHandler(this.frmAutomation_Load);
            this.splitContainerMain.Panel1.ResumeLayout(false);
            this.splitContainerMain.Panel2.ResumeLayout(false);
            this.splitContainerMain.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).EndInit();
            this.splitContainerMain.ResumeLayout(false);
            this.splitContainerTop.Panel1.ResumeLayout(false);
            this.splitContainerTop.Panel1.PerformLayout();
            this.splitContainerTop.Panel2.ResumeLayout(false);
            this.splitContainerTop.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTop)).EndInit();
            this.splitContainerTop.ResumeLayout(false);
            this.panel6.ResumeLayout(false);
            this.panel6.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.flowLayoutPanel3.ResumeLayout(false);
            this.flowLayoutPanel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.flowLayoutPanel2.ResumeLayout(false);
            this.flowLayoutPanel2.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.SplitContainer splitContainerMain;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.TextBox txtCopyOnlyFilePatterns;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.TextBox txtIncludeFilePatterns;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.CheckBox chkKeepMonthly;
        private System.Windows.Forms.CheckBox chkCompressDestination;
        private System.Windows.Forms.CheckBox chkEncryptSource;
        private System.Windows.Forms.CheckBox chkRecurse;
        private System.Windows.Forms.Button btnRemoveFolder;
        private System.Windows.Forms.Button btnAddFolder;
        private System.Windows.Forms.ToolTip ttDestination;
        private System.Windows.Forms.ToolTip ttEncryptSource;
        private WinFormControls.FileListView lstFolders;
        private System.Windows.Forms.SplitContainer splitContainerTop;
        private WinFormControls.ExpTree expFolders;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Label lblSelectedFolders;
        private System.Windows.Forms.BindingSource bindingSource1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton toolStripSaveAndExit;
        private System.Windows.Forms.ToolStripButton toolStripCancelAndClose;
        private System.Windows.Forms.TextBox txtLogPath;
        internal System.Windows.Forms.Button btnBrowseLogPath;
        private System.Windows.Forms.ToolStripButton toolStripSchedule;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.TextBox txtExcludeFilePatterns;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtFtpFolder;
        private System.Windows.Forms.Button btnFTPSites;
        private System.Windows.Forms.ComboBox cmbFTPSites;
        private System.Windows.Forms.CheckBox chkFTP;
        private System.Windows.Forms.CheckBox chkRemoveSource;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.MaskedTextBox txtEncryptionKey;
        private System.Windows.Forms.TableLayoutPanel pnlTop;
        private System.Windows.Forms.RadioButton radEventLog;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.RadioButton radLogFile;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.TextBox txtDestinationFolder;
        private System.Windows.Forms.Label label3;
        internal System.Windows.Forms.Button btnBrowseDestination;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel3;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private System.Windows.Forms.Label label15;
        private WinFormControls.txtNumericInput txtEncryptedVersionsToKeep;
        private System.Windows.Forms.CheckBox chkCompressSingleZip;
        private System.Windows.Forms.SplitContainer splitContainer1;
    }
}
