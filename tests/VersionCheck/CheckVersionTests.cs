/*
 * Integration tests run CheckVersion against a Python update server started as a child process.
 * The fixture builds a folder tree of app id, platform and version, each version holding a setup
 * file and release notes. It then finds the script by walking up from the test output folder,
 * picks a free loopback port, and starts python3 on that port. xUnit shares one fixture across the
 * test class, so every test talks to the same server and folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using fenvibex.VersionCheck.Core;
using Xunit;

namespace VersionCheck.Tests
{
    /// <summary>Starts the update server stand-in (stubs/UpdateServer) on a free loopback port over a temp folder.</summary>
    public sealed class UpdateServerFixture : IDisposable
    {
        public const string AppId = "6f1c2a52-4d3e-4b8e-9a53-0c7d1e2f3a4b";
        /// <summary>
        /// The "N" format gives 32 hex digits with no dashes, so each fixture run gets its own
        /// folder.
        /// </summary>
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "updateserver-" + Guid.NewGuid().ToString("N"));
        public readonly string Url;
        /// <summary>
        /// After download, the saved setup is compared byte for byte with this array.
        /// </summary>
        public readonly byte[] Setup = { 1, 2, 3, 4, 5, 6, 7, 8 };
        private readonly Process m_server;

        public UpdateServerFixture()
        {
            // Two FTP versions exist, so a check from 2.0 should pick 2.0.1 as newest.
            foreach (string v in new[] { "1.5", "2.0.1" })
            {
                string dir = Path.Combine(Folder, AppId, "FTP", v);
                Directory.CreateDirectory(dir);
                File.WriteAllBytes(Path.Combine(dir, "Setup" + v + ".exe"), Setup);
                File.WriteAllText(Path.Combine(dir, "notes.txt"), "Release " + v);
            }
            string script = AppDomain.CurrentDomain.BaseDirectory;
            // Walks up one folder at a time. If no ancestor has the script, GetDirectoryName
            // eventually returns null and Path.Combine throws.
            while (!File.Exists(Path.Combine(script, "stubs", "UpdateServer", "updateserver.py")))
                script = Path.GetDirectoryName(script.TrimEnd(Path.DirectorySeparatorChar));
            script = Path.Combine(script, "stubs", "UpdateServer", "updateserver.py");

            // Port 0 lets the OS choose a free port. The listener is stopped so python3 can bind
            // that port.
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            m_server = Process.Start(new ProcessStartInfo("python3", string.Format("\"{0}\" {1} \"{2}\"", script, port, Folder)) { UseShellExecute = false });
            Url = string.Format("http://127.0.0.1:{0}/versioncheck", port);
            // Polls up to 100 times at 100 ms, about ten seconds. If the server never accepts, the
            // constructor still returns without error.
            for (int i = 0; i < 100; i++)
            {
                try { using (new TcpClient("127.0.0.1", port)) break; }
                catch (SocketException) { Thread.Sleep(100); }
            }
        }

        public void Dispose()
        {
            // Stops the server before deleting the folder it serves from.
            m_server.Kill();
            Directory.Delete(Folder, true);
        }
    }

    public class CheckVersionTests : IClassFixture<UpdateServerFixture>
    {
        private readonly UpdateServerFixture m_server;

        public CheckVersionTests(UpdateServerFixture server)
        {
            m_server = server;
        }

        [Fact]
        public void OlderVersionGetsTheNewestAndDownloadsItsSetup()
        {
            CheckVersion cv = new CheckVersion(m_server.Url, Platform.FTP) { DownloadAutomatically = true };
            bool? reported = null;
            // reported stays null if the event never fires, and Assert.True on a null bool? fails.
            cv.CheckVersionComplete += (sender, setupStarted, downloadSuccessful) => reported = downloadSuccessful;

            cv.Check(UpdateServerFixture.AppId, "2.0", false);

            Assert.False(cv.IsCurrent);
            Assert.Equal(new Version(2, 0, 1), cv.NewVersion.Version);
            Assert.Equal("Release 2.0.1", cv.NewVersion.UserNotes);
            Assert.True(reported);
            Assert.Equal(m_server.Setup, File.ReadAllBytes(cv.SetupFile));
            File.Delete(cv.SetupFile);
        }

        [Fact]
        public void SetupThatCannotBeStartedKeepsTheVersionFound()
        {
            // As cApp checks: download automatically and start the setup, which nothing here opens.
            CheckVersion cv = new CheckVersion(m_server.Url, Platform.FTP) { DownloadAutomatically = true };
            ManualResetEvent done = new ManualResetEvent(false);
            cv.CheckVersionComplete += (sender, setupStarted, downloadSuccessful) => done.Set();

            cv.CheckAsync(UpdateServerFixture.AppId, "2.0", true);

            // WaitOne returns false after ten seconds without the event, failing the test instead
            // of hanging.
            Assert.True(done.WaitOne(10000));
            Assert.Equal(new Version(2, 0, 1), cv.NewVersion.Version);
            Assert.False(cv.IsCurrent);
            File.Delete(cv.SetupFile);
        }

        [Fact]
        public void CurrentVersionReportsIsCurrent()
        {
            CheckVersion cv = new CheckVersion(m_server.Url, Platform.FTP) { DownloadAutomatically = true };

            // The test expects a four-part version equal to the newest to count as current and
            // download nothing.
            cv.Check(UpdateServerFixture.AppId, "2.0.1.0", false);

            Assert.True(cv.IsCurrent);
            Assert.Null(cv.SetupFile);
        }

        [Fact]
        public void SetupWithWrongSha512IsRefused()
        {
            CheckVersion cv = new CheckVersion(m_server.Url, Platform.FTP);
            // Adds a separate app, "corrupted", with one FTP version. It shares the fixture
            // folder, so the other tests see it too.
            string dir = Path.Combine(m_server.Folder, "corrupted", "FTP", "1.0");
            Directory.CreateDirectory(dir);
            File.WriteAllBytes(Path.Combine(dir, "Setup.exe"), m_server.Setup);
            cv.Check("corrupted", "0.0", false);
            // The check ran against the original bytes. Overwriting the file afterwards makes the
            // later download fail to match what the check recorded.
            File.WriteAllBytes(Path.Combine(dir, "Setup.exe"), new byte[] { 9, 9, 9 });

            Assert.False(cv.DownloadCurrent(null));
            Assert.False(cv.DownloadSuccessful);
            Assert.Null(cv.SetupFile);
        }

        [Fact]
        public void UnknownApplicationIsNotSupported()
        {
            // The tree has only FTP folders, so an x64 check has no match and the synchronous call
            // throws.
            CheckVersion cv = new CheckVersion(m_server.Url, Platform.x64);
            Assert.Throws<ApplicationNotSupported>(() => cv.Check(UpdateServerFixture.AppId, "1.0", false));

            ManualResetEvent done = new ManualResetEvent(false);
            cv.CheckVersionComplete += (sender, setupStarted, downloadSuccessful) => done.Set();
            // The async call reports no exception here. It signals completion through the event
            // and leaves NewVersion null.
            cv.CheckAsync(Guid.NewGuid().ToString(), "1.0", false);
            Assert.True(done.WaitOne(10000));
            Assert.Null(cv.NewVersion);
        }
    }
}
