/*
 * Each test drives EncryptionApp the way a command line would: ParseCommandLine turns the
 * arguments into a ProcessArgs, checked against the known switches, and ExecuteProcess carries
 * that ProcessArgs out on real files in a TempFolder. One test checks where the output lands and
 * that the source stays. One checks how the parser reads the arguments. One checks that the
 * process window, built with no arguments, is disposed when its Cancel button is clicked.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using fenvibex.DEncrypt.Core;
using fenvibex.DEncrypt.Core.Forms;
using Xunit;

namespace DEncrypt.Tests
{
    public class CommandLineTests
    {
        /// <summary>
        /// These are the switches the parser is told about. The "/x" given in ParsingRules is not
        /// among them, and that line still parses to an encrypt run.
        /// </summary>
        private static readonly List<string> Switches = new List<string> { "/e", "/E", "/d", "/D", "/c", "/s", "/R", "/dest", "/key", "/m", "/h" };

        [Fact]
        public void SilentEncryptWithZipWritesToTheDestination()
        {
            using (TempFolder t = new TempFolder())
            {
                string src = t.Sub("src"), dest = t.Sub("dest");
                File.WriteAllText(Path.Combine(src, "report.txt"), "report");

                // This asks for an encrypt run (/e) that is silent (/s) and compressed (/c), with
                // its output in dest and k1 as the key. Its output name is report_txt.zip.enc: the
                // dot before the extension becomes an underscore, then .zip and .enc are added.
                ProcessArgs args = EncryptionApp.ParseCommandLine(new[] { "/e", "/s", "/c", "/dest=" + dest, "/key=k1", Path.Combine(src, "report.txt") }, Switches);
                EncryptionApp.ExecuteProcess(args);

                Assert.True(File.Exists(Path.Combine(dest, "report_txt.zip.enc")));
                // Encrypting leaves the source file where it was.
                Assert.True(File.Exists(Path.Combine(src, "report.txt")));
            }
        }

        [Fact]
        public void ParsingRules()
        {
            using (TempFolder t = new TempFolder())
            {
                string file = Path.Combine(t.Path, "my file.txt.enc");
                File.WriteAllText(file, "x");

                // A source first is an "open with": decrypt. The rest of the line is the one path.
                ProcessArgs open = EncryptionApp.ParseCommandLine(new[] { t.Path + "/my", "file.txt.enc" }, Switches);
                Assert.Equal(ProcessType.Decrypt, open.Process);
                // The two arguments "…/my" and "file.txt.enc" are joined with a space, so the
                // source is the path of "my file.txt.enc".
                Assert.Equal(file, open.Source);
                // An open-with run has no key, so the password is empty rather than the default
                // key.
                Assert.Equal(string.Empty, open.Password);

                // /E puts the output beside the source; silent with no key takes the default key.
                ProcessArgs beside = EncryptionApp.ParseCommandLine(new[] { "/E", "/s", "/x", file }, Switches);
                Assert.Equal(ProcessType.Encrypt, beside.Process);
                // The folder that holds the source file becomes the destination.
                Assert.Equal(t.Path, beside.DestinationFolder);
                Assert.Equal(EncryptionApp.DefaultKey, beside.Password);

                // A switch counts once: the first /key wins.
                ProcessArgs keyed = EncryptionApp.ParseCommandLine(new[] { "/d", "/key=one", "/key=two", "/dest=" + t.Path, file }, Switches);
                Assert.Equal("one", keyed.Password);
                Assert.Equal(t.Path, keyed.DestinationFolder);
                // Without /s the run is not silent, even when /dest is given.
                Assert.False(keyed.Silent);

                // With no arguments at all, the parser gives null.
                Assert.Null(EncryptionApp.ParseCommandLine(new string[0], Switches));
            }
        }

        [Fact]
        public void CancelClosesTheProcessWindowMadeWithoutArguments()
        {
            using (frmCryptProcess form = new frmCryptProcess())
            {
                form.Show();
                ((Button)typeof(frmCryptProcess).GetField("btnCancel", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).PerformClick();
                // A form shown with Show is disposed when it closes, so IsDisposed proves that
                // Cancel closed the window.
                Assert.True(form.IsDisposed);
            }
        }
    }
}
