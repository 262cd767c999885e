using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using fenvibex.DataTools.Ftp;
using FluentFTP;
using Renci.SshNet;
using Renci.SshNet.Sftp;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// Wraps the FluentFTP library so that we can easily have a robust and communicative FTP client
    /// </summary>
    public class FtpClient : IDisposable
    {
        #region attributes

        /// <summary>
        /// Only one of Client and SshClient is set by the constructor; every operation checks
        /// Client first and falls back to SshClient, and does nothing when both are null.
        /// </summary>
        private FluentFTP.FtpClient Client { get; set; }

        private SftpClient SshClient { get; set; }

        /// <summary>
        /// Gets the current directory we are in
        /// </summary>
        public string WorkingFolder { get; private set; }

        #endregion attributes

        #region events

        public event TransferProgressHandler TransferProgress;

        /// <summary>
        /// The progress callbacks are bound once in the constructor to the overload matching the
        /// chosen protocol, so the same delegate is reused for every transfer.
        /// </summary>
        Action<FtpProgress> m_ftpProgress;
        Action<ulong> m_sshProgress;
        /// <summary>
        /// Shared by both protocols as the total used in progress reports; set before each transfer
        /// from the remote item size or the local file length.
        /// </summary>
        long _transferFileLength;
        string _sshTransferFileName;
        /// <summary>
        /// Start of the current SFTP transfer; speed and remaining time are only computed once this
        /// has a value.
        /// </summary>
        DateTime? _sshTransferFileStart;

        protected void OnTransferProgress(FtpProgress args)
        {
            TransferProgress?.Invoke(this, args.TransferredBytes, _transferFileLength, args.LocalPath, args.TransferSpeed, args.ETA);
        }

        /// <summary>
        /// SFTP progress only gives bytes so far, so speed and remaining time are derived here from
        /// the start time. Example: 5,000,000 of 20,000,000 bytes after 10 s gives 500,000 B/s and
        /// 30 s left.
        /// </summary>
        protected void OnTransferProgress(ulong sofar)
        {
            TimeSpan elapsed = TimeSpan.Zero;
            double speed = 0;
            if (_sshTransferFileStart.HasValue)
            {
                double esecs = DateTime.Now.Subtract(_sshTransferFileStart.Value).TotalSeconds;
                speed = esecs > 0 ? sofar / esecs : 0;

                // A tiny speed makes the remaining seconds too large for TimeSpan.FromSeconds,
                // which throws OverflowException; that case and a zero speed both report
                // TimeSpan.MaxValue as "unknown".
                try
                {
                    elapsed = speed == 0 ? TimeSpan.MaxValue : TimeSpan.FromSeconds(((double)_transferFileLength - sofar) / speed);
                }
                catch (OverflowException)
                {
                    elapsed = TimeSpan.MaxValue;
                }
            }

            TransferProgress?.Invoke(this, (long)sofar, _transferFileLength, _sshTransferFileName, speed, elapsed);
        }

        public event DownloadCompleteHandler DownloadComplete;

        protected void OnDownloadComplete(bool success, string localFileName)
        {
            DownloadComplete?.Invoke(this, success, localFileName);
        }

        public event WorkingFolderChangedHandler WorkingFolderChanged;

        protected void OnWorkingFolderChanged(string newWorkingFolder)
        {
            WorkingFolderChanged?.Invoke(this, newWorkingFolder);
        }

        public event StatusMessageHandler StatusMessage;

        protected void OnStatusMessage(string message)
        {
            StatusMessage?.Invoke(this, message);
        }

        #endregion events

        #region init

        /// <summary>
        /// Constructor that opens a connection to an FTP folder using optional credentials.
        /// </summary>
        /// <param name="startingRemoteFolder">Remote folder on the FTP server to change to immediately after logging in</param>
        /// <param name="host">FTP server address</param>
        /// <param name="user">FTP server username</param>
        /// <param name="password">FTP server password (optional)</param>
        public FtpClient(string startingRemoteFolder, string host, string user, string password = null, bool useSftp = false, string privateSshKey = null)
        {
            OnStatusMessage("Connecting...");

            try
            {
                if (useSftp)
                {
                    m_sshProgress = OnTransferProgress;

                    // A key takes precedence over password login; with a key, the password is used
                    // only as the key's passphrase.
                    if (!string.IsNullOrEmpty(privateSshKey))
                    {
                        PrivateKeyFile prv;
                        // The key text is read as ASCII bytes, so it must be a text key such as a
                        // PEM block.
                        using (MemoryStream ms = new MemoryStream(System.Text.Encoding.ASCII.GetBytes(privateSshKey)))
                        {
                            prv = new PrivateKeyFile(ms, password);
                        }

                        SshClient = new SftpClient(host, user, prv);
                    }
                    else
                    {
                        SshClient = new SftpClient(host, user, password);
                    }
                }
                else
                {
                    m_ftpProgress = OnTransferProgress;

                    Client = new FluentFTP.FtpClient(host, user, password);
                }

                // Changing folder connects first through Connect, so constructing the client
                // already opens the connection and can throw on bad host or credentials.
                this.SetWorkingFolder(startingRemoteFolder);

                OnStatusMessage("Connected.");
            }
            catch
            {
                throw;
            }
        }

        public void Connect()
        {
            if (Client != null)
            {
                if (!Client.IsConnected)
                {
                    Client.Connect();
                }
            }
            else if (SshClient != null)
            {
                if (!SshClient.IsConnected)
                {
                    SshClient.Connect();
                }
            }
        }

        #endregion init

        /// <summary>
        /// Uses binary units: below 1024 prints B/s, below 1,048,576 KB/s, otherwise MB/s. Example:
        /// 1,572,864 gives "1.50 MB/s" under a culture using a dot decimal separator.
        /// </summary>
        public static string FormatTransferSpeed(double bytesPerSecond)
        {
            string formattedSpeed;

            if (bytesPerSecond < Math.Pow(2, 20))
            {
                if (bytesPerSecond < Math.Pow(2, 10))
                {
                    formattedSpeed = string.Format ("{0:N2} B/s", bytesPerSecond);
                }
                else
                {
                    formattedSpeed = string.Format ("{0:N2} KB/s", bytesPerSecond / Math.Pow(2, 10));
                }
            }
            else
            {
                formattedSpeed = string.Format("{0:N2} MB/s", bytesPerSecond / Math.Pow(2, 20));
            }

            return formattedSpeed;
        }

        /// <summary>
        /// Changes the current active directory at the server to the specified working directory
        /// </summary>
        /// <param name="remoteFolder">The remote folder to use as the current working folder</param>
        public void SetWorkingFolder(string remoteFolder)
        {
            this.Connect();
            if (Client != null)
            {
                Client.SetWorkingDirectory(remoteFolder);
            }
            else if (SshClient != null)
            {
                SshClient.ChangeDirectory(remoteFolder);
            }
            // Reads the folder back from the server so WorkingFolder holds the resolved path
            // rather than the possibly relative argument.
            WorkingFolder = this.GetWorkingFolder();
        }

        /// <summary>
        /// Gets the current active directory at the server
        /// </summary>
        public string GetWorkingFolder()
        {
            this.Connect();
            if (Client != null)
            {
                return Client.GetWorkingDirectory();
            }
            else if (SshClient != null)
            {
                return SshClient.WorkingDirectory;
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns a value indicating whether or not the specified remote path exists.
        /// </summary>
        /// <param name="remotePath">Absolute or relative path on the FTP server to check for existance</param>
        public bool DirectoryExists(string remotePath)
        {
            this.Connect();

            if (Client != null)
            {
                return Client.DirectoryExists(remotePath);
            }
            else if (SshClient != null)
            {
                // Exists is true for any entry at the path, so an SFTP file with that name also
                // returns true here.
                return SshClient.Exists(remotePath);
            }

            return false;
        }


        /// <summary>
        /// Creates the specified directory on the server
        /// </summary>
        /// <param name="remotePath">The full name of the directory to create</param>
        public void CreateDirectory(string remotePath)
        {
            this.Connect();

            if (Client != null)
            {
                Client.CreateDirectory(remotePath);
            }
            else if (SshClient != null)
            {
                SshClient.CreateDirectory(remotePath);
            }
        }

        /// <summary>
        /// Unlike the other operations this does not call Connect first, so the client must already
        /// be connected.
        /// </summary>
        public bool Rename(string source, string dest)
        {
            bool res = false;
            if (Client != null)
            {
                // An existing destination is overwritten over FTP; the SFTP branch makes no such
                // choice.
                res = Client.MoveFile(source, dest, FtpRemoteExists.Overwrite);
            }
            else if (SshClient != null)
            {
                try
                {
                    SshClient.RenameFile(source, dest);
                    res = true;
                }
                catch (Exception ex)
                {
                    res = false;
                    throw ex;
                }
            }
            return res;
        }

        /// <summary>
        /// Deletes the specified file on the server
        /// </summary>
        /// <param name="path">The path of the file to delete</param>
        public void DeleteFile(string path)
        {
            if (Client != null)
            {
                Client.DeleteFile(path);
            }
            else if (SshClient != null)
            {
                SshClient.DeleteFile(path);
            }
        }


        /// <summary>
        /// Gets a list of files and folders in the current remote folder
        /// </summary>
        public List<FtpItem> GetListing(string remoteFolder)
        {
            // Keyed by name so the listing comes back sorted; Add throws if the server reports two
            // entries with the same name.
            SortedList<string, FtpItem> items = new SortedList<string, FtpItem>();
            this.SetWorkingFolder(remoteFolder);
            if (string.IsNullOrEmpty(WorkingFolder)) { OnStatusMessage("Retrieving remote path..."); WorkingFolder = this.GetWorkingFolder(); }

            OnStatusMessage("Getting directory listing...");

            bool upFolderHit = false;
            if (Client != null)
            {
                foreach (FtpListItem item in Client.GetListing(WorkingFolder))
                {
                    FtpItem newItem = new FtpItem(WorkingFolder, string.Empty);
                    newItem.IsDirectory = item.Type == FtpFileSystemObjectType.Directory;
                    newItem.Name = item.Name;
                    newItem.Size = item.Size;
                    newItem.Created = item.Created;
                    newItem.Modified = item.Modified;
                    if (newItem.Name == "..") { upFolderHit = true; }

                    items.Add(newItem.Name, newItem);
                }
            }
            else if (SshClient != null)
            {
                IEnumerable<SftpFile> sshFiles = SshClient.ListDirectory(WorkingFolder);
                foreach (SftpFile sshfile in sshFiles)
                {
                    FtpItem newItem = new FtpItem(WorkingFolder, string.Empty);
                    newItem.IsDirectory = sshfile.IsDirectory;
                    newItem.Name =  sshfile.Name;
                    newItem.Size = sshfile.Length;
                    // SFTP gives only a last write time here, so it stands in for both Created and
                    // Modified.
                    newItem.Created = sshfile.LastWriteTime;
                    newItem.Modified = newItem.Created;
                    if (newItem.Name == "..") { upFolderHit = true; }

                    items.Add(newItem.Name, newItem);
                }
            }

            var listing = items.Values.ToList();

            // Manually create the ".." folder entry so that we can double-click to go back
            if (!upFolderHit && WorkingFolder != "/")
            {
                FtpItem goBack = new FtpItem(WorkingFolder, "..");
                goBack.Name = "..";
                goBack.IsDirectory = true;

                listing.Insert(0, goBack);
            }

            // Raised after the listing so subscribers see the folder that was actually listed.
            OnWorkingFolderChanged(WorkingFolder);

            OnStatusMessage("Done.");

            return listing;
        }

        /// <summary>
        /// Downloads the specified file from the FTP server on a worker thread
        /// </summary>
        public void DownloadFile(string localFileName, FtpItem remoteFile)
        {
            try
            {
                this.Connect();

                // The download runs on a thread pool thread, so this returns at once and every
                // event for it fires off the caller's thread; a failure inside the work item is
                // reported through DownloadComplete with false, not thrown.
                System.Threading.ThreadPool.QueueUserWorkItem(delegate
                {
                    _transferFileLength = remoteFile.Size;
                    bool downloaded = true;

                    try
                    {
                        if (Client != null)
                        {
                            // An existing local file is resumed over FTP, whereas the SFTP branch
                            // always truncates it with FileMode.Create.
                            downloaded = Client.DownloadFile(localFileName, remoteFile.FullName, FtpLocalExists.Append, FtpVerify.None, m_ftpProgress) != FtpStatus.Failed;
                        }
                        else if (SshClient != null)
                        {
                            using (FileStream stream = new FileStream(localFileName, FileMode.Create))
                            {
                                _sshTransferFileName = localFileName;
                                _sshTransferFileStart = DateTime.Now;
                                SshClient.DownloadFile(remoteFile.FullName, stream, m_sshProgress);
                            }
                        }
                    }
                    catch
                    {
                        // A missing remote file, a dropped connection or a local path that cannot
                        // be written fails the download.
                        downloaded = false;
                    }

                    // We need to make sure that we set the downloaded file's
                    // timestamp to be the same as that of the FTP file
                    // in order to allow things like Thunderbird LiveView to
                    // detect new files
                    if (downloaded && File.Exists(localFileName))
                    {
                        // Creation, access and write times are all set from the remote Modified
                        // value; failures are ignored so a download is not reported as failed just
                        // for its timestamp.
                        setFileTime(localFileName, remoteFile.Modified);

                        OnDownloadComplete(true, localFileName);
                    }
                    else
                    {
                        OnDownloadComplete(false, localFileName);
                    }
                });
            }
            catch
            {
                throw;
            }
        }

        public void UploadFile(string localFileName, bool resume)
        {
            this.Connect();

            // A length that cannot be read leaves the total at 0 rather than failing before the
            // upload opens the file.
            try
            {
                _transferFileLength = 0;
                FileInfo file = new FileInfo(localFileName);
                _transferFileLength = file.Length;

            }
            catch { }

            if (Client != null)
            {
                // Five minutes is given as milliseconds because this FluentFTP property takes an
                // int of milliseconds.
                Client.DataConnectionReadTimeout = (int)TimeSpan.FromMinutes(5).TotalMilliseconds;

                using (FileStream stream = File.OpenRead(localFileName))
                {
                    FtpRemoteExists rem = resume ? FtpRemoteExists.Append : FtpRemoteExists.Overwrite;
                    // The file goes into the current remote working folder under its local file
                    // name; resume appends to a partial remote file instead of replacing it.
                    Client.Upload(stream, Path.GetFileName(localFileName), rem, false, m_ftpProgress);
                }
            }
            else if (SshClient != null)
            {
                _sshTransferFileName = localFileName;
                _sshTransferFileStart = DateTime.Now;
                SshClient.ConnectionInfo.Timeout = TimeSpan.FromMinutes(5);

                using (FileStream stream = System.IO.File.OpenRead(localFileName))
                {
                    // The true argument lets SFTP overwrite an existing remote file, so the resume
                    // flag has no effect for SFTP.
                    SshClient.UploadFile(stream, Path.GetFileName(localFileName), true, m_sshProgress);
                }
            }
        }

        /// <summary>
        /// Closes the FTP connection
        /// </summary>
        public void Disconnect()
        {
            if (Client != null)
            {
                Client.Disconnect ();
                Client.Dispose();
                Client = null;
            }

            if (SshClient != null)
            {
                SshClient.Disconnect();
                SshClient.Dispose();
                SshClient = null;
            }

            // A zero progress report lets listeners reset their display after disconnecting.
            OnTransferProgress(0);
            OnStatusMessage("Disconnected.");
        }


        private void setFileTime(string localFileName, DateTime useDate)
        {
            try
            {
                File.SetCreationTime(localFileName, useDate);
                File.SetLastAccessTime(localFileName, useDate);
                File.SetLastWriteTime(localFileName, useDate);
            }
            catch { }
        }

        #region IDisposable Members

        /// <summary>
        /// Disposing disconnects and nulls both clients, so later calls find neither client and do
        /// nothing.
        /// </summary>
        public void Dispose()
        {
            this.Disconnect();
        }

        #endregion IDisposable Members
    }
}
