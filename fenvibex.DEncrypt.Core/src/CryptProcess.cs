using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;

namespace fenvibex.DEncrypt.Core
{
	public class CryptProcess : IDisposable
	{
		#region Private class variables
		fenvibex.DataTools.CSecurity m_Sec = null;
		private bool LogInfoMessages { get; set; } = true;
		private FtpClient m_ftpClient;
		#endregion

		#region Public class properties
		private bool disposed { get; set; }
		private string CryptKey { get; set; }
		public List<string> IncludeFilePatterns { get; private set; }
		public List<string> ExcludeFilePatterns { get; private set; }
		public List<string> CopyOnlyFilePatterns { get; private set; }
		public AutomationEntry Settings { get; private set; }
		public List<Exception> ProcessExceptions { get; private set; } = new List<Exception>();
		public string DestinationFolder { get; private set; } = string.Empty;
		public string RootFolder { get; private set; } = string.Empty;
		private bool InPlace { get; set; }

		// Note: this property represents the app encompassing this class.  This class now supports being called from either DEncrypt (GUI) as well as DEncrypt.Service (background service).
		// Because of the way they operate, they need to have some minor differences to support as such.  Not only does the web service need to call back the encrypted file info, it also needs
		// to have its encryption/decryption process separated from the upload process, so that the files can be passed back up to the website properly.
		private EncryptionApp App { get; set; }
		#endregion


		#region Class constructor and destructor

		/// <summary>
		/// This constructor is for the service to call back all of the file encryption information after all it's files have been encrypted (but not necessarily sent via FTP)
		/// </summary>
		/// <param name="entry"> </param>
		/// <param name="app"></param>
		public CryptProcess( AutomationEntry entry, EncryptionApp app, bool logInfoMessages = true ) : this( entry, logInfoMessages )
		{
			App = app;
		}

		/// <summary>
		/// This constructor is for the app (GUI) to use.
		/// </summary>
		/// <param name="entry"></param>
		public CryptProcess( AutomationEntry entry, bool logInfoMessages = true )
		{
			Settings = entry;
			LogInfoMessages = logInfoMessages;

			CopyOnlyFilePatterns = new List<string>();
			if ( !string.IsNullOrEmpty( entry.FilePatterns_CopyOnly ) )
			{
				foreach ( string s in entry.FilePatterns_CopyOnly.Split( new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries ) )
				{
					CopyOnlyFilePatterns.Add( s.Trim() );
				}
			}

			IncludeFilePatterns = new List<string>();
			if ( !string.IsNullOrEmpty( entry.FilePatterns_Include ) )
			{
				foreach ( string s in entry.FilePatterns_Include.Split( new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries ) )
				{
					IncludeFilePatterns.Add( s.Trim() );
				}
			}

			ExcludeFilePatterns = new List<string>();
			if ( !string.IsNullOrEmpty( entry.FilePatterns_Exclude ) )
			{
				foreach ( string s in entry.FilePatterns_Exclude.Split( new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries ) )
				{
					ExcludeFilePatterns.Add( s.Trim() );
				}
			}

			construct( entry.EncryptionKey, entry.RootFolder, entry.DestinationFolder );
		}

		private void construct( string Key, string SourceFolder, string DestFolder )
		{
			CryptKey = Key;
			if ( string.IsNullOrEmpty( Key ) )
			{
				CryptKey = EncryptionApp.DefaultKey;
			}

			RootFolder      = SourceFolder;
			DestinationFolder = DestFolder;
			m_Sec             = new fenvibex.DataTools.CSecurity();

			createFtpClient();
		}

		// Creates the FTP client if the settings so require.  This can be done multiple times as the FTP client can (or already) exist
		// and is being recreated to retry a connection or something.
		private bool createFtpClient()
		{
			// Each call replaces any current client. The retry loop in sendFiles depends on this
			// to get a fresh connection.
			if ( m_ftpClient != null )
			{
				m_ftpClient.Disconnect();
				m_ftpClient.Dispose();
				m_ftpClient = null;
			}

			if ( Settings.FtpFiles && Settings.FtpSite != null )
			{
				if ( EncryptionApp.DebugMode )
				{
					AppLog.WriteLine( string.Format( "Creating FTP Client: {0}:pwd@{1}, UsePassive={2}", Settings.FtpSite.UserName, Settings.FtpSite.Server, Settings.FtpSite.UsePassiveMode ), false, EventLogEntryType.Information, LogInfoMessages );
				}
				// The client is made only when FTP is on and a site is set. Otherwise m_ftpClient
				// stays null and sendFiles does nothing.
				m_ftpClient = new FtpClient( string.Empty, Settings.FtpSite.Server, Settings.FtpSite.UserName, Settings.FtpSite.Password, Settings.FtpSite.UseSFTP, Settings.FtpSite.SshKey );
				m_ftpClient.TransferProgress += ftpClient_TransferProgress;
				return true;
			}

			return false;
		}

