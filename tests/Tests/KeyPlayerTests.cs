/*
 * Tests the player window by driving it the way a user would. Each test builds a Form1, shows it,
 * and hands it files through Drop, which calls the drop box's OnDragDrop by reflection.
 * Messages.Answer clicks away any message boxes that appear and returns their texts. Encrypted
 * inputs are small temporary .mp4 files made from a fixed header plus a key id. One test also
 * writes its own registry entry and deletes it afterwards.
 */
using System;
using System.IO;
using System.Linq;
using System.Management;
using System.Windows.Forms;
using Xunit;

namespace Tests
{
    public class KeyPlayerTests
    {
        /// <summary>
        /// Returns the texts of the message boxes shown while the drop runs, each answered with OK;
        /// an empty list means no box appeared.
        /// </summary>
        static System.Collections.Generic.List<string> Drop(Form form, params string[] files)
        {
            var data = new DataObject(DataFormats.FileDrop, files);
            // The position values are zero and Copy is both the allowed and the chosen effect, so
            // only the file list carries meaning.
            var e = new DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            return Messages.Answer(() => Messages.Call(Messages.Find(form, "fileDropBox"), "OnDragDrop", e));
        }

        // An .mp4 whose first bytes hold the common-encryption box with the given key id.
        static string EncryptedVideo(string kid)
        {
            string hex = "0000001C66747970" + "63656E630001000000000028736368690000002074656E630000000000000108" + kid;
            string video = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".mp4");
            // Each pair of hex digits becomes one byte, so the 32-digit kid adds 16 bytes to the
            // file.
            File.WriteAllBytes(video, Enumerable.Range(0, hex.Length / 2).Select(i => Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray());
            return video;
        }

        /// <summary>
        /// Overwrites the start of a random 32-digit uppercase GUID, so the length stays 32; for
        /// example, "1" gives "1" followed by 31 random digits.
        /// </summary>
        static string RandomKid(string start) => start + Guid.NewGuid().ToString("N").ToUpperInvariant().Substring(start.Length);

        [Fact]
        public void TheWindowOffersItsDropBoxAndOpenButtonAndRefusesOtherDrops()
        {
            using (var form = new WindowsFormsApp1.Form1())
            {
                // Visible reads true only once the form is shown, so Show must come before the
                // checks.
                form.Show();
                Assert.True(Messages.Find(form, "fileDropBox").Visible);
                Assert.True(Messages.Find(form, "fileDropBox").AllowDrop);
                Assert.True(Messages.Find(form, "button1").Visible);
                // GetTempFileName gives a .tmp file, so the single drop gets one refusal and the
                // double drop of the same path gets another.
                string text = Path.GetTempFileName();
                Assert.Equal(new[] { "指定出来るファイル数はMP4です。" }, Drop(form, text));
                Assert.Equal(new[] { "指定出来るファイル数は一つです。" }, Drop(form, text, text));
            }
        }

        [Fact]
        public void APlainMp4StartsThePlayerWithItsPathAndTheWindowCloses()
        {
            // A fresh folder keeps the core links and the video apart from other runs, and the
            // whole tree is deleted in finally.
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            string video = Path.Combine(folder, "plain video.mp4");
            File.WriteAllBytes(video, new byte[2000]);
            // The player stands in as echo: Mono checks core\mpv.exe by that very name, then runs core/mpv.exe.
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("sh", @"-c ""mkdir core && ln -s /bin/echo core/mpv.exe && ln -s /bin/echo 'core\\mpv.exe'""")
                { WorkingDirectory = folder, UseShellExecute = false }).WaitForExit();
            string start = Environment.CurrentDirectory;
            // The working directory is switched to the folder so that core/mpv.exe resolves there;
            // finally restores it even when an assertion fails.
            Environment.CurrentDirectory = folder;
            try
            {
                using (var form = new WindowsFormsApp1.Form1())
                {
                    form.Show();
                    Assert.Empty(Drop(form, video));
                    // echo prints the arguments it was given, so the player's first output line is
                    // expected to equal the dropped path.
                    Assert.Equal(video, form.player.StandardOutput.ReadLine());
                    Assert.True(form.IsDisposed);
                }
            }
            finally
            {
                Environment.CurrentDirectory = start;
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void AnEncryptedMp4WithAZeroKeyIdAndNoKeyFileGetsTheMissingKeyFileMessage()
        {
            using (var form = new WindowsFormsApp1.Form1())
            {
                form.Show();
                // StartsWith allows for text that follows the fixed opening of the message.
                Assert.StartsWith("キーファイルが存在しません。", Drop(form, EncryptedVideo(RandomKid("00000000"))).Single());
                Assert.True(Messages.Find(form, "fileDropBox").Visible);
            }
        }

        [Fact]
        public void AnotherKeyIdRefusedByTheLicenceServerShowsTheSignInThatClearEmptiesAndSendAsksAgain()
        {
            using (var form = new WindowsFormsApp1.Form1())
            {
                form.Show();
                Assert.Empty(Drop(form, EncryptedVideo(RandomKid("1"))));
                // No message box appears, and the drop box is hidden while the sign-in controls
                // take its place.
                Assert.False(Messages.Find(form, "fileDropBox").Visible);
                Messages.Find(form, "textBox_userId").Text = "user";
                Messages.Find(form, "textBox_password").Text = "password";
                ((Button)Messages.Find(form, "clearButton")).PerformClick();
                Assert.Equal("", Messages.Find(form, "textBox_userId").Text);
                Assert.Equal("", Messages.Find(form, "textBox_password").Text);
                Assert.Equal(new[] { "正常に認証出来ませんでした。" }, Messages.Answer(((Button)Messages.Find(form, "sousinButton")).PerformClick));
                Assert.True(Messages.Find(form, "textBox_password").Visible);
            }
        }

        [Fact]
        public void AnExpiredLicenceInTheRegistryGetsTheExpiryMessageAndIsDeleted()
        {
            string kid = RandomKid("1");
            string[] uuid = ((string)new ManagementClass("Win32_ComputerSystemProduct").GetInstances()[0].Properties["UUID"].Value).Split('-');
            // Reorders the dash-separated UUID groups as third, fourth, second, fifth and first;
            // for example, A-B-C-D-E becomes CDBEA.
            string machineKey = uuid[2] + uuid[3] + uuid[1] + uuid[4] + uuid[0];
            using (var form = new WindowsFormsApp1.Form1())
            {
                string name = (string)Messages.Call(form, "AesEnc", kid, machineKey);
                string past = DateTime.Now.AddDays(-1).ToString();
                // Stores an encrypted value whose first and last fields are both one day in the
                // past, under a name encrypted from the kid.
                Messages.Call(form, "RegSet", name, Messages.Call(form, "AesEnc", past + ";key;" + past, machineKey));
                try
                {
                    form.Show();
                    Assert.Equal(new[] { "再生期限が過ぎました。" }, Drop(form, EncryptedVideo(kid)));
                    // After the refused drop, reading the name gives "no".
                    Assert.Equal("no", Messages.Call(form, "RegLoad", name));
                }
                finally
                {
                    // Removes the entry even if an assertion failed, so no test entry stays in the
                    // registry.
                    Messages.Call(form, "RegDel", name);
                }
            }
        }
    }
}
