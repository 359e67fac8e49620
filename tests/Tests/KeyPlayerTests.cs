using System.IO;
using System.Windows.Forms;
using Xunit;

namespace Tests
{
    public class KeyPlayerTests
    {
        static Control Find(Form form, string name) => form.Controls.Find(name, true)[0];

        static System.Collections.Generic.List<string> Drop(Form form, params string[] files)
        {
            var data = new DataObject(DataFormats.FileDrop, files);
            var e = new DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy);
            return Messages.Answer(() => Messages.Call(Find(form, "fileDropBox"), "OnDragDrop", e));
        }

        [Fact]
        public void TheWindowOffersItsDropBoxAndOpenButtonAndRefusesOtherDrops()
        {
            using (var form = new WindowsFormsApp1.Form1())
            {
                form.Show();
                Assert.True(Find(form, "fileDropBox").Visible);
                Assert.True(Find(form, "fileDropBox").AllowDrop);
                Assert.True(Find(form, "button1").Visible);
                string text = Path.GetTempFileName();
                Assert.Equal(new[] { "指定出来るファイル数はMP4です。" }, Drop(form, text));
                Assert.Equal(new[] { "指定出来るファイル数は一つです。" }, Drop(form, text, text));
            }
        }
    }
}