		// Routes the FTP client progress back along to the owning app
		private void ftpClient_TransferProgress( FtpClient sender, long transferred, long total, string localFileName, double bytesPerSecond, TimeSpan remaining )
		{
			if ( App != null )
			{
				App.OnFtpProgress( sender, transferred, total, localFileName, bytesPerSecond, remaining );
			}
		}

		#endregion

		#region Class properties
		// Determines whether a source file should be deleted after processing it (and if so, which one it is that should be deleted)
		private bool RemoveOriginalFile
		{
			get
			{
				// In place, originals are removed only when encrypting source files. Otherwise
				// RemoveSourceFiles alone decides.
				return ( InPlace && Settings.EncryptSourceFiles && Settings.RemoveSourceFiles ) || ( !InPlace && Settings.RemoveSourceFiles );
			}
		}

		private bool RemoveEncryptedFile
		{
			get
			{
				// When target and source differ and source files are not encrypted, the .enc left
				// beside the source is only a working copy, so it is removed once it has been
				// copied to the target.
				return ( !InPlace && !Settings.EncryptSourceFiles );
			}
		}

		#endregion


		#region Public methods
		/// <summary>
		/// Starts the encryption process on the given folder.  Files in the root folder are processed and any sub folders are processed recursively.
		/// </summary>
		public void Run()
		{
			ProcessExceptions.Clear();
			DirectoryInfo destInfo = new DirectoryInfo( DestinationFolder );
			DirectoryInfo rootInfo = new DirectoryInfo( RootFolder );

			// InPlace compares full paths, so relative and absolute forms of the same folder count
			// as the same folder.
			InPlace = ( destInfo.FullName == rootInfo.FullName );

			// An empty include list defaults to "*.enc" when decrypting and to everything
			// otherwise.
			if ( IncludeFilePatterns.Count == 0 )
			{
				if ( Settings.Process == ProcessType.Decrypt )
				{
					IncludeFilePatterns.Add( "*.enc" );
				}
				else
				{
					IncludeFilePatterns.Add( "*" );
				}
			}

			List<string> fileList = new List<string>();
			List<string> filesToFtp = new List<string>();


			// If the files are to be compressed, but they are all to be saved as a single zip file, then do that compression first.
			if ( Settings.CompressFiles && ( Settings.Process == ProcessType.Encrypt ) && Settings.CompressSingleZip )
			{
				// The single zip is built in the temp folder so it is not swept into its own
				// archive. It is then moved into RootFolder, where it is treated as the only file
				// to process.
				string zipFile = Path.Combine( Path.GetTempPath(), Path.GetFileName( RootFolder ) ) + ".zip";
				bool archiveCreated = false;
				List<string> archivedFiles = null;

				try
				{
					// Note we are calling EncryptionApp.CreateZipFile, not fenvibex.FileTools.CompareTools.CreateZipFile
					// EncryptionApp's version uses progress callbacks to "trick" the system into updating progress
					// while a zip file is being created.
					if ( App != null )
					{
						archivedFiles = App.CreateZipFile( zipFile, RootFolder, IncludeFilePatterns, ExcludeFilePatterns, Settings.RecurseSubdirectories );
					}
					else
					{
						EncryptionApp eApp = new EncryptionApp();
						archivedFiles = eApp.CreateZipFile( zipFile, RootFolder, IncludeFilePatterns, ExcludeFilePatterns, Settings.RecurseSubdirectories );
					}

					// The zip counts as done only when the file exists and the list of archived
					// files came back. Only files on that list are deleted as originals.
					archiveCreated = File.Exists( zipFile ) && archivedFiles != null;
				}
				catch ( Exception ex )
				{
					string errMsgA = "Error trying to create the zip file for folder '" + RootFolder + "'." + Environment.NewLine + "Cannot complete the encryption process!" + Environment.NewLine + "Exception message: " + ex.Message;
					ProcessExceptions.Add( new Exception( errMsgA, ex ) );
					AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
					return;
				}

				if ( archiveCreated )
				{
					// Remove the original files now if they are to go (and only if they exist in the zip file properly)
					foreach ( string s in archivedFiles )
					{
						if ( RemoveOriginalFile )
						{
							try
							{
								File.Delete( s );
							}
							catch ( Exception ex )
							{
								string errMsgA = "Could not delete original, unencrypted file '" + s + "': " + ex.Message;
								ProcessExceptions.Add( new Exception( errMsgA, ex ) );
								AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
							}
						}
					}

					string movedZip = Path.Combine( RootFolder, Path.GetFileName( zipFile ) );
					if ( File.Exists( movedZip ) )
					{
						File.Delete( movedZip );
					}

					File.Move( zipFile, movedZip );

					fileList.Clear();
					fileList.Add( movedZip );
				}
				else
				{
					AppLog.WriteLine( "The file zipping/compression process did not complete successfully, halting backup.", !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
					return;
				}
			}
			else
			{
				fileList = getFileList( RootFolder );
			} // Compress into single zip file

			List<string> excludedPatterns = new List<string>();
			for ( int ix = 0; ix < fileList.Count; ix++ )
			{
				string originalFile = fileList[ ix ];
				FileInfo fileInfo = new FileInfo( originalFile );
				string destFolder = getDestinationFolderForFile( originalFile ); // Note: this creates the destination folder where needed

				string sourceFile = originalFile;
				string destFile = string.Empty;

				try
				{
					if ( Settings.Process == ProcessType.Encrypt )
					{
						if ( Settings.CompressFiles && !Settings.CompressSingleZip ) // Note: if CompressSingleZip is true, then this should not be processed as we already did it earlier
						{
							// "report.txt" becomes "report_txt.zip". A name with no extension
							// becomes "report_.zip".
							string newZip = Path.GetFileNameWithoutExtension( sourceFile ) + "_" + Path.GetExtension( sourceFile ).TrimStart( '.' ) + ".zip";
							newZip = Path.Combine( Path.GetDirectoryName( sourceFile ), newZip );
							bool zipped = ( App ?? new EncryptionApp() ).CreateZipFile( sourceFile, newZip, ix, fileList.Count );

							if ( zipped )
							{
								sourceFile = newZip;
							}
						}

						// The file to copy is a zip: the single zip of the folder, or this file's own zip.
						bool zipMade = Settings.CompressFiles && ( Settings.CompressSingleZip || sourceFile != originalFile );
						bool encryptInTempFolder = false;
						if ( Settings.EncryptFiles )
						{
							destFile = sourceFile + ".enc";

							// When editing in place and keeping several versions, the file is
							// encrypted in temp. This stops the fresh .enc from landing on the
							// target name before copyAndCycleFiles can rename the old one to a
							// dated version.
							if ( InPlace && Settings.VersionsToKeep > 1 )
							{
								destFile = Path.Combine( Path.GetTempPath(), destFile.Substring( destFile.LastIndexOf( Path.DirectorySeparatorChar ) + 1 ) );
								encryptInTempFolder = true;
							}

							if ( App != null )
							{
								// The app version also gets the original path, for its own
								// reporting.
								App.EncryptFile( originalFile, sourceFile, destFile, CryptKey );
							}
							else
							{
								m_Sec.EncryptFile( sourceFile, destFile, CryptKey, true );
							}
						}
						else if ( zipMade )
						{
							destFile = sourceFile;
						}


						if ( File.Exists( destFile ) )
						{
							if ( zipMade && sourceFile != destFile )
							{
								try
								{
									File.Delete( sourceFile );
								}
								catch ( Exception ex )
								{
									string errMsgA = "Could not delete the compressed file '" + originalFile + "' after encrypting it: " + ex.Message;
									ProcessExceptions.Add( new Exception( errMsgA, ex ) );
									AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
								}
								fileInfo = new FileInfo( destFile );
							}
							resetFileTimes( destFile, fileInfo );

							if ( !Settings.CompressSingleZip && RemoveOriginalFile )
							{
								try
								{
									File.Delete( originalFile );
								}
								catch ( Exception ex )
								{
									AppLog.WriteLine( "Could not delete original, unencrypted file '" + originalFile + "': " + ex.Message, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
								}
							}
						}

						// Files handled here are kept out of the later copy-only pass.
						excludedPatterns.Add( destFile );
						// A temp .enc is always removed after copying, since it is not a real
						// backup copy.
						destFile = copyAndCycleFiles( destFolder, destFile, fileInfo.LastWriteTime, RemoveEncryptedFile || encryptInTempFolder );
						if ( Settings.FtpFiles && File.Exists( destFile ) )
						{
							filesToFtp.Add( destFile );
						}
					}
					else if ( Settings.Process == ProcessType.Decrypt )
					{
						// Removes the last four characters, which are taken to be ".enc".
						// destFolder already ends with a separator.
						destFile = destFolder + fileInfo.Name.Substring( 0, fileInfo.Name.Length - 4 );

						try
						{
							if ( App != null )
							{
								App.DecryptFile( sourceFile, destFile, CryptKey );
							}
							else
							{
								m_Sec.DecryptFile( sourceFile, destFile, CryptKey, true );
							}
						}

						catch ( fenvibex.DataTools.CSecurity.HashInvalidException ex )
						{
							string errMsgA = ex.Message + " Decrypted file: '" + destFile + "'";
							ProcessExceptions.Add( new Exception( errMsgA, ex ) );
							AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Warning, LogInfoMessages );
						}

						if ( File.Exists( destFile ) )
						{
							try
							{
								File.SetCreationTime( destFile, fileInfo.CreationTime );
								File.SetLastAccessTime( destFile, fileInfo.LastAccessTime );
								File.SetLastWriteTime( destFile, fileInfo.LastWriteTime );
							}
							catch { }
						}
					}
				}
				catch ( ThreadAbortException )
				{
					if ( App != null )
					{
						App.AbortCryptThread();
					}

					// After an abort, a partial output is deleted only if the input still exists,
					// so the data is not lost.
					if ( !string.IsNullOrEmpty( destFile ) && File.Exists( destFile ) && File.Exists( originalFile ) )
					{
						File.Delete( destFile );
					}
				}
				catch ( Exception ex )
				{
					string errMsgA = "Occurred while trying to process file '" + originalFile + "' (src=" + sourceFile + ";dest=" + destFile + "): " + ex.ToString();
					ProcessExceptions.Add( new Exception( errMsgA, ex ) );
					AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
				}
			}

			// Process the "copy only" files...
			processCopyOnly( RootFolder, ref filesToFtp, excludedPatterns );

			// Send files via FTP if they need it (zip)
			if ( filesToFtp.Count > 0 )
			{
				try
				{
					string ftpRoot = Path.GetFullPath( DestinationFolder ).TrimEnd( Path.DirectorySeparatorChar );
					foreach ( string ftpDir in filesToFtp.Select( f => Path.GetDirectoryName( Path.GetFullPath( f ) ) ).Distinct().ToList() )
					{
						// A fresh client per folder starts from the login folder, so remote paths resolve the same way each time.
						createFtpClient();
						sendFiles( ftpRoot, ftpDir, filesToFtp.FindAll( f => Path.GetDirectoryName( Path.GetFullPath( f ) ) == ftpDir ) );
					}
				}
				catch ( ThreadAbortException taex )
				{
					ProcessExceptions.Add( new Exception( "Operation is being cancelled.", taex ) );
				}
				catch ( Exception ex )
				{
					ProcessExceptions.Add( new Exception( "An exception occurred when attempting to send files via FTP: " + ex.Message, ex ) );
				}
			}
		}

		/// <summary>
		/// Asynchronously start the encryption process
		/// </summary>
		public void RunAsync()
		{
			// This is a foreground thread, so the process stays alive until the backup finishes.
			Thread processThread = new Thread( Run ) { IsBackground = false };
			processThread.Start();
		}

		#endregion

		#region Private file methods
		// Gets a list of the "to be backed up" files
		private List<string> getFileList( string rootFolder )
		{
			List<string> retVal = new List<string>();

			// Add the files we should include (skipping any that are excluded either due to pattern matching or being a "copy only" file)
			foreach ( string pattern in IncludeFilePatterns )
			{
				string[] fileList = null;
				try
				{
					fileList = Directory.GetFiles( rootFolder, pattern );
				}
				catch ( Exception ex )
				{
					string errMsgA = "Could not get list of files in '" + rootFolder + "': " + ex.Message;
					ProcessExceptions.Add( new Exception( errMsgA, ex ) );
					AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Warning, LogInfoMessages );
				}

				if ( fileList != null )
				{
					// Exclusions are rebuilt for each include pattern. This keeps copy-only files
					// out of the encrypt pass as well. A file matched by two include patterns is
					// added twice.
					ArrayList excludedFiles = new ArrayList();

					foreach ( string s in ExcludeFilePatterns )
					{
						foreach ( string xs in Directory.GetFiles( rootFolder, s ) )
						{
							excludedFiles.Add( xs );
						}
					}

					foreach ( string s in CopyOnlyFilePatterns )
					{
						foreach ( string xs in Directory.GetFiles( rootFolder, s ) )
						{
							excludedFiles.Add( xs );
						}
					}

					// Don't add files that are to be excluded
					foreach ( string s in fileList )
					{
						if ( !excludedFiles.Contains( s ) )
							retVal.Add( s );
					}
				}
			}

			// Add "standard" files - this reads all files in the "base" directory first, and then subdirectories secondarily
			if ( Settings.RecurseSubdirectories )
			{
				string[] subFolders = null;
				try
				{
					subFolders = Directory.GetDirectories( rootFolder );
				}
				catch ( Exception ex )
				{
					string errMsgA = "Could not get list of directories in '" + rootFolder + "': " + ex.Message;
					ProcessExceptions.Add( new Exception( errMsgA, ex ) );
					AppLog.WriteLine( errMsgA, !Settings.CommandLine, EventLogEntryType.Warning, LogInfoMessages );
				}

				if ( subFolders != null )
				{
					foreach ( string s in subFolders )
					{
						retVal.AddRange( getFileList( s ) );
					}
				}
			}

			return retVal;
		}

