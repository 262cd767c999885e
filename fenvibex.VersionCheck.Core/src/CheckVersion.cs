using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

using fenvibex.DataTools;

namespace fenvibex.VersionCheck.Core
{
    /// <summary>
    /// Asks the update server at the version check address for the newest version of an
    /// application on a platform (GET url?app=ID&amp;platform=NAME, answered with a VersionInfo
    /// XML document, or 404 when the server does not know the application), compares it with the
    /// running version, downloads the setup file, checks its SHA-512 and starts it.
    /// </summary>
    public class CheckVersion
    {
        public delegate void CheckVersionCompleteEventHandler(CheckVersion sender, bool setupStarted, bool downloadSuccessful);
        public event CheckVersionCompleteEventHandler CheckVersionComplete;

        private readonly string m_url;
        private readonly Platform m_platform;
        private bool m_startSetup;
        private bool m_setupStarted;

        public bool DownloadAutomatically { get; set; }
        public bool CloseDownloadFormAutomatically { get; set; }
        public VersionInfo NewVersion { get; private set; }
        public string SetupFile { get; private set; }
        public bool IsCurrent { get; private set; }
        public bool DownloadSuccessful { get; private set; }

        public CheckVersion(string url) : this(url, Platform.AnyCPU)
        {
        }

        public CheckVersion(string url, Platform platform)
        {
            m_url = url;
            m_platform = platform;
        }

        /// <summary>
        /// Checks the application on this thread. An application the server does not know
        /// throws ApplicationNotSupported.
        /// </summary>
        /// <param name="startSetup">Start the setup file once it is downloaded.</param>
        public void Check(string appGuid, string version, bool startSetup)
        {
            bool setupStarted = check(appGuid, version, startSetup);
            CheckVersionComplete?.Invoke(this, setupStarted, DownloadSuccessful);
        }

        /// <summary>Checks the running program (its assembly GUID, else its name, and its version).</summary>
        public void CheckAsync()
        {
            CheckAsync(true);
        }

        public void CheckAsync(bool startSetup)
        {
            Assembly entry = Assembly.GetEntryAssembly();
            GuidAttribute guid = (GuidAttribute)Attribute.GetCustomAttribute(entry, typeof(GuidAttribute));
            CheckAsync(guid != null ? guid.Value : entry.GetName().Name, entry.GetName().Version.ToString(), startSetup);
        }

        /// <summary>
        /// Checks on a background thread; CheckVersionComplete is raised on that thread. When the
        /// check fails, NewVersion stays null.
        /// </summary>
        public void CheckAsync(string appGuid, string version, bool startSetup)
        {
            Thread t = new Thread(() =>
            {
                bool setupStarted = false;
                try
                {
                    setupStarted = check(appGuid, version, startSetup);
                }
                catch (Exception)
                {
                    NewVersion = null;
                }
                CheckVersionComplete?.Invoke(this, setupStarted, DownloadSuccessful);
            });
            t.IsBackground = true;
            t.Start();
        }

        private bool check(string appGuid, string version, bool startSetup)
        {
            m_startSetup = startSetup;
            m_setupStarted = false;
            NewVersion = null;
            SetupFile = null;
            IsCurrent = false;
            DownloadSuccessful = false;

            string query = string.Format("{0}{1}app={2}&platform={3}", m_url, m_url.Contains("?") ? "&" : "?",
                Uri.EscapeDataString(appGuid), m_platform);
            string answer;
            using (WebClient wc = new WebClient())
            {
                try
                {
                    answer = wc.DownloadString(query);
                }
                catch (WebException ex) when ((ex.Response as HttpWebResponse)?.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new ApplicationNotSupported(appGuid, m_platform);
                }
            }
            NewVersion = VersionInfo.FromXml(answer);

            Version running;
            if (!Version.TryParse(version, out running))
                running = new Version(0, 0);
            IsCurrent = fullVersion(NewVersion.Version) <= fullVersion(running);

            if (!IsCurrent && DownloadAutomatically)
                DownloadCurrent(null);
            return m_setupStarted;
        }

