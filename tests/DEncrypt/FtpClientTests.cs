using System;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using FtpItem = fenvibex.DataTools.Ftp.FtpItem;
using fenvibex.DEncrypt.Core;
using Xunit;

namespace DEncrypt.Tests
{
    /// <summary>
    /// Downloads through the client, from Debian's pyftpdlib server started on 127.0.0.1 for the test
    /// (tests/ftpserver.py) on the FTP port, which the client always uses; the collection keeps it from
    /// running beside the upload test on the same port.
    /// </summary>
    [Collection("FTP port")]
    public class FtpClientTests : IDisposable
    {
        private readonly TempFolder m_root = new TempFolder();
        private readonly Process m_server;

        public FtpClientTests()
        {
            string script = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "ftpserver.py"));
            m_server = Process.Start(new ProcessStartInfo("/usr/bin/python3", string.Format("\"{0}\" {1} \"{2}\"", script, 21, m_root.Sub("ftp"))) { UseShellExecute = false });
            for (int i = 0; i < 50; i++)
            {
                try { using (new TcpClient("127.0.0.1", 21)) break; }
                catch (SocketException) { Thread.Sleep(200); }
            }
        }

        public void Dispose()
        {
            if (!m_server.HasExited) m_server.Kill();
            m_root.Dispose();
        }

        /// <summary>Downloads remoteName into localFile and returns what DownloadComplete reported, or null if it never came.</summary>
        private bool? download(string remoteName, string localFile)
        {
            bool? result = null;
            using (ManualResetEvent done = new ManualResetEvent(false))
            using (FtpClient ftp = new FtpClient("", "127.0.0.1", "tester", "secret"))
            {
                ftp.DownloadComplete += (sender, success, name) => { result = success; done.Set(); };
                ftp.DownloadFile(localFile, new FtpItem("/", "") { Name = remoteName });
                done.WaitOne(TimeSpan.FromSeconds(30));
            }
            return result;
        }

        [Fact]
        public void MissingRemoteFileOverAnOlderLocalCopyIsReportedAsAFailure()
        {
            string local = Path.Combine(m_root.Path, "old.txt");
            File.WriteAllText(local, "old");
            // The server answers that the file is not there; the old local copy is no download.
            Assert.Equal(false, download("missing.txt", local));
        }

        [Fact]
        public void UnwritableLocalPathIsReportedAsAFailure()
        {
            // A folder stands where the local file goes; the runner lives on to see the answer.
            File.WriteAllText(Path.Combine(m_root.Path, "ftp", "a.txt"), "remote");
            Assert.Equal(false, download("a.txt", m_root.Sub("folder")));
        }
    }
}