		// Processes the "copy only" files
		private void processCopyOnly( string rootFolder, ref List<string> filesToFtp, List<string> excludeFiles )
		{
			// Copy-only files are skipped when editing in place, because copying them onto
			// themselves would do nothing.
			if ( !InPlace && CopyOnlyFilePatterns != null )
			{
				foreach ( string pattern in CopyOnlyFilePatterns )
				{
					List<string> copyOnlyFiles = new List<string>();
					foreach ( string f in Directory.GetFiles( rootFolder, pattern ) )
					{
						// .sha files are copied only alongside their .enc file, below.
						if ( Path.GetExtension( f ) != ".sha" && !excludeFiles.Contains( f ) )
						{
							copyOnlyFiles.Add( f );
						}
					}

					foreach ( string f in copyOnlyFiles )
					{
						try
						{
							string destFolder  = getDestinationFolderForFile( f );
							DateTime writeTime = File.GetLastWriteTime( f );
							string destFile    = copyAndCycleFiles( destFolder, f, writeTime, RemoveOriginalFile );
							if ( Settings.FtpFiles && File.Exists( destFile ) )
							{
								filesToFtp.Add( destFile );
							}

							// Get the associated hash file (if applicable)
							string hashFile = f.Substring( 0, f.Length - 3 ) + "sha";
							if ( ( Path.GetExtension( f ) == ".enc" ) && File.Exists( hashFile ) )
							{
								destFile = copyAndCycleFiles( destFolder, hashFile, writeTime, RemoveOriginalFile );
								if ( Settings.FtpFiles && File.Exists( destFile ) )
								{
									filesToFtp.Add( destFile );
								}
							}
						}
						catch { } // No error should be shown if a copy only couldn't work for some reason (corrupted file?)
					}
				}

				// Process any subdirectories as well
				if ( Settings.RecurseSubdirectories )
				{
					string[] subFolders = null;
					try
					{
						subFolders = Directory.GetDirectories( rootFolder );
					}
					catch ( Exception ex )
					{
						string errMsg = "Could not get list of directories in '" + rootFolder + "': " + ex.Message;
						ProcessExceptions.Add( new Exception( errMsg, ex ) );
						AppLog.WriteLine( errMsg, !Settings.CommandLine, EventLogEntryType.Warning, LogInfoMessages );
					}

					if ( subFolders != null )
					{
						foreach ( string s in subFolders )
						{
							processCopyOnly( s, ref filesToFtp, excludeFiles );
						}
					}
				}
			}
		}

