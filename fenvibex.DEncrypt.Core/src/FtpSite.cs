using System;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// An FTP or SFTP server that automation entries upload to. Serialized with its entry
    /// (AutomationSettings, and the Manager's backup settings resource), so the field names stay.
    /// </summary>
    [Serializable]
    public class FtpSite
    {
        private Guid id = Guid.NewGuid();
        private string server = string.Empty;
        private string userName = string.Empty;
        private string password = string.Empty;
        private bool useSFTP;
        private bool usePassiveMode = true;
        private string sshKey = string.Empty;

        public Guid ID { get { return id; } }
        public string Server { get { return server; } set { server = value; } }
        public string UserName { get { return userName; } set { userName = value; } }
        public string Password { get { return password; } set { password = value; } }
        public bool UseSFTP { get { return useSFTP; } set { useSFTP = value; } }
        public bool UsePassiveMode { get { return usePassiveMode; } set { usePassiveMode = value; } }
        /// <summary>A private key in PEM text; when set, Password is its passphrase.</summary>
        public string SshKey { get { return sshKey; } set { sshKey = value; } }

        public override string ToString()
        {
            return server;
        }
    }
}
