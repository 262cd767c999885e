/*
 * Coordinates the application's file encryption, decryption, zipping, stored settings and
 * command-line jobs around CEncryption, CDecryption and a Zip helper. The form-bound constructor
 * wires the crypt objects' completion and progress events into private handlers. Those handlers
 * post-process the files (timestamps, an optional hash check, unzipping) and re-raise everything
 * through this class's own events with this object as sender. Crypt work runs either on the
 * calling thread or on m_CryptThread, so completion handlers can run off the UI thread and route
 * their dialogs through the parent form's Invoke. Static members cover FTP settings stored
 * encrypted under a fixed key, message boxes, and parsing and running command-line jobs.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Security.Cryptography;
using System.Threading;
using System.Windows.Forms;
using fenvibex.DataTools;
using fenvibex.DEncrypt.Core;
using fenvibex.DEncrypt.Core.Forms;
using fenvibex.TaskScheduler.Core;
using fenvibex.VersionCheck.Core;
using ICSharpCode.SharpZipLib.Zip;
using WinFormControls;

namespace fenvibex.DEncrypt.Core {
	public class EncryptionApp : IDisposable {
		private bool disposed = false;

		#region Private Members
		/// <summary>
		/// Fixed key that EncryptSetting and DecryptSetting pass to CSecurity. If it changes,
		/// settings already saved under the old key will no longer decrypt with the new one.
		/// </summary>
		public const string DNC = "jk4l 231j4p27815 90y*(PA&897(){ 8I AP/W";
		private CDecryption m_oDecryption;
		private CEncryption m_oEncryption;
		/// <summary>
		/// Thread started by the Async methods. Each start replaces the previous reference, and
		/// AbortCryptThread targets only the latest one.
		/// </summary>
		private Thread m_CryptThread;
		private Form m_ParentForm;
		/// <summary>
		/// Unzip overwrite prompting state. It is reset before each decrypted zip is handled, and
		/// set when the user ticks don't-ask-again so that later conflicts reuse the stored answer.
		/// </summary>
		private bool m_showConfirmUnzipOverwrite = true;
		private DialogResultEx m_confirmUnzipOverwriteAnswer;
		public event OnDecryptionCompleteHandler DecryptionComplete;
		public event OnEncryptionCompleteHandler EncryptionComplete;
		public event OnProgressUpdatedHandler ZipProgressUpdated;
		public event OnProgressUpdatedHandler CryptProgressUpdated;
		public event OnProgressUpdatedHandler UnZipFileProgressUpdated;
		public event OnProgressUpdatedHandler ZipFileProgressUpdated;
		public event OnProgressMessageHandler ProgressMessage;
		public event OnFtpProgress FtpProgress;

		#endregion

		#region Application Info

		public static string ProductVersion {
			get { return System.Windows.Forms.Application.ProductVersion; }
		}
		public static string ProductName {
			get { return System.Windows.Forms.Application.ProductName; }
		}

		public static void DoEvents() {
			System.Windows.Forms.Application.DoEvents();
		}

		public static void Exit() {
			System.Windows.Forms.Application.Exit();
		}

		#endregion

		#region UserSettings

		/// <summary>
		/// Every access checks UpgradeRequired. When it is set, Upgrade carries the settings
		/// forward, then the flag is cleared and saved so the upgrade does not repeat.
		/// </summary>
		internal static UserSettings MySettings {
			get {
				if (UserSettings.Default.UpgradeRequired) {
					UserSettings.Default.Upgrade();
					UserSettings.Default.UpgradeRequired = false;
					UserSettings.Default.Save();
				}
				return UserSettings.Default;
			}
		}

		public string FtpServer {
			get { return MySettings.FtpServer; }
			set {
				// Saves only on an actual change, so assigning the current value writes nothing.
				if (MySettings.FtpServer != value) {
					MySettings.FtpServer = value;
					MySettings.Save();
				}
			}
		}

		public string FtpUserName {
			get { return MySettings.FtpUserName; }
			set {
				if (MySettings.FtpUserName != value) {
					MySettings.FtpUserName = value;
					MySettings.Save();
				}
			}
		}

		public string FtpPassword {
			// The stored value is ciphertext, so the getter decrypts it on every read.
			get { return DecryptSetting(MySettings.FtpPassword); }
			set {
				// The new value is encrypted before the comparison because the stored value is
				// encrypted text. Null or empty input passes through unchanged.
				string v = EncryptSetting(value);
				if (MySettings.FtpPassword != v) {
					MySettings.FtpPassword = v;
					MySettings.Save();
				}
			}
		}

		public string FtpKey {
			get { return DecryptSetting(MySettings.FtpKey); }
			set {
				string v = EncryptSetting(value);
				if (MySettings.FtpKey != v) {
					MySettings.FtpKey = v;
					MySettings.Save();
				}
			}
		}

		public bool FtpSavePassword {
			get { return MySettings.FtpSavePassword; }
			set {
				if (MySettings.FtpSavePassword != value) {
					MySettings.FtpSavePassword = value;
					MySettings.Save();
				}
			}
		}

		public bool FtpAutoConnect {
			get { return MySettings.FtpAutoConnect; }
			set {
				if (MySettings.FtpAutoConnect != value) {
					MySettings.FtpAutoConnect = value;
					MySettings.Save();
				}
			}
		}

		public bool FtpUseSSH {
			get { return MySettings.FtpUseSSH; }
			set {
				if (MySettings.FtpUseSSH != value) {
					MySettings.FtpUseSSH = value;
					MySettings.Save();
				}
			}
		}
		#endregion

		#region Automation

		/// <summary>
		/// Loaded once when the type is initialised. The setter replaces it for every instance.
		/// </summary>
		private static AutomationSettings m_AutomationSettings = AutomationSettings.Load();
		public static AutomationSettings AutomationSettings {
			get { return EncryptionApp.m_AutomationSettings; }
			set { EncryptionApp.m_AutomationSettings = value; }
		}
		#endregion

		#region Version Check

		private string VersionCheckUrl {
			get { return UserSettings.Default.VersionCheckUrl; }
		}

		#endregion

		#region Application Settings

		/// <summary>
		/// A missing key yields false, because Convert.ToBoolean returns false for a null string.
		/// Text that is not a boolean literal throws FormatException.
		/// </summary>
		public static bool DebugMode {
			get {
				return Convert.ToBoolean(ConfigurationManager.AppSettings["DebugMode"]);
			}
		}

		#endregion

		#region Constructors
		/// <summary>
		/// Leaves m_oDecryption and m_oEncryption null, so the encrypt and decrypt methods do
		/// nothing on an instance built this way.
		/// </summary>
		public EncryptionApp() {

		}

		/// <summary>
		/// Stores the form used to marshal dialogs and creates the crypt objects. Both objects
		/// share one progress handler, so CryptProgressUpdated reports whichever operation is
		/// running.
		/// </summary>
		public EncryptionApp(Form parentForm)
			: this() {

			this.m_ParentForm = parentForm;

			m_oDecryption = new CDecryption();
			m_oDecryption.DecryptFileDone += new DecryptFileDoneHandler(Decryption_DecryptFileDone);
			m_oDecryption.DecryptFileProgress += new DecryptFileProgressHandler(CryptProgress);

			m_oEncryption = new CEncryption();
			m_oEncryption.EncryptFileDone += new EncryptFileDoneHandler(Encryption_EncryptFileDone);
			m_oEncryption.EncryptFileProgress += new EncryptFileProgressHandler(CryptProgress);
		}
		#endregion

		#region Encryption and Decryption

		/// <summary>
		/// Returns null or empty input unchanged. Otherwise it encrypts with a Rijndael CSecurity
		/// and the DNC key, and DecryptSetting reverses this with the same provider and key.
		/// </summary>
		public static string EncryptSetting(string value) {
			string ret = value;
			if (!string.IsNullOrEmpty(ret)) {
				CSecurity oSec = new CSecurity(CSecurity.SymmectricProviders.Rijndael);
				ret = oSec.Encrypt(ret, DNC);
			}
			return ret;
		}

		#region EncryptFile
		/// <summary>
		/// Runs CEncryption.EncryptFile on a new thread and returns at once. EncryptionComplete is
		/// then raised on that worker thread. OriginalFile is not set here, so it keeps its last
		/// value and is filled from FileToEncrypt only while empty.
		/// </summary>
		public void EncryptFileAsync(string originalFileName, string saveFileName, string passwd) {
			if (m_oEncryption != null) {
				m_oEncryption.FileToEncrypt = originalFileName;
				m_oEncryption.SaveToFile = saveFileName;
				m_oEncryption.Key = passwd;

				OnProgressMessage("Encrypting file...");

				m_CryptThread = new Thread(m_oEncryption.EncryptFile);
				m_CryptThread.Start();
			}
		}

		/// <summary>
		/// Synchronous variant: the completion events fire on the calling thread before this
		/// returns. originalFile supplies the timestamps that are copied onto the result.
		/// </summary>
		public void EncryptFile(string originalFile, string fileToEncrypt, string saveFileName, string passwd) {
			if (m_oEncryption != null) {
				m_oEncryption.OriginalFile = originalFile;
				m_oEncryption.FileToEncrypt = fileToEncrypt;
				m_oEncryption.SaveToFile = saveFileName;
				m_oEncryption.Key = passwd;

				OnProgressMessage("Encrypting file...");
				m_oEncryption.EncryptFile();
			}
		}

		private void Encryption_EncryptFileDone(object sender, bool success, System.Exception ex) {
			// A ThreadAbortException marks a cancelled run, so the partial output is removed.
			// Errors during the delete are ignored.
			if (!success && ex != null && ex is System.Threading.ThreadAbortException) {
				// delete the encrypted file if the process was aborted.
				try { File.Delete(((CEncryption)sender).SaveToFile); }
				catch { }
			}

			CEncryption oEncrypt = (CEncryption)sender;

			// Timestamps are copied whenever both files exist, even after a failed encryption. Any
			// error while setting them is swallowed.
			FileInfo fiEncryptedFile = new FileInfo(oEncrypt.SaveToFile);
			FileInfo fiOriginalFile = new FileInfo(oEncrypt.OriginalFile);
			if (fiEncryptedFile.Exists && fiOriginalFile.Exists) {
				// set the original file dates;
				try {
					File.SetCreationTime(fiEncryptedFile.FullName, fiOriginalFile.CreationTime);
					File.SetLastAccessTime(fiEncryptedFile.FullName, fiOriginalFile.LastAccessTime);
					File.SetLastWriteTime(fiEncryptedFile.FullName, fiOriginalFile.LastWriteTime);
				}
				catch { }
			}

			if (success) {
				OnProgressMessage("Encryption succeeded.");
			}
			else {
				OnProgressMessage("Encryption failed.");
			}

			// Subscribers receive both FileInfo objects even on failure, and they may describe
			// files that do not exist.
			OnEncryptionComplete(success, ex, fiOriginalFile, fiEncryptedFile);
		}

		protected virtual void OnEncryptionComplete(bool success, Exception exError, FileInfo originalFile, FileInfo encryptedFile) {
			if (EncryptionComplete != null) {
				EncryptionComplete(this, success, exError, originalFile, encryptedFile);
			}
		}
		#endregion

		#region DecryptFile
		protected virtual void OnDecryptionComplete(bool success, Exception exError, FileInfo originalFile, FileInfo decryptedFile) {
			if (DecryptionComplete != null) {
				DecryptionComplete(this, success, exError, originalFile, decryptedFile);
			}
		}

		private void DecryptFileProgressMessage(object sender, string message) {
			OnProgressMessage(message);
		}

		public static string DecryptSetting(string value) {
			string ret = value;
			if (!string.IsNullOrEmpty(ret)) {
				CSecurity oSec = new CSecurity(CSecurity.SymmectricProviders.Rijndael);
				ret = oSec.Decrypt(ret, DNC);
			}
			return ret;
		}

		/// <summary>
		/// Starts decryption on a new thread. Decryption_DecryptFileDone and DecryptionComplete
		/// then run on that thread, which is why the dialogs they open go through ShowTopMessage's
		/// Invoke path.
		/// </summary>
		public void DecryptFileAsync(string encryptedFileName, string saveFileName, string passwd) {
			if (m_oDecryption != null) {
				m_oDecryption.FileToDecrypt = encryptedFileName;
				m_oDecryption.SaveToFile = saveFileName;
				m_oDecryption.Key = passwd;

				OnProgressMessage("Decrypting file...");

				m_CryptThread = new Thread(m_oDecryption.DecryptFile);
				m_CryptThread.Start();
			}
		}

		public void DecryptFile(string encryptedFileName, string saveFileName, string passwd) {
			if (m_oDecryption != null) {
				m_oDecryption.FileToDecrypt = encryptedFileName;
				m_oDecryption.SaveToFile = saveFileName;
				m_oDecryption.Key = passwd;

				OnProgressMessage("Decrypting file...");
				m_oDecryption.DecryptFile();
			}
		}

		/// <summary>
		/// Post-processes a decryption. It removes the output of an aborted run, copies the
		/// encrypted source's timestamps onto the output, and checks the output against a sibling
		/// .sha file when one exists. It then offers to unzip a .zip result before raising
		/// DecryptionComplete.
		/// </summary>
		private void Decryption_DecryptFileDone(object sender, bool success, Exception exError) {
			if (!success && exError != null && exError is System.Threading.ThreadAbortException) {
				// delete the decrypted file if the process was aborted.
				try { File.Delete(((CDecryption)sender).SaveToFile); }
				catch { }
			}

			CDecryption oDecrypt = (CDecryption)sender;
			FileInfo fiDecryptedFile = new FileInfo(oDecrypt.SaveToFile);

			FileInfo fiSourceFile = new FileInfo(oDecrypt.FileToDecrypt);
			// Drops the encrypted file's extension to locate the hash file. For example,
			// C:\data\report.zip.enc has Name report.zip.enc and Extension .enc, giving
			// fileNameWithoutExt report.zip and hashFile C:\data\report.zip.sha.
			string fileNameWithoutExt = fiSourceFile.Name.Remove(fiSourceFile.Name.IndexOf(fiSourceFile.Extension), fiSourceFile.Extension.Length);
			string hashFile = fiSourceFile.DirectoryName + Path.DirectorySeparatorChar + fileNameWithoutExt + ".sha";

			if (success) {
				// set the original file dates;
				try {
					File.SetCreationTime(fiDecryptedFile.FullName, fiSourceFile.CreationTime);
					File.SetLastAccessTime(fiDecryptedFile.FullName, fiSourceFile.LastAccessTime);
					File.SetLastWriteTime(fiDecryptedFile.FullName, fiSourceFile.LastWriteTime);
				}
				catch { }

				// try to validate the file;
				if (File.Exists(hashFile)) {
					OnProgressMessage("Decryption succeeded, verifying file...");

					// The whole .sha file text is compared with the computed SHA-512 string by
					// ordinary string equality. A mismatch only changes the message and does not
					// change success.
					string hash_512 = CSecurity.FileHashSHA512(fiDecryptedFile.FullName);
					StreamReader srm = new StreamReader(hashFile);
					string file_hash_512 = srm.ReadToEnd();
					srm.Close();

					if (hash_512 == file_hash_512) {
						OnProgressMessage("Decryption succeeded and file verified.");
					}
					else {
						OnProgressMessage("Decryption succeeded and but hash verification FAILED.");
					}
				}
				else {
					OnProgressMessage("Decryption succeeded.");
				}
			}
			else {
				OnProgressMessage("Decryption failed.");
			}

			// Reset for each decryption so that a don't-ask-again answer from an earlier unzip
			// does not carry over.
			m_showConfirmUnzipOverwrite = true;
			m_confirmUnzipOverwriteAnswer = DialogResultEx.None;
			// check for zip files to unzip
			if (success && (fiDecryptedFile.Extension == ".zip")) {
				long fileCount = Zip.FileCount(fiDecryptedFile.FullName);
				DialogResultEx unzipFile = DialogResultEx.Yes;
				// Archives with zero or one entry are unzipped without asking; only multi-entry
				// archives prompt the user.
				if (fileCount > 1) {
					unzipFile = ShowTopMessage("The decrypted file is a Zip file that contains multiple entries." + Environment.NewLine + Environment.NewLine + "Would you like to unzip the contents of the Zip file to the target folder?", "Unzip Decrypted Zip File", MessageBoxButtonsEx.YesNo, MessageBoxIcon.Question, false);
				}

				if (unzipFile == DialogResultEx.Yes) {
					OnProgressMessage("Unzipping decrypted file...");
					Zip oUnZip = new Zip();
					// The Zip helper's UnZipFileProgress callback surfaces as ZipProgressUpdated,
					// and its UnZipProgress callback as UnZipFileProgressUpdated.
					oUnZip.UnZipFileProgress = this.ZipProgress;
					oUnZip.UnZipProgress = this.UnZipFileProgress;
					// confirmUnzipOverwrite decides whether existing files are overwritten, either
					// by prompting or by reusing a stored don't-ask-again answer.
					if (oUnZip.UnzipFile(fiDecryptedFile.FullName, this.confirmUnzipOverwrite)) {
						if (fileCount > 0) {
							// A single-entry archive is deleted without asking; otherwise the user
							// chooses. After deletion, fiDecryptedFile points at the first
							// extracted entry, so DecryptionComplete reports that file instead of
							// the zip.
							if (fileCount == 1
								|| ShowTopMessage("Multiple files and/or directories have been unzipped successfully." + Environment.NewLine + Environment.NewLine + "Would you like to delete the original zip file?", "Unzipping Successful", MessageBoxButtonsEx.YesNo, MessageBoxIcon.Question, false) == DialogResultEx.Yes) {
								fiDecryptedFile.Refresh();
								fiDecryptedFile.Delete();
								fiDecryptedFile = new System.IO.FileInfo(System.IO.Path.Combine(fiDecryptedFile.Directory.FullName, oUnZip.FirstEntryName));
							}
						}
					}

					OnProgressMessage("Decrypting/Unzipping file complete.");
				}
			}



			OnDecryptionComplete(success, exError, fiSourceFile, fiDecryptedFile);
		}
		#endregion
		#endregion

		#region Zip/Unzip Files
		/// <summary>
		/// Zips one file; on failure it logs the helper's error and deletes any partial zip. When
		/// fileIndex and totalFiles are given, it reports batch progress as fileIndex + 1 of
		/// totalFiles, e.g. index 0 of 3 raises ZipFileProgressUpdated with 1 and 3.
		/// </summary>
		public bool CreateZipFile(string sourceFile, string zipFile, int fileIndex = -1, int totalFiles = 0) {
			Zip oZip = new Zip();
			oZip.ZipFileProgress = this.ZipProgress;
			oZip.ProgressMessage = this.ProgressMessageUpdated;
			bool success = oZip.CreateZip(sourceFile, zipFile);
			if (!success) {
				if (oZip.LastZipError != null) {
					AppLog.WriteLine("An error occurred while creating the zip file '" + zipFile + "': " + oZip.LastZipError.Exception.Message, false, System.Diagnostics.EventLogEntryType.Error, true);
				}
				if (System.IO.File.Exists(zipFile)) {
					System.IO.File.Delete(zipFile);
				}
			}

			if (fileIndex > -1 && totalFiles > 0) {
				this.ZipFileProgress(oZip, fileIndex + 1, totalFiles);
			}
			return success;
		}

		/// <summary>
		/// Returns the helper's ProcessedFiles, or null when the zip could not be created, in which
		/// case the error is logged and the partial zip deleted.
		/// </summary>
		public List<string> CreateZipFile(string zipFileName, string rootFldr, List<string> includeFilePatterns, List<string> excludeFilePatterns, bool recurse) {
			string fileFilter = "";

			foreach (string filePattern in includeFilePatterns) {
				// Each wildcard becomes a regular-expression fragment anchored after a backslash
				// and at the end, e.g. *.txt becomes \\.*\.txt$, and ? becomes .{1}. Dots are
				// escaped before * is expanded; otherwise the dots that .* inserts would be
				// escaped too.
				fileFilter += (fileFilter.Length > 0 ? ";" : "") + "\\\\" + filePattern.Replace(".", @"\.").Replace(@"*", ".*").Replace("?", ".{1}") + "$";
			}

			foreach (string filePattern in excludeFilePatterns) {
				// Exclusions use the same conversion with a leading '-', and all patterns are
				// joined with ';'.
				fileFilter += (fileFilter.Length > 0 ? ";" : "") + "-\\\\" + filePattern.Replace(".", @"\.").Replace(@"*", ".*").Replace("?", ".{1}") + "$";
			}

			// always exclude the zip file from the list of files to compress
			fileFilter += (fileFilter.Length > 0 ? ";" : "") + "-\\\\" + System.IO.Path.GetFileNameWithoutExtension(zipFileName) + @"[^\\]*" + System.IO.Path.GetExtension(zipFileName).Replace(".", @"\.") + ".*$";

			// The last exclusion keeps the archive out of its own contents. For backup.zip it is
			// -\\backup[^\\]*\.zip.*$, which also matches names such as backup-2.zip or
			// backup.zip.tmp.
			Zip oZip = new Zip();
			// The helper's ZipFileProgress callback feeds ZipProgressUpdated, and its ZipProgress
			// callback feeds ZipFileProgressUpdated.
			oZip.ZipFileProgress = this.ZipProgress;
			oZip.ZipProgress = ZipFileProgress;
			oZip.ProgressMessage = this.ProgressMessageUpdated;
			if (!oZip.CreateZip(zipFileName, rootFldr, fileFilter, recurse)) {
				if (oZip.LastZipError != null) {
					AppLog.WriteLine("An error occurred while creating the zip file '" + zipFileName + "': " + oZip.LastZipError.Exception.Message, false, System.Diagnostics.EventLogEntryType.Error, true);
				}
				if (System.IO.File.Exists(zipFileName)) {
					System.IO.File.Delete(zipFileName);
				}
				return null;
			}
			return oZip.ProcessedFiles;
		}
		#endregion

		#region CheckVersion
		/// <summary>
		/// Starts an asynchronous check against the configured URL for the x64 platform and returns
		/// without waiting for it.
		/// </summary>
		public void CheckVersion() {
			VersionCheck.Core.CheckVersion versionCheck = new VersionCheck.Core.CheckVersion(this.VersionCheckUrl, Platform.x64) {
				CloseDownloadFormAutomatically = true
			};
			versionCheck.CheckAsync();
		}
		#endregion

		#region AbortCryptThread
		/// <summary>
		/// Aborts the running async crypt thread and waits for it to end. Returns true only when an
		/// abort was issued, and it then clears the thread reference.
		/// </summary>
		public bool AbortCryptThread() {
			bool ret = false;
			if (m_CryptThread != null) {
				if (m_CryptThread.ThreadState != System.Threading.ThreadState.AbortRequested
						&& m_CryptThread.ThreadState != System.Threading.ThreadState.Stopped
						&& m_CryptThread.ThreadState != System.Threading.ThreadState.Unstarted) {
					try {
						OnProgressMessage("Cancelling...");
						m_CryptThread.Abort();
						m_CryptThread.Join();
						ret = true;
						m_CryptThread = null;
					}
					catch (Exception ex) {
						// A ThreadAbortException here is swallowed; any other exception is
						// rethrown.
						if (!(ex is System.Threading.ThreadAbortException)) {
							throw ex;
						}
					}
				}
			}
			return ret;
		}
		#endregion

		#region MessageBoxes
		/// <summary>
		/// Dialogs must open on the UI thread. When called from a worker, this re-invokes itself
		/// through the parent form and unboxes the result. A ticked don't-ask-again box records the
		/// answer for confirmUnzipOverwrite.
		/// </summary>
		private DialogResultEx ShowTopMessage(string message, string caption, MessageBoxButtonsEx buttons, MessageBoxIcon icon, bool showDontAskAgain) {
			if (m_ParentForm != null && m_ParentForm.InvokeRequired) {
				ShowTopMessage_delegate dlgt = new ShowTopMessage_delegate(ShowTopMessage);
				return (DialogResultEx)(m_ParentForm.Invoke(dlgt, new object[] { message, caption, buttons, icon, showDontAskAgain }));
			}
			else {
				bool dontAskAgainAnswer = false;
				DialogResultEx ret = ShowTopMessage(m_ParentForm, message, caption, buttons, icon, showDontAskAgain, ref dontAskAgainAnswer);
				if (dontAskAgainAnswer) {
					m_showConfirmUnzipOverwrite = false;
					m_confirmUnzipOverwriteAnswer = ret;
				}
				return ret;
			}
		}

		public delegate DialogResultEx ShowTopMessage_delegate(string message, string caption, MessageBoxButtonsEx buttons, MessageBoxIcon icon, bool showDontAskAgain);
		public static DialogResultEx ShowTopMessage(Form parentForm, string message, string caption, MessageBoxButtonsEx buttons, MessageBoxIcon icon) {
			bool dontAskAgainAnswer = false;
			return ShowTopMessage(parentForm, message, caption, buttons, icon, false, ref dontAskAgainAnswer);
		}
		/// <summary>
		/// Without a parent, a temporary TopMost form owns the dialog so it appears above other
		/// windows, and that form is disposed afterwards. dontAskAgainResult is written only when
		/// the checkbox was shown.
		/// </summary>
		public static DialogResultEx ShowTopMessage(Form parentForm, string message, string caption, MessageBoxButtonsEx buttons, MessageBoxIcon icon, bool showDontAskAgain, ref bool dontAskAgainResult) {
			Form hostForm = parentForm;
			if (parentForm == null) {
				hostForm = new Form();
				hostForm.TopMost = true;
			}

			hostForm.Activate();

			MessageBoxEx mb = new MessageBoxEx(showDontAskAgain);
			DialogResultEx ret = mb.ShowDialog(hostForm, message, caption, buttons, icon, MessageBoxDefaultButton.Button1);
			if (showDontAskAgain) {
				dontAskAgainResult = mb.DontAskAgain;
			}

			if (parentForm == null) {
				hostForm.Dispose();
			}
			return ret;
		}
		#endregion

		#region Process App

		/// <summary>
		/// Returns null when there are no arguments or no supported switches. Each switch is keyed
		/// by its text before '=', and only the first occurrence counts; /dest and /key take the
		/// text after '='. Once a path is accepted as Source, parsing stops and any later arguments
		/// are ignored.
		/// </summary>
		public static ProcessArgs ParseCommandLine(String[] cmdArgs, List<string> supportedArgs) {
			if (cmdArgs.Length == 0 || supportedArgs.Count <= 0) {
				return null;
			}

			bool dest_is_source_dir = false;

			ProcessArgs ret = new ProcessArgs(true);

			List<string> usedArgs = new List<string>();
			for (int i = 0; i < cmdArgs.Length; i++) {
				String arg = cmdArgs[i];

				if (arg.Contains("=")) {
					arg = arg.Split(new char[] { '=' })[0];
				}

				if (!usedArgs.Contains(arg)) {
					usedArgs.Add(arg);

					if (supportedArgs.Contains(arg)) {
						switch (arg) {
							case "/e":
								ret.Process = ProcessType.Encrypt;
								break;
							case "/E":
								ret.Process = ProcessType.Encrypt;
								dest_is_source_dir = true;
								break;
							case "/d":
								ret.Process = ProcessType.Decrypt;
								break;
							case "/D":
								ret.Process = ProcessType.Decrypt;
								dest_is_source_dir = true;
								break;
							case "/c":
								ret.Compress = true;
								break;
							case "/s":
								ret.Silent = true;
								break;
							case "/R":
								ret.Recurse = true;
								break;
							case "/dest":
								ret.DestinationFolder = cmdArgs[i].Split(new char[] { '=' })[1];
								break;
							case "/key":
								ret.Password = cmdArgs[i].Split(new char[] { '=' })[1];
								break;
							case "/m":
								ret.StartMinimized = true;
								break;
							case "/h":
								ret.ShowFileHash = true;
								break;
						}
					}
					else {
						// A path split by spaces arrives as several arguments, so this one and all
						// later ones are joined. For example, /e C:\My Files\a.txt at index 1
						// gives C:\My Files\a.txt. If that path does not exist, a message is
						// printed and the next argument is tried.
						string filename = combineArgs(cmdArgs, i);
						if (File.Exists(filename) || Directory.Exists(filename)) {
							ret.Source = filename;
							if (i == 0) {
								// if the file was the first parameter, then this was an "open with" action
								ret.Process = ProcessType.Decrypt;
							}
							break;
						}
						else {
							Console.WriteLine("Unsupported option" + (filename.StartsWith("/") ? "" : " or file does not exist") + ": " + filename);
						}
					}
				}
			}

			// These defaults are skipped when only a file hash is requested. They run after the
			// loop, so /E or /D overwrite any /dest value with the source's folder, or with the
			// current directory when the source is itself a folder.
			if (!ret.ShowFileHash) {
				if (string.IsNullOrEmpty(ret.Password) && ret.Silent) {
					// for silent operations, if a key is not specified, use the default key.
					ret.Password = DefaultKey;
				}

				// decrypt files by default to the current directory, if none is specified;
				if (dest_is_source_dir && !string.IsNullOrEmpty(ret.Source)) {
					if (ProcessArgs.IsDirectory(ret.Source)) {
						ret.DestinationFolder = Environment.CurrentDirectory;
					}
					else {
						ret.DestinationFolder = System.IO.Path.GetDirectoryName(ret.Source);
					}
				}
			}

			return ret;
		}

		/// <summary>
		/// Silent runs need an existing destination folder, a key and an existing source; otherwise
		/// they log a message and return. Interactive runs ask for a key if none was given, then
		/// block in Application.Run until frmCryptProcess closes.
		/// </summary>
		public static void ExecuteProcess(ProcessArgs args) {
			if (args.Silent) {
				if (string.IsNullOrEmpty(args.DestinationFolder) || !Directory.Exists(args.DestinationFolder)) {
					AppLog.WriteLine("Destination folder not specified or not found for silent operation.", false, System.Diagnostics.EventLogEntryType.Information, true);
					return;
				}

				if (string.IsNullOrEmpty(args.Password)) {
					AppLog.WriteLine("Key not specified for silent operation.", false, System.Diagnostics.EventLogEntryType.Information, true);
					return;
				}

				if (File.Exists(args.Source) || Directory.Exists(args.Source)) {
					string workDir = ProcessArgs.IsDirectory(args.Source) ? args.Source : Path.GetDirectoryName(args.Source);

					// The silent job is expressed as an AutomationEntry rooted at the source
					// folder, narrowed to the file name when the source is a file, with source
					// removal and source encryption turned off.
					var autoEntry = new AutomationEntry(args.Process, workDir, args.Password);
					autoEntry.CommandLine = args.CommandLine;
					autoEntry.CompressFiles = args.Compress;
					autoEntry.DestinationFolder = args.DestinationFolder;
					autoEntry.EncryptFiles = (args.Process == ProcessType.Encrypt);
					if (File.Exists(args.Source)) {
						autoEntry.FilePatterns_Include = Path.GetFileName(args.Source);
					}
					autoEntry.RecurseSubdirectories = args.Recurse;
					autoEntry.RemoveSourceFiles = false;
					autoEntry.EncryptSourceFiles = false;
					if (args.Process == ProcessType.Decrypt) {
						autoEntry.KeepMonthlyFiles = false;
						autoEntry.VersionsToKeep = 1;
					}

					autoEntry.ProcessEntry(null, true);
				}
				else {
					AppLog.WriteLine("Source file or folder does not exist for silent operation.", false, System.Diagnostics.EventLogEntryType.Information, true);
				}
			}
			else {
				Form mainForm = null;

				if (!string.IsNullOrEmpty(args.Source) && (File.Exists(args.Source) || Directory.Exists(args.Source))) {
					System.Windows.Forms.DialogResult result = System.Windows.Forms.DialogResult.Cancel;

					if (string.IsNullOrEmpty(args.Password)) {
						args.Password = EncryptionApp.GetPassword(ref result);
					}
					else {
						result = System.Windows.Forms.DialogResult.OK;
					}

					if (result == System.Windows.Forms.DialogResult.OK && !string.IsNullOrEmpty(args.Password)) {
						mainForm = new frmCryptProcess(args);
						if (args.StartMinimized) {
							mainForm.WindowState = System.Windows.Forms.FormWindowState.Minimized;
						}
					}
				}
				else {
					System.Windows.Forms.MessageBox.Show("Source file or folder does not exist.", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
				}

				if (mainForm != null) {
					System.Windows.Forms.Application.Run(mainForm);
				}
			}
		}

		/// <summary>
		/// Returns the entered text however the dialog was closed. Callers must check result, as
		/// ExecuteProcess does, before using it.
		/// </summary>
		public static string GetPassword(ref System.Windows.Forms.DialogResult result) {
			frmPassword passForm = new frmPassword();
			passForm.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			result = passForm.ShowDialog();
			passForm.Activate();

			return passForm.Password;
		}

		#endregion

		#region Zip Stuff

		/// <summary>
		/// Key used by ParseCommandLine for silent runs that give no /key.
		/// </summary>
		public static readonly string DefaultKey = "DEFAULT_KEY_PLACEHOLDER";

		/// <summary>
		/// Returns true to allow an overwrite. It prompts with a don't-ask-again option until the
		/// user ticks it, and after that reuses the stored answer for the rest of the current
		/// decryption.
		/// </summary>
		private bool confirmUnzipOverwrite(string fileName) {
			DialogResultEx ret;
			if (m_showConfirmUnzipOverwrite) {
				FileInfo fiFile = new FileInfo(fileName);
				ret = ShowTopMessage("The directory already contains a file named " + fiFile.Name + "." + Environment.NewLine + Environment.NewLine + "Would you like to overwrite this file?", "UnZipping Decrypted File Contents", MessageBoxButtonsEx.YesNo, MessageBoxIcon.Question, true);
			}
			else {
				ret = m_confirmUnzipOverwriteAnswer;
			}
			return ret == DialogResultEx.Yes;
		}

		/// <summary>
		/// Joins args from startIndex onward with single spaces, e.g. C:\My and Files from index 1
		/// give C:\My Files. An index past the end yields an empty string.
		/// </summary>
		private static string combineArgs(string[] args, int startIndex) {
			string ret = string.Empty;
			if (startIndex < args.Length) {
				for (int i = startIndex; i < args.Length; i++) {
					ret += " " + args[i];
				}
				ret = ret.Trim();
			}

			return ret;
		}
		#endregion

		#region Crypt/Decrypt Events
		private void ZipProgress(object sender, long SoFar, long Total) {
			if (ZipProgressUpdated != null) {
				ZipProgressUpdated(this, SoFar, Total);
			}
		}

		/// <summary>
		/// Shared by encryption and decryption, so subscribers cannot tell from the event which
		/// operation is reporting.
		/// </summary>
		private void CryptProgress(object sender, long SoFar, long Total) {
			if (CryptProgressUpdated != null) {
				CryptProgressUpdated(this, SoFar, Total);
			}
		}

		private void UnZipFileProgress(object sender, long SoFar, long Total) {
			if (UnZipFileProgressUpdated != null) {
				UnZipFileProgressUpdated(this, SoFar, Total);
			}
		}

		public void ZipFileProgress(object sender, long SoFar, long Total) {
			if (ZipFileProgressUpdated != null) {
				ZipFileProgressUpdated(this, SoFar, Total);
			}
		}

		private void ProgressMessageUpdated(object sender, string message) {
			OnProgressMessage(message);
		}
		#endregion

		#region Progress Display
		public virtual void OnProgressMessage(string message) {
			if (this.ProgressMessage != null) {
				ProgressMessage(this, message);
			}
		}

		/// <summary>
		/// Forwards the FtpClient as sender, unlike the other relays, which pass this object.
		/// </summary>
		public virtual void OnFtpProgress(FtpClient sender, long transferred, long total, string localFileName, double bytesPerSecond, TimeSpan remaining) {
			if (FtpProgress != null) {
				FtpProgress(sender, transferred, total, localFileName, bytesPerSecond, remaining);
			}
		}
		#endregion
		
		#region IDisposable Members
		/// <summary>
		/// Detaches the handlers added by the form constructor. Removing with new delegate
		/// instances works because delegates compare equal by target and method. A crypt thread
		/// that is already running is left as it is.
		/// </summary>
		public void Dispose() {
			if (!disposed) {
				if (m_oDecryption != null) {
					m_oDecryption.DecryptFileDone -= new DecryptFileDoneHandler(Decryption_DecryptFileDone);
					m_oDecryption.DecryptFileProgress -= new DecryptFileProgressHandler(CryptProgress);
					m_oDecryption = null;
				}

				if (m_oEncryption != null) {
					m_oEncryption.EncryptFileDone -= new EncryptFileDoneHandler(Encryption_EncryptFileDone);
					m_oEncryption.EncryptFileProgress -= new EncryptFileProgressHandler(CryptProgress);
					m_oEncryption = null;
				}

				disposed = true;
			}
		}
		#endregion
	}
}