		private string getDestinationFolderForFile( string file )
		{
			// This mirrors the file's path under RootFolder into DestinationFolder. Replace
			// affects every occurrence of RootFolder, so the path is expected to start with it.
			// The result always ends with a separator.
			string destFolder = Path.Combine( DestinationFolder, Path.GetDirectoryName( file ).Replace( RootFolder, "" ).TrimStart( Path.DirectorySeparatorChar ) );
			if ( !destFolder.EndsWith( Path.DirectorySeparatorChar.ToString() ) )
			{
				destFolder = destFolder + Path.DirectorySeparatorChar.ToString();
			}

			if ( !Directory.Exists( destFolder ) )
			{
				Directory.CreateDirectory( destFolder );
			}

			return destFolder;
		}

		private void CreateDirectoryRecursive( FtpClient ftpClient, string path )
		{
			// This walks up to the first existing parent, then creates each level downward.
			string parent = path.TrimEnd( '/' );
			parent = parent.LastIndexOf( '/' ) > 0 ? parent.Substring( 0, parent.LastIndexOf( '/' ) ) : string.Empty;
			if ( !string.IsNullOrEmpty( parent ) && !ftpClient.DirectoryExists( parent ) )
			{
				CreateDirectoryRecursive( ftpClient, parent );
			}

			if ( !ftpClient.DirectoryExists( path ) )
			{
				ftpClient.CreateDirectory( path );
			}
		}

