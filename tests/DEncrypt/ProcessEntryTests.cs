/*
 * This file holds the TempFolder helper and the main part of ProcessEntryTests. The write helper
 * fills files with random bytes, and run performs an encrypt or decrypt pass through
 * AutomationEntry.ProcessEntry, returning the errors it collected. The tests check that files come
 * back unchanged, that a wrong key is refused and that an old copy is turned into a monthly copy.
 * They also upload to an FTP server and an SFTP server, each started on this machine by
 * startServer. The "FTP port" collection keeps xUnit from running these tests in parallel with
 * FtpClientTests, which also uses port 21.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using fenvibex.DEncrypt.Core;
using Xunit;

namespace DEncrypt.Tests
{
    /// <summary>A fresh temp folder, removed afterwards.</summary>
    public sealed class TempFolder : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits with no hyphens, so each instance gets its own folder
        /// under the temp path.
        /// </summary>
        public readonly string Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "dencrypt-" + Guid.NewGuid().ToString("N"));

        public TempFolder()
        {
            Directory.CreateDirectory(Path);
        }

        public string Sub(string name)
        {
            string p = System.IO.Path.Combine(Path, name);
            // CreateDirectory does nothing if the folder exists, so calling Sub twice with the
            // same name is harmless.
            Directory.CreateDirectory(p);
            return p;
        }

        public void Dispose()
        {
            // The folder is deleted recursively, with everything the test left in it.
            Directory.Delete(Path, true);
        }
    }

    [Collection("FTP port")]
    public partial class ProcessEntryTests
    {
        private static readonly Random Rnd = new Random();

        private static byte[] write(string file)
        {
            // Next(5000) gives 0 to 4999, so each file is 10000 to 14999 bytes of random content.
            // The round-trip comparisons therefore check real data.
            byte[] data = new byte[10000 + Rnd.Next(5000)];
            Rnd.NextBytes(data);
            // This creates missing parent folders, such as "sub" for nested test files.
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.WriteAllBytes(file, data);
            return data;
        }

        /// <summary>
        /// Runs one pass keeping one version, and returns the errors that ProcessEntry collected.
        /// An empty list means the pass succeeded.
        /// </summary>
        private static List<Exception> run(ProcessType process, string root, string dest, string key, bool compress)
        {
            AutomationEntry entry = new AutomationEntry(process, root, key)
            {
                DestinationFolder = dest,
                CompressFiles = compress,
                VersionsToKeep = 1
            };
            // The app is disposed once ProcessEntry returns.
            using (EncryptionApp app = new EncryptionApp(null))
                return entry.ProcessEntry(app, true);
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void EncryptedFolderDecryptsToTheSameFiles(bool compress)
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), enc = t.Sub("enc"), dec = t.Sub("dec");
                byte[] a = write(Path.Combine(src, "a.txt"));
                byte[] b = write(Path.Combine(src, "sub", "b.dat"));

                Assert.Empty(run(ProcessType.Encrypt, src, enc, "secret", compress));
                string[] encrypted = filesIn(enc);
                // Compressed or not, each file keeps its subfolder under the destination.
                Assert.Equal(compress ? new[] { "/a_txt.zip.enc", "/sub/b_dat.zip.enc" } : new[] { "/a.txt.enc", "/sub/b.dat.enc" }, encrypted);
                Assert.True(File.Exists(Path.Combine(src, "a.txt")));

                // Decryption is run without compression in both cases. The compressed variant
                // still restores a.txt and sub/b.dat under their original names.
                Assert.Empty(run(ProcessType.Decrypt, enc, dec, "secret", false));
                Assert.Equal(a, File.ReadAllBytes(Path.Combine(dec, "a.txt")));
                Assert.Equal(b, File.ReadAllBytes(Path.Combine(dec, "sub", "b.dat")));
            }
        }

        [Fact]
        public void WrongKeyIsRefused()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), enc = t.Sub("enc"), dec = t.Sub("dec");
                write(Path.Combine(src, "a.txt"));
                Assert.Empty(run(ProcessType.Encrypt, src, enc, "secret", false));

                AutomationEntry entry = new AutomationEntry(ProcessType.Decrypt, enc, "wrong") { DestinationFolder = dec };
                // A wrong key comes back as at least one error in the list, not as a thrown
                // exception.
                Assert.NotEmpty(entry.ProcessEntry(null, true));
            }
        }

        [Fact]
        public void NewerFileCyclesTheOldCopyIntoAMonthlyCopy()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), dest = t.Sub("dest");
                string file = Path.Combine(src, "a.txt");
                DateTime first = new DateTime(2026, 1, 5, 14, 30, 0);
                write(file);
                // The first copy gets a fixed time, 2026-01-05 14:30, which later ends up in the
                // name of the monthly copy.
                File.SetLastWriteTime(file, first);
                AutomationEntry entry = new AutomationEntry(ProcessType.Encrypt, src, "secret") { DestinationFolder = dest, VersionsToKeep = 1, KeepMonthlyFiles = true };
                Assert.Empty(entry.ProcessEntry(null, true));

                // Rewriting the file changes its content and its write time, so the second run
                // sees a newer file.
                byte[] second = write(file);
                Assert.Empty(entry.ProcessEntry(null, true));

                // The older backup is renamed to stem, underscore, its time as yyyyMMddHHmm, then
                // "Monthly" and the original extensions. Here 2026-01-05 14:30 gives
                // a_202601051430Monthly.txt.enc, and a.txt.enc now holds the new version.
                Assert.Equal(new[] { "a.txt.enc", "a_202601051430Monthly.txt.enc" }, Directory.GetFiles(dest).Select(Path.GetFileName).OrderBy(f => f).ToArray());
                // Decrypting a.txt.enc directly with CSecurity shows that it holds the second
                // content.
                new fenvibex.DataTools.CSecurity().DecryptFile(Path.Combine(dest, "a.txt.enc"), Path.Combine(t.Path, "back.txt"), "secret");
                Assert.Equal(second, File.ReadAllBytes(Path.Combine(t.Path, "back.txt")));
            }
        }

        /// <summary>Starts a server of this machine and waits until it listens on the port.</summary>
        private static Process startServer(string program, string arguments, int port)
        {
            Process server = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardError = true });
            // The loop makes up to 50 tries 100 ms apart, about five seconds in all. If the port
            // never opens, the server is returned anyway, and the test then fails when it tries to
            // connect.
            for (int i = 0; i < 50; i++)
            {
                try { using (new TcpClient("127.0.0.1", port)) break; }
                catch (SocketException) { Thread.Sleep(100); }
            }
            return server;
        }

        /// <summary>
        /// uploadedFolder is where the server puts the files on this machine's disk, so the upload
        /// can be checked by comparing bytes with the local copy in dest.
        /// </summary>
        private static void uploadTo(FtpSite site, string ftpFolder, string uploadedFolder, TempFolder t)
        {
            string src = t.Sub("src"), dest = t.Sub("dest");
            write(Path.Combine(src, "a.txt"));
            AutomationEntry entry = new AutomationEntry(ProcessType.Encrypt, src, "secret")
            {
                DestinationFolder = dest,
                FtpFiles = true,
                FtpFolder = ftpFolder,
                FtpSite = site
            };
            using (EncryptionApp app = new EncryptionApp(null))
                Assert.Empty(entry.ProcessEntry(app, false));

            Assert.Equal(File.ReadAllBytes(Path.Combine(dest, "a.txt.enc")), File.ReadAllBytes(Path.Combine(uploadedFolder, "a.txt.enc")));
        }

        [Fact]
        public void UploadsToFtpSite()
        {
            using (TempFolder t = new TempFolder())
            {
                string ftpRoot = t.Sub("ftp");
                // Debian's python3-pyftpdlib on the FTP port of this machine (FtpSite.Server names no port).
                using (Process server = startServer(File.Exists("/usr/bin/python3") ? "/usr/bin/python3" : "python3",
                    "-m pyftpdlib -i 127.0.0.1 -p 21 -w -u backup -P pass -d \"" + ftpRoot + "\"", 21))
                {
                    try
                    {
                        // The FTP folder is two levels deep, backup/site, and the file is expected
                        // under ftpRoot/backup/site, so both levels must be created on the server.
                        uploadTo(new FtpSite { Server = "127.0.0.1", UserName = "backup", Password = "pass" }, "backup/site", Path.Combine(ftpRoot, "backup", "site"), t);
                    }
                    finally
                    {
                        server.Kill();
                    }
                }
            }
        }

        [Fact]
        public void UploadsToSftpSiteWithKey()
        {
            using (TempFolder t = new TempFolder())
            {
                // Debian's openssh-server on the SSH port of this machine, letting this user in with a new RSA key.
                string keys = t.Sub("keys");
                // Each entry gives a key file name ("host" or "client") and then the ssh-keygen
                // options. The host key is ed25519 and the client key is RSA in PEM format, both
                // with an empty passphrase (-N "").
                foreach (string key in new[] { "host -t ed25519", "client -t rsa -m PEM" })
                    Process.Start("ssh-keygen", "-q -N \"\" -f \"" + Path.Combine(keys, key.Split(' ')[0]) + "\" " + key.Substring(key.IndexOf(' ') + 1)).WaitForExit();
                // The client's public key becomes the only authorized key.
                File.Copy(Path.Combine(keys, "client.pub"), Path.Combine(keys, "authorized_keys"));
                // StrictModes no lets sshd accept key files in the temp folder whatever their
                // owner and mode. PubkeyAcceptedAlgorithms +ssh-rsa allows the ssh-rsa signature,
                // and internal-sftp serves SFTP without a separate program.
                File.WriteAllText(Path.Combine(keys, "sshd_config"), string.Join("\n",
                    "ListenAddress 127.0.0.1", "Port 22", "HostKey " + Path.Combine(keys, "host"), "AuthorizedKeysFile " + Path.Combine(keys, "authorized_keys"),
                    "StrictModes no", "PasswordAuthentication no", "PubkeyAcceptedAlgorithms +ssh-rsa", "PidFile none", "Subsystem sftp internal-sftp") + "\n");
                // sshd needs this privilege separation folder to exist before it starts.
                Directory.CreateDirectory("/run/sshd");
                // -D keeps sshd in the foreground, so the Process can be killed; -e sends its log
                // to stderr.
                using (Process server = startServer("/usr/sbin/sshd", "-D -e -f \"" + Path.Combine(keys, "sshd_config") + "\"", 22))
                {
                    try
                    {
                        string remote = Path.Combine(t.Path, "sftp");
                        // The client logs in as the current user with the private key text, and no
                        // password is given.
                        FtpSite site = new FtpSite { Server = "127.0.0.1", UserName = Environment.UserName, UseSFTP = true, SshKey = File.ReadAllText(Path.Combine(keys, "client")) };
                        // The server runs on this machine, so the remote folder and the local
                        // folder where the uploaded file appears are the same absolute path.
                        uploadTo(site, remote, remote, t);
                    }
                    finally
                    {
                        server.Kill();
                    }
                }
            }
        }
    }
}
