// An example that does the part of D-Encrypt's own program, which is not in the repository: it
// hands its command line to EncryptionApp, and opens the automation editor.
//   DEncrypt.Example.exe                       opens frmAutomation (folders, FTP sites, schedule)
//   DEncrypt.Example.exe /e                    runs every saved automation entry (what the scheduled task starts)
//   DEncrypt.Example.exe /e|/E|/d|/D [/c] [/s] [/R] [/dest=DIR] [/key=KEY] [/m] SOURCE
//                                              encrypts (/e) or decrypts (/d) a file or folder, zipped with /c,
//                                              silently with /s, else with the progress window
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using fenvibex.DEncrypt.Core;
using fenvibex.DEncrypt.Core.Forms;

static class Program
{
    private static readonly List<string> Switches = new List<string> { "/e", "/E", "/d", "/D", "/c", "/s", "/R", "/dest", "/key", "/m", "/h" };

    [STAThread]
    static int Main(string[] args)
    {
        AppLog.AppLogWritten += (message, showUser, type) => Console.WriteLine("{0}: {1}", type, message);
        ProcessArgs processArgs = EncryptionApp.ParseCommandLine(args, Switches);
        if (processArgs == null)
        {
            Application.EnableVisualStyles();
            new frmAutomation().ShowDialog();
        }
        else if (string.IsNullOrEmpty(processArgs.Source))
        {
            int errors = 0;
            foreach (AutomationEntry entry in EncryptionApp.AutomationSettings.Entries.Values)
            {
                entry.CommandLine = true;
                errors += entry.ProcessEntry(null, true).Count;
            }
            return errors == 0 ? 0 : 1;
        }
        else
        {
            EncryptionApp.ExecuteProcess(processArgs);
        }
        return 0;
    }
}