        private static Version fullVersion(Version v)
        {
            return new Version(v.Major, v.Minor, Math.Max(v.Build, 0), Math.Max(v.Revision, 0));
        }

        /// <summary>
        /// Downloads the setup file of NewVersion into the temp folder (with a progress window
        /// when an owner is given), refuses it when its SHA-512 differs, and starts it when the
        /// check asked for that.
        /// </summary>
        /// <returns>True when the file arrived intact and, if it was to be started, was started.</returns>
        public bool DownloadCurrent(Form owner)
        {
            Uri source = new Uri(new Uri(m_url), NewVersion.FileName);
            SetupFile = Path.Combine(Path.GetTempPath(), Path.GetFileName(source.LocalPath));
            DownloadSuccessful = false;

            Exception error = null;
            if (owner == null)
            {
                using (WebClient wc = new WebClient())
                {
                    try
                    {
                        wc.DownloadFile(source, SetupFile);
                    }
                    catch (WebException ex)
                    {
                        error = ex;
                    }
                }
            }
            else
            {
                using (DownloadForm f = new DownloadForm(source, SetupFile, CloseDownloadFormAutomatically))
                {
                    f.ShowDialog(owner);
                    error = f.Error;
                }
            }

            DownloadSuccessful = error == null && File.Exists(SetupFile) &&
                string.Equals(CSecurity.FileHashSHA512(SetupFile), NewVersion.FileSHA512, StringComparison.OrdinalIgnoreCase);
            if (!DownloadSuccessful)
            {
                if (File.Exists(SetupFile))
                    File.Delete(SetupFile);
                SetupFile = null;
                return false;
            }

            if (m_startSetup)
            {
                try
                {
                    Process.Start(SetupFile);
                }
                catch (Win32Exception)
                {
                    // A setup that cannot be started (no program opens it) is not started; the version found is kept.
                    return false;
                }
                m_setupStarted = true;
            }
            return true;
        }

        /// <summary>Shows the progress of a download; Cancel stops it.</summary>
        private class DownloadForm : Form
        {
            private readonly WebClient m_client = new WebClient();
            private readonly Uri m_source;
            private readonly string m_target;
            private readonly bool m_autoClose;
            private readonly ProgressBar m_bar = new ProgressBar { Location = new Point(12, 36), Size = new Size(360, 20) };
            private readonly Label m_label = new Label { Location = new Point(12, 12), Size = new Size(360, 20) };
            private readonly Button m_button = new Button { Location = new Point(297, 66), Text = "Cancel" };
            private bool m_done;

            public Exception Error { get; private set; }

            public DownloadForm(Uri source, string target, bool autoClose)
            {
                m_source = source;
                m_target = target;
                m_autoClose = autoClose;
                Text = "Downloading " + Path.GetFileName(target);
                ClientSize = new Size(384, 100);
                FormBorderStyle = FormBorderStyle.FixedDialog;
                StartPosition = FormStartPosition.CenterParent;
                MaximizeBox = MinimizeBox = false;
                Controls.AddRange(new Control[] { m_label, m_bar, m_button });
                m_button.Click += (s, e) =>
                {
                    if (m_done) Close(); else m_client.CancelAsync();
                };
                m_client.DownloadProgressChanged += (s, e) =>
                {
                    m_bar.Value = e.ProgressPercentage;
                    m_label.Text = string.Format("{0:N0} of {1:N0} bytes", e.BytesReceived, e.TotalBytesToReceive);
                };
                m_client.DownloadFileCompleted += (s, e) =>
                {
                    m_done = true;
                    Error = e.Cancelled ? new OperationCanceledException() : e.Error;
                    if (m_autoClose || Error != null)
                    {
                        Close();
                    }
                    else
                    {
                        m_bar.Value = 100;
                        m_label.Text = "Download complete.";
                        m_button.Text = "Close";
                    }
                };
            }

            protected override void OnShown(EventArgs e)
            {
                base.OnShown(e);
                m_client.DownloadFileAsync(m_source, m_target);
            }

            protected override void Dispose(bool disposing)
            {
                if (disposing) m_client.Dispose();
                base.Dispose(disposing);
            }
        }
    }
}