		private void sendFiles( string rootFolder, string currentFolder, List<string> localFilesToSend )
		{
			// currentFolder must sit inside rootFolder, because its remaining path becomes the
			// remote subfolder.
			if ( m_ftpClient != null && Directory.Exists( rootFolder ) && Directory.Exists( currentFolder ) && currentFolder.StartsWith( rootFolder ) )
			{
				string ftpFolder = Settings.FtpFolder;
				if ( !string.IsNullOrEmpty( ftpFolder ) && !ftpFolder.EndsWith( "/" ) )
				{
					ftpFolder += "/";
				}
				// A Windows subpath such as "\sub\dir" is turned into "sub/dir" and added to
				// FtpFolder.
				string subFolder = currentFolder.Remove( 0, rootFolder.Length );
				if ( !string.IsNullOrWhiteSpace( subFolder ) )
				{
					subFolder = subFolder.TrimStart( Path.DirectorySeparatorChar );
					subFolder = subFolder.TrimEnd( Path.DirectorySeparatorChar );
					if ( !string.IsNullOrWhiteSpace( subFolder ) )
					{
						ftpFolder += subFolder.Replace( Path.DirectorySeparatorChar, '/' );
					}
				}

				if ( !string.IsNullOrEmpty( ftpFolder ) )
				{
					try
					{
						if ( !m_ftpClient.DirectoryExists( ftpFolder ) )
						{
							CreateDirectoryRecursive( m_ftpClient, ftpFolder );
						}

						m_ftpClient.SetWorkingFolder( ftpFolder );
					}
					catch ( Exception ex )
					{
						string errMsg = "An error occurred trying to set the working directory to '" + ftpFolder + "'." + Environment.NewLine + "The backup can NOT complete." + Environment.NewLine + Environment.NewLine + "Exception: " + ex.ToString();
						ProcessExceptions.Add( new Exception( errMsg, ex ) );
						AppLog.WriteLine( errMsg, false, EventLogEntryType.Error, false );
						return;
					}
				}

				// Repeatedly connect/send for a decent amount of time
				Exception ftpException = null;
				List<string> filesToDelete = new List<string>();
				foreach ( string sendFile in localFilesToSend )
				{
					bool uploaded = false;
					Exception sendException = null;
					int retries = 0;
					// Each file gets up to three tries, five seconds apart. If the client cannot
					// be recreated, the retries end at once.
					while ( !uploaded && retries < 3 )
					{
						fenvibex.DataTools.Ftp.FtpState sendInfo = null;
						try
						{
							// Overwrite only on a retry, since a failed try may have left a
							// partial remote file.
							bool overwrite = sendException != null;
							m_ftpClient.UploadFile( sendFile, overwrite );
							uploaded = true;
						}
						catch ( Exception ex )
						{
							sendException = ex;
							retries++;

							// If a connection problem, recreate the connection.
							if ( !createFtpClient() )
							{
								retries = 3;
							}
						}

						// The ftp file send routine here doesn't really report much in the way of explanation as to
						// why the connection failed/what has happened, so this shows it (outputs as debug messages)
						if ( !uploaded && retries < 3 )
						{
							if ( EncryptionApp.DebugMode )
							{
								string debugMsg = "Error sending files via FTP.";
								if ( sendInfo != null )
								{
									debugMsg += string.Format( "{0}Operation Exception: {1}{0}Status Code: {2}{0}Status Description: {3}", Environment.NewLine, sendInfo.OperationException == null ? "<none>" : sendInfo.OperationException.ToString(), sendInfo.StatusCode.ToString(), sendInfo.StatusDescription );
									if ( ( sendInfo.OperationException != null ) && ( sendInfo.OperationException is WebException ) )
									{
										debugMsg += string.Format( "{0}Web Exception Status: {1}", Environment.NewLine, ( sendInfo.OperationException as WebException ).Status );
									}
								}
								if ( sendException != null )
								{
									debugMsg += string.Format( "{0}Exception: {1}", Environment.NewLine, sendException.ToString() );
								}
								AppLog.WriteLine( debugMsg, false, EventLogEntryType.Error, LogInfoMessages );
							}

							System.Threading.Thread.Sleep( 5000 );
						}
					}

					// The same exception is logged once instead of once for every remaining file.
					if ( !uploaded && ( ftpException != sendException ) )
					{
						string errMsg = "An error occurred while trying to send '" + sendFile + "' via FTP." + Environment.NewLine + sendException.ToString();
						ProcessExceptions.Add( new Exception( errMsg, sendException ) );
						AppLog.WriteLine( errMsg, false, EventLogEntryType.Error, LogInfoMessages );
						ftpException = sendException;
					}

					// Keeping zero versions means the remote copy is the backup, so the local copy
					// goes once it has been uploaded.
					if ( uploaded && ( Settings.VersionsToKeep == 0 ) )
					{
						filesToDelete.Add( sendFile );
					}
				}

				// If successfully FTP'ed up, and keep versions is 0.. delete the files from local drive
				try
				{
					foreach ( string s in filesToDelete )
					{
						File.Delete( s );
					}
				}
				catch { }
			}
		}

