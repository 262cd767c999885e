/*
 * A dialog that runs one encryption or decryption job on a file or folder and shows its progress.
 * The constructor subscribes relay handlers to the EncryptionApp events, and Load checks the
 * password before doProcess picks a destination, builds an AutomationEntry and starts
 * CryptProcess.Run on a separate thread. Events raised on that worker thread are re-queued onto
 * the UI thread with BeginInvoke before any control is touched. The completion handlers ask
 * whether to delete files, raise this form's own completion events, and then exit the application
 * or close the form. Load starts work only when the form was built with ProcessArgs.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Threading;
using fenvibex.DataTools;
using fenvibex.TaskScheduler;
using fenvibex.VersionCheck;

namespace fenvibex.DEncrypt.Core.Forms
{
	/// <summary>
	/// Summary description for frmCryptProcess.
	/// </summary>
	public class frmCryptProcess : System.Windows.Forms.Form
	{
		/// <summary>
		/// Chains to the parameterless constructor so the controls and event wiring exist before
		/// the args are stored for Load to read.
		/// </summary>
		public frmCryptProcess(ProcessArgs args) : this()
		{
			m_processArgs = args;
		}

		public frmCryptProcess()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Crypt and zip progress both drive the main bar through FileProgress, while per-file
			// zip progress drives the second bar through ZipFileProgress.
			m_App = new EncryptionApp(this);
			m_App.DecryptionComplete += new OnDecryptionCompleteHandler(DecryptFileDone);
			m_App.CryptProgressUpdated += new OnProgressUpdatedHandler(FileProgress);
			m_App.ZipProgressUpdated += new OnProgressUpdatedHandler(FileProgress);
			m_App.EncryptionComplete += new OnEncryptionCompleteHandler(EncryptFileDone);
			m_App.ProgressMessage += new OnProgressMessageHandler(ProgressMessage);
			m_App.ZipFileProgressUpdated += new OnProgressUpdatedHandler(ZipFileProgress);
		}

		/// <summary>
		/// The main encryption/decryption method
		/// </summary>
		/// <param name="args">ProcessArgs object with the process details</param>
		private void doProcess(ProcessArgs args)
		{
			string folderPath;
			// folderPath is the folder handed to the job: the source itself when it is a
			// directory, otherwise its parent, e.g. C:\data\a.txt gives C:\data.
			if (ProcessArgs.IsDirectory(args.Source))
				folderPath = args.Source;
			else
				folderPath = Path.GetDirectoryName(args.Source);

			DialogResult dlgResult = DialogResult.Cancel;
			// A destination that is set and exists skips the folder browser. Otherwise the user
			// picks one starting at folderPath, and a cancelled or nonexistent choice leaves
			// dlgResult at Cancel, so nothing runs.
			if (!string.IsNullOrEmpty(args.DestinationFolder) && Directory.Exists(args.DestinationFolder))
				dlgResult = DialogResult.OK;
			else
			{
				FolderBrowser browser = new FolderBrowser(this.Handle);
				browser.ShowStatus = true;
				browser.Title = "Select destination folder to save the output file(s):";
				args.DestinationFolder = browser.Browse(folderPath);

				if (Directory.Exists(args.DestinationFolder))
					dlgResult = DialogResult.OK;
			}

			if (dlgResult == DialogResult.OK)
			{
				if (!ProcessArgs.IsDirectory(args.Source))
				{
					// The overwrite check applies only to a single file. Encrypting appends ".enc"
					// (a.txt gives a.txt.enc) and decrypting drops the last extension (a.txt.enc
					// gives a.txt).
					string targetFile = args.DestinationFolder + Path.DirectorySeparatorChar +
						((args.Process == ProcessType.Encrypt) ? Path.GetFileName(args.Source) + ".enc" : Path.GetFileNameWithoutExtension(args.Source));
					if (File.Exists(targetFile))
						dlgResult = MessageBox.Show(this, "The target file '" + Path.GetFileName(targetFile) + "' already exists." + Environment.NewLine +
							"Do you want to overwrite this file?", "File Already Exists", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
				}

				// OK means there was no conflict and Yes means the user accepted the overwrite. No
				// falls to the else branch, which closes the form or exits.
				if (dlgResult == DialogResult.OK || dlgResult == DialogResult.Yes)
				{
					lblSourceFile.Text = "Source: " + args.Source;
					lblDestFile.Text = "Save Folder: " + args.DestinationFolder;
					// Pumps messages so the new label text paints before the worker starts.
					Application.DoEvents();

					AutomationEntry entry = new AutomationEntry(args.Process, folderPath, args.Password);
					entry.CommandLine				= args.CommandLine;
					entry.CompressFiles				= args.Compress;
					entry.DestinationFolder			= args.DestinationFolder;
					// These flags are set to the same values for every job started from this form,
					// whatever the args hold.
					entry.EncryptFiles				= true;
					entry.EncryptSourceFiles		= false;
					entry.KeepMonthlyFiles			= false;
					entry.RecurseSubdirectories		= true;
					entry.VersionsToKeep			= 1;

					// For a single file folderPath differs from Source, so the include pattern
					// narrows the folder job to that one file name.
					if (folderPath != args.Source)
						entry.FilePatterns_Include	= Path.GetFileName(args.Source);

					CryptProcess cryptProcess			= new CryptProcess(entry, m_App, true);

					// The thread is kept in a field so Cancel can test and abort it. Because it is
					// a foreground thread, it keeps the process alive until it finishes.
					m_cryptThread						= new Thread(new ThreadStart(cryptProcess.Run));
					m_cryptThread.IsBackground			= false;
					m_cryptThread.Start();
				}
				else if (m_processArgs != null)
				{
					if (m_processArgs.CommandLine)
						Application.Exit();
					else
						Close();
				}
			}
		}

		///////////////////////////////////////////////////////////////////////

		#region Events

		//////// DecryptionComplete
		public event OnDecryptionCompleteHandler DecryptionComplete;

		//////// OnDecryptionCompleteHandler
		protected virtual void OnDecryptionComplete(bool success, Exception exError, FileInfo originalFile, FileInfo decryptedFile)
		{
			// Raised only when there are subscribers. It is called from the relay handler after
			// the user prompts, so it runs on the UI thread.
			if (DecryptionComplete != null) DecryptionComplete(this, success, exError, originalFile, decryptedFile);
		}

		//////// EncryptionComplete
		public event OnEncryptionCompleteHandler EncryptionComplete;

		//////// OnEncryptionCompleteHandler
		protected virtual void OnEncryptionComplete(bool success, Exception exError, FileInfo originalFile, FileInfo encryptedFile)
		{
			if (EncryptionComplete != null) EncryptionComplete(this, success, exError, originalFile, encryptedFile);
		}

		#endregion

		///////////////////////////////////////////////////////////////////////
		// Event Handling methods

		// Relay events to UI thread
		#region Event Relay

		//////// DecryptFileDone
		private delegate void DecryptFileDone_delegate(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo decryptedFile);
		private void DecryptFileDone(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo decryptedFile)
		{
			// Called from the worker, this re-queues itself on the UI thread and returns, and the
			// queued call then runs the body below.
			if (this.InvokeRequired)
			{
				DecryptFileDone_delegate del = new DecryptFileDone_delegate(DecryptFileDone);
				this.BeginInvoke(del, new object[] { sender, success, exError, originalFile, decryptedFile });
				return;
			}

			pbar.Value = pbar.Minimum;

			if (success)
			{
				// The prompt appears only when the original is a plain file, and it defaults to
				// No. Deleting also removes a ".sha" file with the same base name, e.g. a.txt.enc
				// takes a.txt.sha with it.
				if (FileUtilities.GetPathType(originalFile) == FileUtilities.PathType.File &&
					MessageBox.Show(this, "Decryption was successful." + Environment.NewLine +
						"Should the original, encrypted file be deleted?", "Delete Original", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					// Delete original file
					if (originalFile.Exists)
						originalFile.Delete();

					string hashFile = Path.Combine(originalFile.DirectoryName, Path.GetFileNameWithoutExtension(originalFile.Name) + ".sha");
					if (File.Exists(hashFile))
						File.Delete(hashFile);
				}
			}
			else
			{
				string message = "";
				if (exError != null) message = "Decryption failed!" + Environment.NewLine + Environment.NewLine + "Exception message: " +
					exError.Message + Environment.NewLine + Environment.NewLine;
				else message = "Decryption failed for some unknown reason." + Environment.NewLine + Environment.NewLine;

				// On failure, the user is offered deletion of the partial output only when that
				// file exists. Any error from the delete is swallowed.
				if (File.Exists(decryptedFile.FullName) && MessageBox.Show(this, message + "Do you want to delete the save file created for decryption?",
					"Decryption Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes)
				{
					try { File.Delete(decryptedFile.FullName); }
					catch { }
				}
			}

			// Subscribers are notified after the prompts; then a command-line run exits the
			// application and an interactive run closes the form.
			OnDecryptionComplete(success, exError, originalFile, decryptedFile);

			if (m_processArgs.CommandLine)
				Application.Exit();
			else
				Close();
		}

		//////// EncryptFileDone
		private delegate void EncryptFileDone_delegate(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo encryptedFile);
		private void EncryptFileDone(object sender, bool success, Exception exError, FileInfo originalFile, FileInfo encryptedFile)
		{
			if (this.InvokeRequired)
			{
				EncryptFileDone_delegate del = new EncryptFileDone_delegate(EncryptFileDone);
				this.BeginInvoke(del, new object[] { sender, success, exError, originalFile, encryptedFile });
				return;
			}

			if (success)
			{
				// Unlike decryption, there is no path-type check here and no hash file is removed.
				if (MessageBox.Show(this, "Encryption successful!" + Environment.NewLine + "Should the original, unencrypted file be deleted?",
					"Delete Original", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
				{
					// Delete original unencrypted file
					if (originalFile.Exists)
						originalFile.Delete();
				}
			}
			else
			{
				string message = "";
				if (exError != null) message = "Encryption failed!" + Environment.NewLine + Environment.NewLine + "Exception message: " +
					exError.Message + Environment.NewLine + Environment.NewLine;
				else message = "Encryption failed for some unknown reason." + Environment.NewLine + Environment.NewLine;

				// Here the question is asked before checking that the output exists, so the prompt
				// appears even when no file was written.
				if (MessageBox.Show(this, message + "Do you want to delete the save file(s) created for encryption?", "Encryption Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error) == DialogResult.Yes
					&& File.Exists(encryptedFile.FullName))
				{
					try { File.Delete(encryptedFile.FullName); }
					catch { }
				}
			}

			OnEncryptionComplete(success, exError, originalFile, encryptedFile);

			if (m_processArgs.CommandLine)
				Application.Exit();
			else
				Close();
		}

		//////// FileProgress
		private delegate void FileProgress_delegate(object sender, long SoFar, long Total);
		private void FileProgress(object sender, long SoFar, long Total)
		{
			if (pbar.InvokeRequired)
			{
				FileProgress_delegate del = new FileProgress_delegate(FileProgress);
				pbar.BeginInvoke(del, new object[] { sender, SoFar, Total });
				return;
			}

			// Totals above 1,000,000 are scaled so the bar range fits an int, e.g. 2,500,000 of
			// 5,000,000 gives 0.5 × 1,000,000 = 500,000. Smaller totals are used as they are.
			int max = 1000000;
			int barMax, barValue;
			if (Total > max)
			{
				barMax		= max;
				barValue	= (int)Math.Round((Convert.ToDecimal(SoFar) / Convert.ToDecimal(Total)) * max, 0);
			}
			else
			{
				barMax		= (int)Total;
				barValue	= (int)SoFar;
			};

			// Minimum and Maximum are set before Value so the value is checked against the new
			// range.
			pbar.Minimum	= 0;
			pbar.Maximum	= barMax;
			pbar.Value		= barValue;
		}

		//////// ZipFileProgress
		private delegate void ZipFileProgress_delegate(object sender, long SoFar, long Total);
		private void ZipFileProgress(object sender, long SoFar, long Total)
		{
			if (pbarZipFile.InvokeRequired)
			{
				ZipFileProgress_delegate del = new ZipFileProgress_delegate(ZipFileProgress);
				pbarZipFile.BeginInvoke(del, new object[] { sender, SoFar, Total });
				return;
			}

			// The second bar stays hidden from design time until the first zip update arrives. It
			// uses the same scaling as the main bar.
			pbarZipFile.Visible = true;
			int max = 1000000;
			int barMax, barValue;
			if (Total > max)
			{
				barMax = max;
				barValue = (int)Math.Round((Convert.ToDecimal(SoFar) / Convert.ToDecimal(Total)) * max, 0);
			}
			else
			{
				barMax = (int)Total;
				barValue = (int)SoFar;
			};

			pbarZipFile.Minimum = 0;
			pbarZipFile.Maximum = barMax;
			pbarZipFile.Value = barValue;
		}

		//////// ProgressMessage
		private delegate void ProgressMessage_delegate(object sender, string message);
		private void ProgressMessage(object sender, string message)
		{
			if (this.InvokeRequired)
			{
				ProgressMessage_delegate del = new ProgressMessage_delegate(ProgressMessage);
				this.BeginInvoke(del, new object[] { sender, message });
				return;
			}

			// Shows the worker's latest status text.
			lblProgressMessage.Text = message;
		}

		#endregion

		/// <summary>
		/// Form Load event
		/// </summary>
		private void frmCryptProcess_Load(object sender, System.EventArgs e)
		{
			// The window title combines the product name and version.
			this.Text = EncryptionApp.ProductName + " " + EncryptionApp.ProductVersion;

			if (m_processArgs != null)
			{
				// With an empty password, the user sees an error that depends on the process type,
				// and the form closes or the application exits without starting any work.
				if (String.IsNullOrEmpty(m_processArgs.Password))
				{
					string message = "Encrypting a file requires you to enter a password\nwhich will be used when decrypting it.";
					if (m_processArgs.Process == ProcessType.Decrypt)
						message = "Decrypting a file requires you to enter the password that was used to encrypt it.";

					MessageBox.Show(this, message, "Invalid Password", MessageBoxButtons.OK, MessageBoxIcon.Error);

					if (m_processArgs.CommandLine)
						Application.Exit();
					else
						this.Close();
				}
				else
					doProcess(m_processArgs);
			}
		}

		/// <summary>
		/// Cancel button event
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			// Confirmation is asked only while the worker is alive, and answering No leaves the
			// job running. Once the thread is aborted, or when nothing was running, the form
			// closes or the application exits.
			if (m_cryptThread != null && m_cryptThread.IsAlive)
			{
				string question = "Are you sure you wish to cancel";
				if (m_processArgs != null) question += (m_processArgs.Process == ProcessType.Encrypt) ? " the encryption" : " the decryption";
				question += "?";

				if (MessageBox.Show(this, question, "Cancel Operation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No) return;

				m_cryptThread.Abort();
			}

			if (m_processArgs != null && m_processArgs.CommandLine)
				Application.Exit();
			else
				this.Close();
		}

		/// <summary>
		/// Form Closing event
		/// </summary>
		private void frmCryptProcess_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
		}

		#region Dispose

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Designer components are released only on an explicit dispose.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion

		#region Fields

		/// <summary>
		/// m_App raises the worker events. m_processArgs stays null when the parameterless
		/// constructor is used, and m_cryptThread stays null until doProcess starts a job.
		/// </summary>
		private EncryptionApp						m_App;
		private ProcessArgs							m_processArgs				= null;
		private Thread								m_cryptThread				= null;

		#endregion

		#region Designer Code

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.ProgressBar pbar;
		private System.Windows.Forms.Label lblProgressMessage;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblSourceFile;
		private System.Windows.Forms.Label lblDestFile;
		/// <summary>
		/// pbarZipFile stays hidden until ZipFileProgress first shows it.
		/// </summary>
		private System.Windows.Forms.ProgressBar pbarZipFile;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCryptProcess));
			this.pbar = new System.Windows.Forms.ProgressBar();
			this.lblProgressMessage = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblSourceFile = new System.Windows.Forms.Label();
			this.lblDestFile = new System.Windows.Forms.Label();
			this.pbarZipFile = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// pbar
			// 
			this.pbar.Dock = System.Windows.Forms.DockStyle.Top;
			this.pbar.Location = new System.Drawing.Point(0, 63);
			this.pbar.Name = "pbar";
			this.pbar.Size = new System.Drawing.Size(500, 15);
			this.pbar.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
			this.pbar.TabIndex = 4;
			// 
			// lblProgressMessage
			// 
			this.lblProgressMessage.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblProgressMessage.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblProgressMessage.Location = new System.Drawing.Point(0, 42);
			this.lblProgressMessage.Name = "lblProgressMessage";
			this.lblProgressMessage.Size = new System.Drawing.Size(500, 21);
			this.lblProgressMessage.TabIndex = 5;
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Font = new System.Drawing.Font("Verdana", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnCancel.Location = new System.Drawing.Point(202, 99);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(96, 25);
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// lblSourceFile
			// 
			this.lblSourceFile.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblSourceFile.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSourceFile.Location = new System.Drawing.Point(0, 0);
			this.lblSourceFile.Name = "lblSourceFile";
			this.lblSourceFile.Size = new System.Drawing.Size(500, 21);
			this.lblSourceFile.TabIndex = 7;
			// 
			// lblDestFile
			// 
			this.lblDestFile.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblDestFile.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDestFile.Location = new System.Drawing.Point(0, 21);
			this.lblDestFile.Name = "lblDestFile";
			this.lblDestFile.Size = new System.Drawing.Size(500, 21);
			this.lblDestFile.TabIndex = 8;
			// 
			// pbarZipFile
			// 
			this.pbarZipFile.Dock = System.Windows.Forms.DockStyle.Top;
			this.pbarZipFile.Location = new System.Drawing.Point(0, 78);
			this.pbarZipFile.Name = "pbarZipFile";
			this.pbarZipFile.Size = new System.Drawing.Size(500, 15);
			this.pbarZipFile.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
			this.pbarZipFile.TabIndex = 9;
			this.pbarZipFile.Visible = false;
			// 
			// frmCryptProcess
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 17F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(500, 130);
			this.Controls.Add(this.pbarZipFile);
			this.Controls.Add(this.pbar);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.lblProgressMessage);
			this.Controls.Add(this.lblDestFile);
			this.Controls.Add(this.lblSourceFile);
			this.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.MaximizeBox = false;
			this.Name = "frmCryptProcess";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.TopMost = true;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmCryptProcess_FormClosing);
			this.Load += new System.EventHandler(this.frmCryptProcess_Load);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
