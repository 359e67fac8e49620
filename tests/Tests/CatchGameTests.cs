using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DalviVo.Models;
using Xunit;

namespace Tests
{
    public class CatchGameTests
    {
        static readonly Type[] Levels = { typeof(Player.Easygame), typeof(Player.Normalgame), typeof(Player.Hardgame) };

        static object Field(object target, string name) =>
            target.GetType().GetField(name, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance).GetValue(target);

        static Timer Timer(Form game, string name) => (Timer)Field(game, name);

        static void Tick(Form game, string timer) => Messages.Call(Timer(game, timer), "OnTick", EventArgs.Empty);

        static void Key(Form game, Keys key) => Messages.Call(game, "OnKeyDown", new KeyEventArgs(key));

        static Form Level(Type type)
        {
            var game = (Form)Activator.CreateInstance(type);
            type.GetField("speed").SetValue(game, 4);
            type.GetField("onePlayer").SetValue(game, true);
            game.Show();
            return game;
        }

        [Fact]
        public void TheStartWindowOpensEachLevelForOneOrTwoPlayers()
        {
            foreach (bool two in new[] { false, true })
                foreach (string level in new[] { "Easy", "Normal", "Hard" })
                    using (var start = new Player.Form1())
                    {
                        start.Show();
                        ((RadioButton)Messages.Find(start, two ? "twoPlayers" : "onePlayer")).Checked = true;
                        ((Button)Messages.Find(start, level)).PerformClick();
                        using (Form game = Application.OpenForms.Cast<Form>().Single(f => f.Text == level))
                        {
                            Control hero2 = Messages.Find(game, "hero2");
                            Assert.Equal(two, hero2.Visible);
                            int y = hero2.Top;
                            Key(game, Keys.W);
                            Assert.Equal(two, Timer(game, "Up1").Enabled);
                            if (two) Tick(game, "Up1");
                            Assert.Equal(two ? y - 4 : y, hero2.Top);
                        }
                    }
        }

        [Fact]
        public void ArrowKeysMoveTheHeroWithinTheFieldAndACatchMovesTheGoblin()
        {
            foreach (Type type in Levels)
                using (Form game = Level(type))
                {
                    Control hero = Messages.Find(game, "hero"), monster = Messages.Find(game, "monster");
                    Assert.False(Timer(game, "timer1").Enabled);
                    monster.Location = new Point(165, 208);
                    Tick(game, "check");
                    Key(game, Keys.Right);
                    Assert.True(Timer(game, "timer1").Enabled);
                    Assert.True(Timer(game, "Right").Enabled);
                    hero.Location = new Point(470, 100);
                    for (int i = 0; i < 4; i++) Tick(game, "Right");
                    Assert.Equal(new Point(478, 100), hero.Location);
                    monster.Location = hero.Location;
                    Tick(game, "check");
                    Assert.Equal("捕捉哥布林:1隻", Messages.Find(game, "Catch").Text);
                    Assert.NotEqual(new Point(478, 100), monster.Location);
                    if (type == typeof(Player.Easygame)) continue;
                    Point before = monster.Location;
                    Tick(game, "delay");
                    Assert.NotEqual(before, monster.Location);
                }
        }

        static string Finish(Type type, int min, int sec)
        {
            using (Form game = Level(type))
            {
                type.GetField("monstercaught").SetValue(game, 49);
                Key(game, Keys.Left);
                Messages.Find(game, "monster").Location = Messages.Find(game, "hero").Location;
                Tick(game, "check");
                Assert.True(Messages.Find(game, "Save").Visible);
                Assert.False(Timer(game, "timer1").Enabled);
                type.GetField("min").SetValue(game, min);
                type.GetField("sec").SetValue(game, sec);
                return Assert.Single(Messages.Answer(() => ((Button)Messages.Find(game, "Save")).PerformClick()));
            }
        }

        [Fact]
        public void FiftyCatchesEndTheRoundAndSaveKeepsOnlyAFasterTime()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            string was = Environment.CurrentDirectory;
            Environment.CurrentDirectory = folder;
            try
            {
                foreach (Type type in Levels)
                {
                    string record = type.Name.Replace("game", "").ToLower() + "highScore.txt";
                    Assert.StartsWith("你打破了", Finish(type, 1, 5));
                    Assert.Equal("65", File.ReadAllText(record));
                    string slower = Finish(type, 1, 10);
                    Assert.StartsWith("未打破", slower);
                    Assert.Contains("1分5秒", slower);
                    Assert.Equal("65", File.ReadAllText(record));
                }
            }
            finally
            {
                Environment.CurrentDirectory = was;
                Directory.Delete(folder, true);
            }
        }

