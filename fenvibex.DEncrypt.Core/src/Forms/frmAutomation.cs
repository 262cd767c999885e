/*
 * Edits the machine-wide automation settings held in EncryptionApp.AutomationSettings: the folders
 * to encrypt, each with its own AutomationEntry of options, plus the logging choice and the FTP
 * site list. bindList rebuilds the folder list from the Entries keys and points bindingSource1 at
 * the Entries values, and selecting a folder moves bindingSource1.Position to that same index, so
 * the list order and the values order must stay aligned. checkOptions runs after most edits to
 * enable dependent controls and enforce option rules. Save validates, commits and persists; Cancel
 * and a confirmed user close reload the settings from storage to discard edits, and the Schedule
 * button manages a Windows scheduled task.
 */
using fenvibex.DataTools;
using fenvibex.TaskScheduler;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using WinFormControls;
using WinFormControls.ExpTreeLib;
using System.IO;

namespace fenvibex.DEncrypt.Core.Forms
{
    public partial class frmAutomation : Form
    {
        #region Constructor

        /// <summary>
        /// Class Constructor
        /// </summary>
        public frmAutomation()
        {
            // Only builds the controls; folder and settings data are loaded later by the Load
            // event.
            InitializeComponent();
        }

        #endregion

        #region Private Members

        /// <summary>
        /// The Selected Entry in the Binding Source
        /// </summary>
        private AutomationEntry SelectedEntry
        {
            get
            {
                // Returns null whenever no folder is selected, even though bindingSource1 always
                // has a current item (a placeholder entry when Entries is empty), so callers can
                // treat null as "nothing to edit".
                if (bindingSource1.Current != null && lstFolders.SelectedItem != null)
                    return (AutomationEntry)bindingSource1.Current;

                return null;
            }
        }

        #endregion

        #region Form Events

        /// <summary>
        /// Form Load Event
        /// </summary>
        private void frmAutomation_Load(object sender, EventArgs e)
        {
            bindList();
            // The log path binds straight to the settings object rather than through
            // bindingSource1, because it is one value for the whole machine, not one per folder.
            this.txtLogPath.DataBindings.Add("Text", EncryptionApp.AutomationSettings, "LogPath", false, DataSourceUpdateMode.OnPropertyChanged);
            // Setting Checked raises radLogging_CheckedChanged, which writes UseEventLog back and
            // enables the log path controls; e.g. UseEventLog false leaves radLogFile checked and
            // the path box enabled.
            this.radEventLog.Checked = EncryptionApp.AutomationSettings.UseEventLog;
            this.radLogFile.Checked = !radEventLog.Checked;

            this.ttDestination.SetToolTip(this.txtDestinationFolder, "The destination folder where the files are saved.  If no destination folder is selected, " +
                "then the operation is performed in-place.");
            this.ttEncryptSource.SetToolTip(this.chkEncryptSource, "If checked, then the source, or original, file is left as an encrypted file.  If false, then only the destination file is encrypted.");
        }

