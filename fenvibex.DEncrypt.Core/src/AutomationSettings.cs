using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// The machine-wide automation settings edited in frmAutomation: the folders to process (keyed
    /// by folder), the FTP sites and where the log goes. Kept in the common application data
    /// folder.
    /// </summary>
    [Serializable]
    public class AutomationSettings
    {
        private Dictionary<string, AutomationEntry> entries = new Dictionary<string, AutomationEntry>();
        private List<FtpSite> ftpSites = new List<FtpSite>();
        private bool useEventLog = true;
        private string logPath = string.Empty;

        public Dictionary<string, AutomationEntry> Entries { get { return entries; } }
        public List<FtpSite> FTPSites { get { return ftpSites; } }
        public bool UseEventLog { get { return useEventLog; } set { useEventLog = value; } }
        /// <summary>The folder of the log file when the event log is not used.</summary>
        public string LogPath { get { return logPath; } set { logPath = value; } }

        public static string SettingsFile
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "fenvibex", "DEncrypt", "Automation.bin"); }
        }

        /// <summary>The stored settings, or empty settings when none are stored or they cannot be read.</summary>
        public static AutomationSettings Load()
        {
            try
            {
                using (FileStream fs = File.OpenRead(SettingsFile))
                    return (AutomationSettings)new BinaryFormatter().Deserialize(fs);
            }
            catch (Exception)
            {
                return new AutomationSettings();
            }
        }

        public void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsFile));
            using (FileStream fs = File.Create(SettingsFile))
                new BinaryFormatter().Serialize(fs, this);
        }
    }
}