		private void resetFileTimes( string targetFile, FileInfo sourceFile )
		{
			if ( File.Exists( targetFile ) )
			{
				try
				{
					File.SetCreationTime( targetFile, sourceFile.CreationTime );
					File.SetLastAccessTime( targetFile, sourceFile.LastAccessTime );
					File.SetLastWriteTime( targetFile, sourceFile.LastWriteTime );
				}
				catch { }
			}
		}
		private void resetFileTimes( string targetFile, string sourceFile )
		{
			if ( File.Exists( sourceFile ) )
			{
				resetFileTimes( targetFile, new FileInfo( sourceFile ) );
			}
		}

		private string getFileNameWithDate( string fileName, DateTime useDateTime )
		{
			DateTime fileChange = ( useDateTime == DateTime.MinValue ? DateTime.Now : useDateTime ); 
			string retVal = getBaseFileName( fileName );
			string ext = getFullFileExtension( fileName );

			return retVal + string.Format( "_{0:yyyyMMddHHmm}", fileChange ) + ext;
		}

		/// <summary>
		/// Returns the base (no extension) file name for the given file (supports the .enc.sha way of adding the hash to the encrypted file name)
		/// </summary>
		private string getBaseFileName( string fileName )
		{
			string ext = Path.GetExtension( fileName );
			string retVal = Path.GetFileNameWithoutExtension( fileName );
			if ( ( ext == ".enc" ) || ( ext == ".sha" ) )
			{
				retVal = Path.GetFileNameWithoutExtension( retVal );
			}

			return Path.GetDirectoryName( fileName ) + Path.DirectorySeparatorChar + retVal;
		}