        /// <summary>
        /// Re-evaluates which options apply to the selected folder's entry and corrects values that
        /// are not allowed; it is called from bindList and from the text, checkbox and versions
        /// handlers.
        /// </summary>
        private void checkOptions()
        {
            if (SelectedEntry == null) // the form may be NOT bound at this point!
                return;
            // Example: the selected folder is C:\Data and the destination is blank or exactly
            // "C:\Data", so the work is done in place. The comparison is an exact string match, so
            // "C:\Data\" or a different letter case counts as a separate destination.
            bool isInPlace = (string.IsNullOrEmpty(txtDestinationFolder.Text) || txtDestinationFolder.Text == this.lstFolders.SelectedItem.Path);
            this.chkEncryptSource.Enabled = !isInPlace;
            // With no separate destination, encrypting the source cannot be turned off, so both
            // the entry and the checkbox are forced to true.
            if (!this.chkEncryptSource.Enabled)
            {
                SelectedEntry.EncryptSourceFiles = true;
                this.chkEncryptSource.Checked = true;

            }
            // A single zip is only offered while compression of the destination files is on.
            this.chkCompressSingleZip.Enabled = this.chkCompressDestination.Checked;
            // Copy-only patterns need a separate destination, so they are disabled for in-place
            // work.
            this.txtCopyOnlyFilePatterns.Enabled = !isInPlace;

            
            this.cmbFTPSites.Enabled = this.chkFTP.Checked;
            this.btnFTPSites.Enabled = this.chkFTP.Checked;
            this.txtFtpFolder.Enabled = this.chkFTP.Checked;

            // Zero versions is only accepted when files are also sent to an FTP site; otherwise
            // the value is reset to 1 and saved at once. ResetBindings pushes the 1 back into the
            // text box, whose TextChanged re-enters checkOptions, but the value is no longer 0, so
            // it does not repeat.
            if (SelectedEntry.VersionsToKeep == 0)
            {
                if (!SelectedEntry.FtpFiles || SelectedEntry.FtpSite == null)
                {
                    MessageBox.Show(this, "If you aren't sending the encrypted files to a FTP site, you must keep at least one version.", "Number of versions to keep",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    SelectedEntry.VersionsToKeep = 1;
                    this.Save();
                    this.bindingSource1.ResetBindings(false);

                }
            }
        }


        #endregion

        /// <summary>
        /// Runs when focus leaves the password box and again from ValidateChildren in Save;
        /// cancelling keeps focus there and makes Save return false.
        /// </summary>
        private void txtEncryptionKey_Validating(object sender, CancelEventArgs e)
        {
            if (string.IsNullOrWhiteSpace(this.txtEncryptionKey.Text))
            {
                e.Cancel = true;
                MessageBox.Show(this, "You must enter an Encryption Password." + Environment.NewLine + Environment.NewLine + @"You will be prompted for the Encryption Password when you decrypt the file(s).", "Encryption Password Required",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                this.txtEncryptionKey.Focus();
            }
        }

        private void frmAutomation_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing)
            {
                // Answering No cancels the close; Yes replaces the in-memory settings with a fresh
                // load, dropping every unsaved edit.
                e.Cancel = (DialogResult.No == System.Windows.Forms.MessageBox.Show(this, "Do you wish to close the Settings without saving any changes you have made?", "Cancel Changes", MessageBoxButtons.YesNo, MessageBoxIcon.Question));
                if (!e.Cancel)
                    EncryptionApp.AutomationSettings = AutomationSettings.Load(); // discard changes but don't cancel
            }
        }

        private void txtDestinationFolder_TextChanged(object sender, EventArgs e)
        {
            checkOptions();
        }

        /// <summary>
        /// Shared by every option checkbox, so the general checks run first and only the FTP box
        /// gets extra handling.
        /// </summary>
        private void CheckBoxOption_CheckedChanged(object sender, EventArgs e)
        {
            checkOptions();
            if (sender == chkFTP)
            {
                if (chkFTP.Checked)
                {
                    // Turning FTP on with no sites defined opens the site editor; otherwise the
                    // first site is preselected if none is, and it is given to the entry only when
                    // the entry has no site yet.
                    if (EncryptionApp.AutomationSettings.FTPSites.Count == 0)
                        this.btnFTPSites_Click(this.btnFTPSites, EventArgs.Empty);
                    else if (cmbFTPSites.SelectedIndex == -1 && cmbFTPSites.Items.Count > 0)
                        cmbFTPSites.SelectedIndex = 0;
                    // Runs after the editor closes too, so a site just created there can be
                    // assigned immediately.
                    if (this.SelectedEntry != null && this.SelectedEntry.FtpSite == null && this.cmbFTPSites.SelectedItem != null)
                        this.SelectedEntry.FtpSite = (FtpSite)this.cmbFTPSites.SelectedItem;
                }
                else
                    this.txtEncryptedVersionsToKeep_TextChanged(this.txtEncryptedVersionsToKeep, EventArgs.Empty);
            }
        }

        private void txtEncryptedVersionsToKeep_TextChanged(object sender, EventArgs e)
        {
            checkOptions();
        }

        /// <summary>
        /// Keeps the "Selected Folders" label lined up with the left edge of the folder list after
        /// the splitter moves.
        /// </summary>
        private void splitContainerTop_SplitterMoved(object sender, SplitterEventArgs e)
        {
            lblSelectedFolders.Location = new Point(this.lstFolders.Location.X, this.lblSelectedFolders.Location.Y);
        }

