using System;
using System.Diagnostics;
using System.IO;

namespace fenvibex.DEncrypt.Core
{
    /// <summary>
    /// The log of D-Encrypt: the event log, or the file DEncrypt.log in the folder the automation
    /// settings name. AppLogWritten passes each entry on, with whether the user should see it.
    /// </summary>
    public static class AppLog
    {
        public const string FileName = "DEncrypt.log";

        public static event AppLogWrittenHandler AppLogWritten;

        /// <param name="showUser">The entry is also meant for the user (raised with AppLogWritten).</param>
        /// <param name="logInfoMessages">When false, information entries are not written.</param>
        public static void WriteLine(string message, bool showUser, EventLogEntryType type, bool logInfoMessages)
        {
            if (type != EventLogEntryType.Information || logInfoMessages)
            {
                AutomationSettings settings = EncryptionApp.AutomationSettings;
                try
                {
                    if (settings.UseEventLog || string.IsNullOrEmpty(settings.LogPath))
                    {
                        EventLog.WriteEntry(EncryptionApp.ProductName, message, type);
                    }
                    else
                    {
                        File.AppendAllText(Path.Combine(settings.LogPath, FileName),
                            string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}: {2}{3}", DateTime.Now, type, message, Environment.NewLine));
                    }
                }
                catch (Exception)
                {
                    // A log that cannot be written does not stop the work being logged.
                }
            }
            AppLogWritten?.Invoke(message, showUser, type);
        }
    }
}