		/// <summary>
		/// Returns the "full" file extension for the given file (there can be ".sha" extension *after* the main extension)
		/// </summary>
		private string getFullFileExtension( string fileName )
		{
			string retVal = Path.GetExtension( fileName );
			if ( ( retVal == ".enc" ) || ( retVal == ".sha" ) )
			{
				retVal = Path.GetExtension( Path.GetFileNameWithoutExtension( fileName ) ) + retVal;
			}

			return retVal;
		}

		private DateTime getTargetFileDateFromName( string targetFile )
		{
			DateTime retVal = DateTime.MinValue;

			string file = getBaseFileName( targetFile );
			if ( Regex.IsMatch( file, "^.+_[\\d]{12}(Monthly)?$" ) )
			{
				file = file.Substring( file.LastIndexOf( "_" ) + 1 );
				// The trailing 12 digits are yyyyMMddHHmm and are rebuilt as "MM/dd/yyyy HH:mm"
				// for en-US parsing, e.g. "_202403051430" gives 5 March 2024 14:30. A match that
				// fails to parse falls back to the file's write time below.
				if ( !DateTime.TryParse( file.Substring( 4, 2 ) + "/" + file.Substring( 6, 2 ) + "/" + file.Substring( 0, 4 ) + " " + file.Substring( 8, 2 ) + ":" + file.Substring( 10, 2 ), new CultureInfo( "en-US" ), DateTimeStyles.None, out retVal ) )
				{
					retVal = DateTime.MinValue;
				}
			}

			if ( retVal == DateTime.MinValue )
			{
				// Will still need to limit the file time to minute precision
				retVal = File.GetLastWriteTime( targetFile );
				// Seconds are dropped so a time read from disk compares the same way as one parsed
				// from a name, which only carries minutes.
				retVal = new DateTime( retVal.Year, retVal.Month, retVal.Day, retVal.Hour, retVal.Minute, 0 );
			}

			return retVal;
		}