        private void btnAddFolder_Click(object sender, EventArgs e)
        {
            if (this.expFolders.SelectedItem != null)
            {
                CShItem dir = this.expFolders.SelectedItem;
                // Entries is keyed by folder path, so adding a folder already in the list changes
                // nothing but still rebinds.
                if (EncryptionApp.AutomationSettings.Entries.ContainsKey(dir.Path) == false)
                {
                    EncryptionApp.AutomationSettings.Entries.Add(dir.Path, new AutomationEntry(ProcessType.Encrypt, expFolders.SelectedItem.Path));
                }
                // Selects the last position, which is expected to be the newly added folder; when
                // the folder was already present, the last folder in the list is selected instead.
                this.bindList(EncryptionApp.AutomationSettings.Entries.Count - 1);
            }
        }

        private void btnRemoveFolder_Click(object sender, EventArgs e)
        {
            // Removes every selected folder by its path key; the rebind then selects the first
            // remaining folder, if any.
            if (this.lstFolders.SelectedItems != null)
                foreach (CShItem dir in this.lstFolders.SelectedItems)
                    EncryptionApp.AutomationSettings.Entries.Remove(dir.Path);
            bindList();
        }

        private void lstFolders_SelectedIndexChanged(object sender, EventArgs e)
        {
            // With no folder selected the whole options panel is disabled, so no control edits the
            // placeholder entry.
            if (lstFolders.SelectedItem == null)
            {
                this.splitContainerMain.Panel2.Enabled = false;
                return;
            }

            // Works because bindList fills lstFolders from Entries.Keys and bindingSource1 from
            // Entries.Values, both enumerated in the same order.
            bindingSource1.Position = lstFolders.SelectedIndex;
            this.splitContainerMain.Panel2.Enabled = true;

            this.Invalidate();
        }

        private void toolStripSaveAndExit_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on the modal form closes it; a failed validation leaves the
            // form open.
            if (Save())
                this.DialogResult = DialogResult.OK;
        }

        private bool Save()
        {
            // ValidateChildren raises Validating on the child controls, including the password
            // check; EndEdit then commits pending bound edits into the current entry before the
            // settings are written.
            if (this.ValidateChildren())
            {
                this.bindingSource1.EndEdit();
                EncryptionApp.AutomationSettings.Save();
                return true;
            }
            return false;
        }