        // A picture with a red piece at x 0 and a blue one at x 30, and 20-pixel areas on its top row.
        static Bitmap Picture()
        {
            var image = new Bitmap(200, 40);
            using (Graphics g = Graphics.FromImage(image))
            {
                g.Clear(Color.White);
                g.FillRectangle(Brushes.Red, 0, 0, 20, 20);
                g.FillRectangle(Brushes.Blue, 30, 0, 20, 20);
            }
            return image;
        }

        static RecInfo Area(int group, int x) => new RecInfo { Group = group, Info = new RectangleInfo { X = x, Y = 0, Width = 20, Height = 20 } };

        static void Mouse(PictureBox box, string e, int x) => Messages.Call(box, e, new MouseEventArgs(MouseButtons.Left, 1, x, 5, 0));

        static Color Pixel(PictureBox box, int x) => ((Bitmap)box.Image).GetPixel(x, 5);

        [Fact]
        public void APieceGoesOnlyToATargetOfItsGroupAndResetAndOkWork()
        {
            Bitmap image = Picture();
            List<RectangleInfo> saved = null;
            using (var form = new Player.frmSelectAndPlace(1, "SingleInstance", image,
                new List<RecInfo> { Area(1, 0), Area(2, 30) }, new List<RecInfo> { Area(1, 100), Area(2, 130) },
                null, answers => saved = answers))
            {
                form.Show();
                var box = (PictureBox)Messages.Find(form, "pictureBox1");
                Action<string, int> mouse = (e, x) => Mouse(box, e, x);
                Func<int, Color> pixel = x => Pixel(box, x);
                mouse("OnMouseDown", 5);
                mouse("OnMouseMove", 135);
                mouse("OnMouseUp", 135);
                Assert.Equal(Color.White.ToArgb(), pixel(135).ToArgb());
                mouse("OnMouseMove", 105);
                mouse("OnMouseUp", 105);
                Assert.Equal(Color.Red.ToArgb(), pixel(105).ToArgb());
                Assert.Equal(Color.White.ToArgb(), pixel(5).ToArgb());
                ((Button)Messages.Find(form, "btnReset")).PerformClick();
                Assert.Same(image, box.Image);
                Assert.Empty((List<RectangleInfo>)Field(form, "listAnswer"));
                mouse("OnMouseDown", 5);
                mouse("OnMouseMove", 105);
                mouse("OnMouseUp", 105);
                ((Button)Messages.Find(form, "button2")).PerformClick();
                RectangleInfo answer = Assert.Single(saved);
                Assert.Equal(new[] { 0, 0, 20, 20 }, new[] { answer.X, answer.Y, answer.Width, answer.Height });
            }
        }

        [Fact]
        public void ASavedPieceCanBeTakenBackAndAReturnedPieceStaysWhereItIsDropped()
        {
            using (var form = new Player.frmSelectAndPlace(1, "SingleInstance", Picture(), new List<RecInfo> { Area(1, 0), Area(1, 30) },
                new List<RecInfo> { Area(1, 100), Area(1, 130) }, new List<RectangleInfo> { Area(1, 30).Info }, answers => { }))
            {
                form.Show();
                var box = (PictureBox)Messages.Find(form, "pictureBox1");
                Action<string, int> mouse = (e, x) => Mouse(box, e, x);
                Func<int, int> pixel = x => Pixel(box, x).ToArgb();
                box.Refresh();
                mouse("OnMouseDown", 5);
                mouse("OnMouseMove", 135);
                mouse("OnMouseUp", 135);
                mouse("OnMouseDown", 105);
                mouse("OnMouseMove", 5);
                mouse("OnMouseUp", 5);
                box.Refresh();
                Assert.Equal(new[] { Color.Blue, Color.White, Color.White, Color.Red }.Select(c => c.ToArgb()),
                    new[] { 5, 35, 105, 135 }.Select(pixel));
            }
        }
    }
}