		private string copyAndCycleFiles( string destFolder, string sourceFile, DateTime sourceFileDate, bool removeSourceFile )
		{
			string retVal = string.Empty;
			if ( !string.IsNullOrEmpty( sourceFile ) && File.Exists( sourceFile ) )
			{
				try
				{
					// Get the target file
					string destFile   = Path.Combine( destFolder, Path.GetFileName( sourceFile ) );
					bool copySkipped  = false;

					if ( File.Exists( destFile ) )
					{
						// See if change date is within a minute of each other.  If so, don't do anything (or don't overwrite the file anyway).  This is to account for slight changes
						// in file modify times due to the encrypt/decrypt process
						if ( Math.Abs( sourceFileDate.Subtract( getTargetFileDateFromName( destFile ) ).TotalSeconds ) < 60 )
						{
							copySkipped = true;
						}
						else
						{
							// The current target is renamed to a dated copy before being
							// overwritten, e.g. "a.txt.enc" becomes "a_202403051430.txt.enc". If
							// that dated name already exists, the target is simply overwritten and
							// no version is cycled.
							string cycleFile = getFileNameWithDate( destFile, File.GetLastWriteTime( destFile ) );

							if ( !File.Exists( cycleFile ) )
							{
								File.Move( destFile, cycleFile );
							}
						}
					}


					// The copy still runs when it was skipped but the source is about to be
					// removed, so the only copy never goes away without reaching the target.
					if ( !copySkipped || removeSourceFile )
					{
						File.Copy( sourceFile, destFile, true );
						resetFileTimes( destFile, sourceFile );
					}


					if ( File.Exists( destFile ) )
					{
						retVal = destFile;

						// If we should remove the source file, do it now
						if ( removeSourceFile && ( destFile != sourceFile ) )
						{
							try
							{
								File.Delete( sourceFile );
							}
							catch ( Exception ex )
							{
								string errMsg = "Could not delete original file '" + sourceFile + "' after copying to target folder: " + ex.Message;
								ProcessExceptions.Add( new Exception( errMsg, ex ) );
								AppLog.WriteLine( errMsg, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
							}
						}

						// Delete all but the last X versions of the backed up file - we'll use the file extension as part of our filter (some files can have multiple extensions)
						if ( ( Settings.VersionsToKeep > 0 ) || Settings.KeepMonthlyFiles )
						{
							string fileExtension = getFullFileExtension( destFile );
							// The lookup is built from the base name plus the full extension, e.g.
							// "a*.txt.enc", so dated versions match but files with another inner
							// extension do not.
							string fileLookup    = Path.GetFileName( getBaseFileName( destFile ) + "*" + fileExtension );

							SortedList<DateTime, string> archivedFiles = new SortedList<DateTime, string>();
							string monthlyFile = string.Empty;

							foreach ( string s in Directory.GetFiles( destFolder, fileLookup ) )
							{
								// Only this file and its dated or monthly versions are counted.
								if ( !Regex.IsMatch( Path.GetFileName( getBaseFileName( s ) ), "^" + Regex.Escape( Path.GetFileName( getBaseFileName( destFile ) ) ) + "(_[\\d]{12}(Monthly)?)?$", RegexOptions.IgnoreCase ) || !string.Equals( getFullFileExtension( s ), fileExtension, StringComparison.OrdinalIgnoreCase ) )
								{
									continue;
								}
								if ( Regex.IsMatch( s, "^.+_[\\d]{12}Monthly" + fileExtension.Replace( ".", "\\." ) + "$", RegexOptions.IgnoreCase ) )
								{
									monthlyFile = s;
								}
								else
								{
									DateTime fileDate = getTargetFileDateFromName( s );
									// Two versions with the same minute count as duplicates, and
									// any extra one is deleted.
									if ( !archivedFiles.ContainsKey( fileDate ) )
									{
										archivedFiles.Add( fileDate, s );
									}
									else
									{
										try
										{
											File.Delete( s );
										}
										catch { }
									}
								}
							}

							if ( Settings.KeepMonthlyFiles )
							{
								string monthlyCandidate = string.Empty;
								DateTime monthlyCandidateDate = DateTime.MinValue;

								foreach ( DateTime key in archivedFiles.Keys )
								{
									// SortedList keys ascend, so this settles on the oldest
									// archived version as the monthly candidate.
									if ( string.IsNullOrEmpty( monthlyCandidate ) || ( key < getTargetFileDateFromName( monthlyCandidate ) ) )
									{
										monthlyCandidate = archivedFiles[ key ];
										monthlyCandidateDate = key;
									}
								}

								bool createNewMonthly = !string.IsNullOrEmpty( monthlyCandidate );
								if ( !string.IsNullOrEmpty( monthlyFile ) ) // Monthly exists
								{
									// An existing monthly copy is replaced only when it is over a
									// month old and carries a different date from the candidate.
									createNewMonthly = createNewMonthly && ( getTargetFileDateFromName( monthlyFile ) < DateTime.Now.AddMonths( -1 ) ) && ( getTargetFileDateFromName( monthlyFile ) != getTargetFileDateFromName( monthlyCandidate ) );
								}
								else
								{
									// With no monthly copy yet, one is made only when the oldest
									// version is about to be trimmed away, or when only one
									// version is kept.
									createNewMonthly = createNewMonthly && ( ( archivedFiles.Count > Settings.VersionsToKeep ) || ( Settings.VersionsToKeep == 1 ) );
								}

								// Either create a monthly file, or overwrite the existing monthly file with a new one
								if ( createNewMonthly )
								{
									// Delete existing monthly file if it exists
									if ( !string.IsNullOrEmpty( monthlyFile ) )
									{
										try
										{
											File.Delete( monthlyFile );
										}
										catch { }
									}

									string newMonthly = monthlyCandidate;
									if ( !Regex.IsMatch( getBaseFileName( monthlyCandidate ), "^.+_[\\d]{12}$" ) ) // no date on end
									{
										newMonthly = getFileNameWithDate( monthlyCandidate, monthlyCandidateDate );
									}

									// "Monthly" is put right after the date, e.g.
									// "a_202403051430Monthly.txt.enc". The regexes that detect a
									// monthly copy depend on this layout.
									newMonthly = getBaseFileName( newMonthly ) + "Monthly" + getFullFileExtension( newMonthly );
									File.Copy( monthlyCandidate, newMonthly, true );
								}
							}

							if ( ( archivedFiles.Count > Settings.VersionsToKeep ) && ( Settings.VersionsToKeep > 0 ) )
							{
								// The oldest entries are deleted first. Because the sorted list
								// includes the file just copied, VersionsToKeep counts that file
								// as well. Zero means no trimming here; sendFiles handles that
								// case.
								for ( int ix = 0; ix < ( archivedFiles.Count - Settings.VersionsToKeep ); ix++ )
								{
									File.Delete( archivedFiles.Values[ ix ] );
								}
							}
						} // Cycle old files
					} // files successfully copied
				}
				catch ( Exception ex )
				{
					string errMsg = "An error occurred while trying to copy to the target folder and cycle the 'backup' files: " + ex.ToString();
					ProcessExceptions.Add( new Exception( errMsg, ex ) );
					AppLog.WriteLine( errMsg, !Settings.CommandLine, EventLogEntryType.Error, LogInfoMessages );
				}
			}

			return retVal;
		} 
		#endregion

		#region IDisposable Support
		public void Dispose()
		{
			if ( !disposed )
			{
				if ( m_ftpClient != null )
				{
					m_ftpClient.TransferProgress -= ftpClient_TransferProgress;

					try
					{
						m_ftpClient.Disconnect();
					}
					catch 
					{
					}

					m_ftpClient.Dispose();
					m_ftpClient = null;
				}

				// Dispose can be called more than once; later calls do nothing.
				disposed = true;
			}
		}
		#endregion
	}
}