        private void toolStripCancelAndClose_Click(object sender, EventArgs e)
        {
            // Discards all edits by reloading the stored settings before closing with Cancel.
            EncryptionApp.AutomationSettings = AutomationSettings.Load(); //discard changes and restore
            this.DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Shared by both browse buttons; the sender decides the dialog title, the start folder and
        /// which text box receives the result.
        /// </summary>
        private void btnBrowse_Click(object sender, EventArgs e)
        {
            fenvibex.DataTools.FolderBrowser fb = new fenvibex.DataTools.FolderBrowser(this.Handle);
            // LocalApplicationData is the fallback start folder whenever the current text is not
            // an existing directory.
            string startFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
            if (sender == this.btnBrowseDestination)
            {
                fb.Title = "Selected the destination folder:";
                if (txtDestinationFolder.Text != null)

                    if (Directory.Exists(txtDestinationFolder.Text))
                        startFolder = this.txtDestinationFolder.Text;
            }
            else if (sender == this.btnBrowseLogPath)
            {
                fb.Title = "Select folder for the application log file:";
                if (txtLogPath.Text != null)

                    if (Directory.Exists(txtLogPath.Text))
                        startFolder = this.txtLogPath.Text;
            }

            string selectedFolder = fb.Browse(startFolder);
            // Only an existing, non-empty choice is written back; setting
            // txtDestinationFolder.Text also updates the binding and runs checkOptions through its
            // TextChanged handler.
            if (selectedFolder != null && selectedFolder.Length > 0 && Directory.Exists(selectedFolder))
            {
                if (sender == this.btnBrowseDestination)
                    this.txtDestinationFolder.Text = selectedFolder;
                else if (sender == this.btnBrowseLogPath)
                    this.txtLogPath.Text = selectedFolder;
            }
        }

        /// <summary>
        /// Creates, edits or deletes the Windows scheduled task named "Automated Encryption and
        /// Backup".
        /// </summary>
        private void toolStripSchedule_Click(object sender, EventArgs e)
        {
            fenvibex.TaskScheduler.ScheduledTasks tasks = new fenvibex.TaskScheduler.ScheduledTasks();

            WinFormControls.DialogResultEx rslt;
            fenvibex.TaskScheduler.Task task;

            // Records whether the task already existed; it skips the account setup and picks the
            // "updated" or "created" wording in the messages.
            bool exists = false;
            try
            {
                // The finally block restores the cursor even when opening or creating the task
                // throws; such an exception leaves this handler.
                this.Cursor = Cursors.WaitCursor;
                task = tasks.OpenTask("Automated Encryption and Backup");

                rslt = WinFormControls.DialogResultEx.Create;
                if (task == null)
                    task = tasks.CreateTask("Automated Encryption and Backup");
                else
                {
                    exists = true;
                    rslt = WinFormControls.MessageBoxEx.Show(this, "The scheduled task already exists, would you like to" + Environment.NewLine + "edit the settings or delete the scheduled task?", "Already Exists", MessageBoxButtonsEx.EditDeleteCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1);
                }
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }


            if (rslt == WinFormControls.DialogResultEx.Create)
            {
                // Defaults to OK so that an existing task goes straight to the schedule sheet
                // without asking for a password again.
                DialogResult rslt2 = DialogResult.OK;
                if (exists == false)
                {
                    // Fill in basics only for new task
                    task.ApplicationName = Application.ExecutablePath;
                    // The scheduled run starts this same executable with the /e switch from its
                    // startup folder.
                    task.Parameters = "/e";
                    task.Comment = "Automated Encryption and Backup using D-Encrypt";
                    task.WorkingDirectory = Application.StartupPath;
                    Font promptFont = new Font(this.Font.FontFamily, 10, FontStyle.Regular, GraphicsUnit.Point);
                    string pwd = string.Empty;
                    rslt2 = WinFormControls.InputBox.ShowDialog(ref pwd, this, WinFormControls.InputBox.InputType.Text,
                        "In order to create a Scheduled Task to automate the encryption and backup of selected files, you must enter your Windows " +
                        "logon password to ensure that the process has sufficient permissions. " + Environment.NewLine +
                        Environment.NewLine + "NOTE:  This is your Windows logon password." +
                        Environment.NewLine + Environment.NewLine + "BLANK PASSWORDS ARE NOT ALLOWED." + Environment.NewLine + Environment.NewLine +
                        "This is a Microsoft Winodws restriction.  If you do not specify a password when you log into your computer, you will need to set a " +
                        @"password for your user, """ + Environment.UserName + @""", before creating the scheduled task." + Environment.NewLine + "If your password is blank or you do not enter a password when logging into your computer, press Cancel below and contact a system administrator if you need assistance setting your password."
                        + Environment.NewLine + Environment.NewLine + "Please enter your Windows logon password:" ,
                        "Enter Windows Logon Password", promptFont, MessageBoxIcon.None, false);
                    // Any answer other than Cancel stores the current user name with the typed
                    // password, a three-hour run limit and idle priority; only an OK answer goes
                    // on to the schedule sheet.
                    if (rslt2 != DialogResult.Cancel)
                    {
                        task.SetAccountInformation(System.Environment.UserName, pwd);
                        task.MaxRunTime = TimeSpan.FromHours(3);
                        task.Priority = ProcessPriorityClass.Idle;
                    }
                }

                if (rslt2 == DialogResult.OK)
                {
                    // Returns true only when the schedule page is accepted; the task is saved only
                    // in that case.
                    if (task.DisplayPropertySheet(Task.PropPages.Schedule))
                    {
                        bool saveSuccess = true;
                        try
                        {
                            this.Cursor = Cursors.WaitCursor;
                            task.Save();
                        }
                        catch (Exception ex)
                        {
                            this.Cursor = Cursors.Default;
                            saveSuccess = false;
                            bool deleted = false;
                            string msg = "An error occurred when trying to create the scheduled task.";
                            // An "Access is denied" message is treated as a wrong logon password,
                            // and the partly created task is deleted; a failed delete is ignored
                            // here and reported through the "may still exist" text.
                            if (ex.Message.Contains(@"Access is denied"))
                            {
                                msg += Environment.NewLine + "It is likely that you have entered an incorrect Windows logon password.";
                                try
                                {
                                    deleted = tasks.DeleteTask(task.Name);
                                }
                                catch { }
                            }
                            if (!deleted)
                                msg += Environment.NewLine + "The task may still exist and may even still execute unless you remove it using the Control Panel.";
                            msg += Environment.NewLine + "You may want to contact a system administrator if you need further assistance." +
                                    Environment.NewLine + Environment.NewLine + "Error Message: " + ex.Message;
                            if (ex.InnerException != null)
                                msg += Environment.NewLine + "Additional Information: " + ex.InnerException.Message;

                            MessageBox.Show(this, msg, "Error Creating Task", MessageBoxButtons.OK, MessageBoxIcon.Error);

                        }
                        finally
                        {
                            this.Cursor = Cursors.Default;
                        }

                        if (saveSuccess)
                        {
                            // DateTime.MinValue as the next run time means the saved schedule has
                            // no run time, so a warning replaces the success message.
                            if (task.NextRunTime == DateTime.MinValue)
                                MessageBox.Show(this, "The task was " + (exists ? "updated" : "created") +
                                           " successfully, but is not scheduled to run at any time." +
                                           (exists == false ? Environment.NewLine + @"You may edit the schedule at any time by again selecting ""Schedule"" in the toolbar menu." : ""), (exists ? "Edit" : "Create") + " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                            else
                                MessageBox.Show(this, "Scheduled task was " + (exists ? "updated" : "created") + " successfully." +
                                           (exists == false ?  Environment.NewLine + @"You may edit the schedule at any time by again selecting ""Schedule"" in the toolbar menu." : ""), (exists ? "Edit" : "Create") + " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }
                    else
                        MessageBox.Show(this, "Scheduled task was not " + (exists ? "updated" : "created") + ".", (exists ? "Edit" : "Create") + " Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            else if (rslt == WinFormControls.DialogResultEx.Delete)
            {
                //delete task
                bool success = false;
                // Holds the exception so the finally block can include its message; success stays
                // false both when DeleteTask throws and when it returns false.
                Exception ex = null;
                try
                {
                    this.Cursor = Cursors.WaitCursor;
                    success = tasks.DeleteTask(task.Name);
                }
                catch (Exception e2)
                {
                    ex = e2;
                }
                finally
                {
                    this.Cursor = Cursors.Default;
                    if (!success)
                        MessageBox.Show(this, "An error occurred when trying to delete the scheduled task." + Environment.NewLine +
                                               "It may still exist and may even still execute as usual unless you remove it" + Environment.NewLine +
                                               "using the Control Panel or by contacting a system administrator for assistance." + (ex != null ? Environment.NewLine + Environment.NewLine + "Additional Information: " + ex.Message : ""), "Error Deleting Task", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    else
                        MessageBox.Show(this, "The scheduled task was deleted successfully.", "Delete Scheduled Task", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            // Reached after every branch, including a Cancel answer, so the task and the scheduler
            // object are always disposed on this path.
            task.Dispose();
            task = null;
            tasks.Dispose();
            tasks = null;


        }

        /// <summary>
        /// Both radio buttons share this handler, so one switch raises it twice; the second call
        /// leaves the final, consistent state.
        /// </summary>
        private void radLogging_CheckedChanged(object sender, EventArgs e)
        {
            EncryptionApp.AutomationSettings.UseEventLog = this.radEventLog.Checked;
            txtLogPath.Enabled = this.radLogFile.Checked;
            this.btnBrowseLogPath.Enabled = this.txtLogPath.Enabled;
        }

        private void btnFTPSites_Click(object sender, EventArgs e)
        {
            // Opens the site editor with the combo's current site preselected, then rebinds so
            // added or removed sites show up.
            frmFtpSites sitesFrm = new frmFtpSites();
            if (this.cmbFTPSites.SelectedItem != null)
                sitesFrm.SelectedSite = (FtpSite)this.cmbFTPSites.SelectedItem;
            sitesFrm.ShowDialog(this);

            bindFtpSites(this.cmbFTPSites.SelectedItem != null ? (FtpSite)this.cmbFTPSites.SelectedItem : null);
        }

        private void cmbFTPSites_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.SelectedEntry != null)
            {
                // An entry keeps a site only while its FTP option is on; any other change clears
                // it. This also runs when bindFtpSites resets the data source.
                if (this.SelectedEntry.FtpFiles && this.cmbFTPSites.SelectedItem != null)
                    this.SelectedEntry.FtpSite = (FtpSite)this.cmbFTPSites.SelectedItem;
                else
                    this.SelectedEntry.FtpSite = null;
            }
        }

        /// <summary>
        /// Binds the list
        /// </summary>
        private void bindList(int selectedFolderIndex = -1)
        {
            // Rebuilds the list from scratch, excluding every listed folder from the explorer tree
            // so it cannot be added twice.
            this.expFolders.ExcludedFolders.Clear();
            this.lstFolders.Items.Clear();
            List<string> remove = new List<string>();
            foreach (string p in EncryptionApp.AutomationSettings.Entries.Keys)
            {
                if (Directory.Exists(p))
                {
                    this.expFolders.ExcludedFolders.Add(p);
                    this.lstFolders.AddFile(new DirectoryInfo(p));

                }
                else
                {
                    // A missing folder is reported once and removed after the loop, since Entries
                    // cannot be changed while its keys are being enumerated.
                    MessageBox.Show(this, "The following folder was not found and will be removed from the list of folders to encrypt.\n\n" + p, "Directory Not Found", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    remove.Add(p);

                }
            }
            foreach (string p in remove)
                EncryptionApp.AutomationSettings.Entries.Remove(p);
            // Refreshes the tree so the new exclusion list takes effect.
            this.expFolders.RefreshTree(null);


            // A one-item placeholder keeps the bound controls on a valid source when there are no
            // folders; it is replaced by the real entries as soon as any exist.
            bindingSource1.DataSource = new List<AutomationEntry>() { new AutomationEntry(ProcessType.Encrypt) };

            if (EncryptionApp.AutomationSettings.Entries.Count > 0)
                bindingSource1.DataSource = EncryptionApp.AutomationSettings.Entries.Values;

            // Example: with 3 folders, an index of 5 or the default -1 selects index 0. Setting
            // SelectedIndex raises lstFolders_SelectedIndexChanged, which moves bindingSource1 to
            // the same position.
            if (selectedFolderIndex > -1 && selectedFolderIndex < lstFolders.Items.Count)
                lstFolders.SelectedIndex = selectedFolderIndex;
            else if (lstFolders.Items.Count > 0)
                lstFolders.SelectedIndex = 0;

            // Runs after the selection is made so that SelectedEntry and its FTP site are
            // available for the combo and the option checks.
            bindFtpSites(SelectedEntry != null ? SelectedEntry.FtpSite : null);
            checkOptions();
        }


        /// <summary>
        /// Binds the FTP sites.
        /// </summary>
        private void bindFtpSites(FtpSite selectedItem = null)
        {
            // Clearing DataSource first makes the combo reload the list even when it is the same
            // list instance.
            this.cmbFTPSites.DataSource = null;
            // ValueMember and DisplayMember are set again after binding, and the combo shows each
            // site's Server in place of the designer's ID.
            this.cmbFTPSites.DataSource = EncryptionApp.AutomationSettings.FTPSites;
            this.cmbFTPSites.ValueMember = "ID";
            this.cmbFTPSites.DisplayMember = "Server";
            // IndexOf returns -1 when the site is no longer in the list, which leaves the combo
            // with no selection.
            if (selectedItem != null)
                this.cmbFTPSites.SelectedIndex = EncryptionApp.AutomationSettings.FTPSites.IndexOf(selectedItem);

            // An FTP-enabled entry with no matching site falls back to the first site; the
            // resulting SelectedIndexChanged assigns it to the entry.
            if ( this.SelectedEntry !=null && this.SelectedEntry.FtpFiles && cmbFTPSites.SelectedIndex == -1 && cmbFTPSites.Items.Count > 0)
                cmbFTPSites.SelectedIndex = 0;
        }
    }
}
