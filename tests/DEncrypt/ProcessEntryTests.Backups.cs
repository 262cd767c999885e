/*
 * These cases build small source trees in a TempFolder and run AutomationEntry.ProcessEntry,
 * either directly or through the run helper. Each expects an empty list of errors, then compares
 * the sorted relative paths from filesIn with the expected names. They cover zip names, zip files
 * that are not zipped again, compressing without encrypting, trimming of old versions, and an FTP
 * upload that keeps subfolders.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using fenvibex.DEncrypt.Core;
using Xunit;

namespace DEncrypt.Tests
{
    /// <summary>What an encrypt run leaves in the source, the destination and the FTP site.</summary>
    public partial class ProcessEntryTests
    {
        private static string[] filesIn(string folder)
        {
            // Each path has the folder's own path cut off, so the leading separator stays:
            // "/tmp/x/enc/sub/a.txt" under "/tmp/x/enc" gives "/sub/a.txt". The expected names use
            // "/", so they match only where that is the directory separator.
            return Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(f => f.Substring(folder.Length)).OrderBy(f => f).ToArray();
        }

        [Fact]
        public void ZippedFileWithoutExtensionIsBackedUp()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), enc = t.Sub("enc");
                write(Path.Combine(src, "README"));

                // A file with no extension still gets the underscore: README becomes
                // README_.zip.enc.
                Assert.Empty(run(ProcessType.Encrypt, src, enc, "secret", true));
                Assert.Equal(new[] { "/README_.zip.enc" }, filesIn(enc));
            }
        }

        [Fact]
        public void ZipWithoutEncryptionGoesToTheDestination()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), dest = t.Sub("dest");
                write(Path.Combine(src, "a.txt"));
                // With CompressFiles on and EncryptFiles off, the output is a_txt.zip with no
                // .enc.
                AutomationEntry entry = new AutomationEntry(ProcessType.Encrypt, src, "secret") { DestinationFolder = dest, CompressFiles = true, EncryptFiles = false };

                Assert.Empty(entry.ProcessEntry(null, true));
                Assert.Equal(new[] { "/a_txt.zip" }, filesIn(dest));
                // The source file stays in the source.
                Assert.Equal(new[] { "/a.txt" }, filesIn(src));
            }
        }

        [Fact]
        public void ZipFileThatIsNotZippedAgainStaysInTheSource()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), enc = t.Sub("enc");
                // The jpg is written outside src, so photos.zip is the only file in the source
                // tree.
                write(Path.Combine(t.Path, "photo.jpg"));
                Assert.True(new Zip().CreateZip(Path.Combine(t.Path, "photo.jpg"), Path.Combine(src, "photos.zip")));

                // An existing .zip is only encrypted: photos.zip becomes photos.zip.enc, not
                // photos_zip.zip.enc.
                Assert.Empty(run(ProcessType.Encrypt, src, enc, "secret", true));
                Assert.Equal(new[] { "/photos.zip" }, filesIn(src));
                Assert.Equal(new[] { "/photos.zip.enc" }, filesIn(enc));
            }
        }

        [Fact]
        public void TrimmingKeepsBackupsOfFilesWithALongerName()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), dest = t.Sub("dest");
                write(Path.Combine(src, "ab.txt"));
                File.SetLastWriteTime(Path.Combine(src, "ab.txt"), new DateTime(2026, 1, 5, 14, 30, 0));
                // The first run backs up ab.txt alone.
                Assert.Empty(run(ProcessType.Encrypt, src, dest, "secret", false));

                write(Path.Combine(src, "a.txt"));
                // The second run takes only a.txt and keeps one version. That trimming must not
                // count ab.txt.enc as an older copy of a.txt, even though both names start with
                // "a".
                AutomationEntry entry = new AutomationEntry(ProcessType.Encrypt, src, "secret") { DestinationFolder = dest, VersionsToKeep = 1, FilePatterns_Include = "a.txt" };
                Assert.Empty(entry.ProcessEntry(null, true));

                Assert.Equal(new[] { "/a.txt.enc", "/ab.txt.enc" }, filesIn(dest));
            }
        }

        [Fact]
        public void RecursiveUploadKeepsTheSubfolders()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), dest = t.Sub("dest"), ftpRoot = t.Sub("ftp");
                write(Path.Combine(src, "a.txt"));
                write(Path.Combine(src, "sub", "a.txt"));
                using (Process server = startServer(File.Exists("/usr/bin/python3") ? "/usr/bin/python3" : "python3",
                    "-m pyftpdlib -i 127.0.0.1 -p 21 -w -u backup -P pass -d \"" + ftpRoot + "\"", 21))
                {
                    try
                    {
                        AutomationEntry entry = new AutomationEntry(ProcessType.Encrypt, src, "secret")
                        {
                            DestinationFolder = dest,
                            FtpFiles = true,
                            FtpFolder = "backup",
                            FtpSite = new FtpSite { Server = "127.0.0.1", UserName = "backup", Password = "pass" }
                        };
                        // The entry uploads after encrypting into dest, so dest holds the copies
                        // that the site is checked against.
                        Assert.Empty(entry.ProcessEntry(null, false));
                    }
                    finally
                    {
                        // The server is killed in finally so that a failed run does not leave port
                        // 21 held for the next test in the "FTP port" collection.
                        server.Kill();
                    }
                }

                // Each uploaded file sits under backup in the same subfolder as in dest, and is
                // byte for byte the same as the local copy.
                foreach (string file in new[] { "a.txt.enc", Path.Combine("sub", "a.txt.enc") })
                    Assert.Equal(File.ReadAllBytes(Path.Combine(dest, file)), File.ReadAllBytes(Path.Combine(ftpRoot, "backup", file)));
            }
        }
    }
}
