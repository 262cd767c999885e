using System;
using System.Collections.Generic;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// One folder to encrypt (or decrypt): where its files go, which files, how many versions are
    /// kept and where they are uploaded. Serialized with BinaryFormatter (AutomationSettings, and
    /// the Manager's backup settings resource), so the field names stay.
    /// </summary>
    [Serializable]
    public class AutomationEntry
    {
        private ProcessType process;
        private string rootFolder = string.Empty;
        private string destinationFolder = string.Empty;
        private string encryptionKey = string.Empty;
        private bool commandLine;
        private bool compressFiles;
        private bool compressSingleZip;
        private bool encryptFiles = true;
        private bool encryptSourceFiles;
        private bool removeSourceFiles;
        private bool keepMonthlyFiles;
        private int versionsToKeep = 3;
        private bool recurseSubdirectories = true;
        private string filePatterns_Include = string.Empty;
        private string filePatterns_Exclude = string.Empty;
        private string filePatterns_CopyOnly = string.Empty;
        private bool ftpFiles;
        private FtpSite ftpSite;
        private string ftpFolder = string.Empty;

        public AutomationEntry(ProcessType process)
        {
            this.process = process;
        }

        public AutomationEntry(ProcessType process, string rootFolder) : this(process)
        {
            this.rootFolder = rootFolder;
        }

        public AutomationEntry(ProcessType process, string rootFolder, string encryptionKey) : this(process, rootFolder)
        {
            this.encryptionKey = encryptionKey;
        }

        public ProcessType Process { get { return process; } set { process = value; } }
        public string RootFolder { get { return rootFolder; } set { rootFolder = value; } }
        /// <summary>Empty means in place (the root folder).</summary>
        public string DestinationFolder { get { return string.IsNullOrEmpty(destinationFolder) ? rootFolder : destinationFolder; } set { destinationFolder = value; } }
        public string EncryptionKey { get { return encryptionKey; } set { encryptionKey = value; } }
        public bool CommandLine { get { return commandLine; } set { commandLine = value; } }
        public bool CompressFiles { get { return compressFiles; } set { compressFiles = value; } }
        public bool CompressSingleZip { get { return compressSingleZip; } set { compressSingleZip = value; } }
        public bool EncryptFiles { get { return encryptFiles; } set { encryptFiles = value; } }
        public bool EncryptSourceFiles { get { return encryptSourceFiles; } set { encryptSourceFiles = value; } }
        public bool RemoveSourceFiles { get { return removeSourceFiles; } set { removeSourceFiles = value; } }
        public bool KeepMonthlyFiles { get { return keepMonthlyFiles; } set { keepMonthlyFiles = value; } }
        public int VersionsToKeep { get { return versionsToKeep; } set { versionsToKeep = value; } }
        public bool RecurseSubdirectories { get { return recurseSubdirectories; } set { recurseSubdirectories = value; } }
        public string FilePatterns_Include { get { return filePatterns_Include; } set { filePatterns_Include = value; } }
        public string FilePatterns_Exclude { get { return filePatterns_Exclude; } set { filePatterns_Exclude = value; } }
        public string FilePatterns_CopyOnly { get { return filePatterns_CopyOnly; } set { filePatterns_CopyOnly = value; } }
        public bool FtpFiles { get { return ftpFiles; } set { ftpFiles = value; } }
        public FtpSite FtpSite { get { return ftpSite; } set { ftpSite = value; } }
        public string FtpFolder { get { return ftpFolder; } set { ftpFolder = value; } }

        /// <summary>
        /// Runs this entry through CryptProcess on this thread: the selected files are zipped,
        /// encrypted (or decrypted), copied with their versions and uploaded.
        /// </summary>
        /// <param name="app">Receives the progress events; may be null.</param>
        /// <param name="logInfoMessages">Write information entries to the log too.</param>
        /// <returns>The errors met on the way; empty when all went well.</returns>
        public List<Exception> ProcessEntry(EncryptionApp app, bool logInfoMessages)
        {
            CryptProcess process;
            try
            {
                // The process connects to the FTP site as it is made.
                process = app == null ? new CryptProcess(this, logInfoMessages) : new CryptProcess(this, app, logInfoMessages);
            }
            catch (Exception ex)
            {
                return new List<Exception> { ex };
            }
            using (process)
            {
                process.Run();
                return process.ProcessExceptions;
            }
        }
    }
}
