/*
 * Runs a timed catch-the-monster round on a WinForms form, where one or two 32-pixel heroes chase
 * a single monster. A key press starts per-direction timers, and each of their ticks moves a hero
 * by speed pixels, while the check timer tests for contact, counts catches and moves the monster
 * to a new random spot. At 50 catches every timer is stopped and the Save button appears. Save
 * compares the run's total seconds against the record in easyhighScore.txt, where a lower time is
 * better. Callers set onePlayer, speed, time and the counters before calling setValue.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Media;
using System.Threading;

namespace Player
{
    public class Easygame : Form
    {
        /// <summary>
        /// Compared with 50 in both the key handler and the catch check; reaching 50 ends the run.
        /// </summary>
        public int monstercaught;//紀錄抓⾛幾隻怪物
        private bool change;//判斷變換hero形狀
        /// <summary>
        /// Pixels moved per 10 ms movement tick; at 0 neither hero moves.
        /// </summary>
        public int speed;//控制速度
        public bool onePlayer;//判斷使⽤者是否選擇雙⼈遊玩
        /// <summary>
        /// Best run in seconds, lower being better; int.MaxValue when no record file exists, so any
        /// finished run beats it.
        /// </summary>
        private int highestScore;//最⾼紀錄
        private PictureBox hero;
        private System.Windows.Forms.Timer timer1;
        private Label Catch;
        private Label Time;
        private PictureBox monster;
        private System.Windows.Forms.Timer Left;
        private System.Windows.Forms.Timer Right;
        private System.Windows.Forms.Timer Up;
        private System.Windows.Forms.Timer Down;
        private System.Windows.Forms.Timer chan;
        private Button Save;
        private PictureBox hero2;
        private System.Windows.Forms.Timer Left1;
        private System.Windows.Forms.Timer Right1;
        private System.Windows.Forms.Timer Up1;
        private System.Windows.Forms.Timer Down1;
        private System.Windows.Forms.Timer check;
        /// <summary>
        /// min and sec are advanced by timer1_Tick, and checkHighestScore turns them into min * 60
        /// + sec seconds.
        /// </summary>
        public int min = 0;//控制分鐘
        public int sec = 0;//控制秒
        public string time = "";//時間初始為0
        private IContainer components = null;

        public Easygame()
        {
            InitializeComponent();
            // The record is read once here, before any run; Save keeps a new one up to date.
            highestScore = getHighestScore();//呼叫取最⾼紀錄function
            // Reset only places the sprites and hides Save; it leaves the counters and the time as
            // they are.
            Reset();//開始遊戲
        }

        public void setValue() //設定時間和抓怪物數量歸零
        {
            Time.Text = time;//時間歸0
            Catch.Text = "捕捉哥布林:" + monstercaught.ToString() + "隻";//抓怪物數量歸零
            // With onePlayer set, hero2 is hidden and disabled; set onePlayer before calling.
            if (onePlayer) //為單⼈遊玩
            {
                hero2.Visible = false;
                hero2.Enabled = false;
            }
            else//為雙⼈遊玩
            {
                hero2.Visible = true;
                hero2.Enabled = true;
            }
        }

        /// <summary>
        /// The first block tests only the catch count and not the key, so any key, WASD included,
        /// starts the clock, the sprite swapping and the catch checks. Each direction key stops
        /// only its opposite timer, so pressing Left then Up leaves both running and the hero moves
        /// diagonally. Within this class a direction timer otherwise stops only in Stop.
        /// </summary>
        private void Easygame_KeyDown(object sender, KeyEventArgs e)
        {
            if (monstercaught < 50)
            {
                timer1.Start();
                chan.Start();
                check.Enabled = true;
                if (e.KeyCode == Keys.Left)
                {
                    Right.Stop();
                    Left.Start();
                }
                if (e.KeyCode == Keys.Right)
                {
                    Left.Stop();
                    Right.Start();
                }
                if (e.KeyCode == Keys.Up)
                {
                    Down.Stop();
                    Up.Start();
                }
                if (e.KeyCode == Keys.Down)
                {
                    Up.Stop();
                    Down.Start();
                }
            }

            // With onePlayer set, WASD is ignored and only the arrow-key hero moves.
            if (monstercaught < 50 && !onePlayer)
            {
                timer1.Start();
                chan.Start();
                if (e.KeyCode == Keys.A)
                {
                    Right1.Stop();
                    Left1.Start();
                }
                if (e.KeyCode == Keys.D)
                {
                    Left1.Stop();
                    Right1.Start();
                }
                if (e.KeyCode == Keys.W)
                {
                    Down1.Stop();
                    Up1.Start();
                }
                if (e.KeyCode == Keys.S)
                {
                    Up1.Stop();
                    Down1.Start();
                }
            }
        }

        /// <summary>
        /// Monster X is drawn from 0 to 477 and Y from 0 to 437, since Random.Next excludes its
        /// upper bound. This runs after every catch below 50, so both heroes also snap back to
        /// their start points on each catch.
        /// </summary>
        public void Reset() //遊戲初始化
        {
            Random random = new Random();
            hero.Location = new Point(229, 208);
            hero2.Location = new Point(197, 208);
            monster.Location = new Point(random.Next(0, 478), random.Next(0, 438));
            monster.Visible = true;
            Save.Visible = false;
        }

        /// <summary>
        /// Runs once a second (Interval 1000). It adds a second, rolls 60 seconds into a minute and
        /// pads seconds under 10 with a zero, e.g. min 1 and sec 5 shows 1:05.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e) //時間計時
        {
            sec++;

            // When the minute rolls over, sec has just been set to 0, so the padded form is the
            // one shown, e.g. 2:00.
            if (sec >= 60)
            {
                sec = 0;
                min++;

                if (sec < 10)
                {
                    Time.Text = "時間: " + min.ToString() + ":0" + sec.ToString();
                }
                else
                {
                    Time.Text = "時間: " + min.ToString() + ":" + sec.ToString();
                }
            }
            else
            {
                if (sec < 10)//秒數小於10，分秒格式為0:0
                {
                    Time.Text = "時間: " + min.ToString() + ":0" + sec.ToString();
                }
                else//秒數⼤於10，分秒格式為0:00
                {
                    Time.Text = "時間: " + min.ToString() + ":" + sec.ToString();
                }
            }
        }

        /// <summary>
        /// Toggled by chan every 200 ms; both heroes always show the same frame.
        /// </summary>
        private void image()//在⾛路時換變hero的圖
        {
            if (change)
            {
                hero.Image = Properties.Resources.hero;
                hero2.Image = Properties.Resources.hero;
                change = false;
            }
            else
            {
                hero.Image = Properties.Resources.oreh;
                hero2.Image = Properties.Resources.oreh;
                change = true;
            }
        }

        /// <summary>
        /// Stopping timer1 freezes min and sec, so the value Save compares is the time at the 50th
        /// catch.
        /// </summary>
        public void Stop()//關掉遊戲計時器
        {
            Right.Stop();
            Left.Stop();
            Up.Stop();
            Down.Stop();
            Right1.Stop();
            Left1.Stop();
            Up1.Stop();
            Down1.Stop();
            chan.Stop();
            check.Stop();
            timer1.Stop();
        }

        /// <summary>
        /// The bound is tested before the step, so a hero can end up to speed - 1 pixels past the
        /// edge, e.g. X 3 with speed 5 gives -2; the other seven movement handlers follow the same
        /// pattern.
        /// </summary>
        private void Left_Tick(object sender, EventArgs e)//hero向左移動
        {
            if (hero.Location.X > 0)
            {
                hero.Location = new Point(hero.Location.X - speed, hero.Location.Y);
            }
        }

        private void Right_Tick(object sender, EventArgs e)//hero向右移動
        {
            if (hero.Location.X < 478)
            {
                hero.Location = new Point(hero.Location.X + speed, hero.Location.Y);
            }
        }

        private void Up_Tick(object sender, EventArgs e)//hero向上移動
        {
            if (hero.Location.Y > 0)
            {
                hero.Location = new Point(hero.Location.X, hero.Location.Y - speed);
            }
        }

        private void Down_Tick(object sender, EventArgs e)//hero向下移動
        {
            if (hero.Location.Y < 438)
            {
                hero.Location = new Point(hero.Location.X, hero.Location.Y + speed);
            }
        }

        private void chan_Tick(object sender, EventArgs e)//呼叫走路時換變hero的圖
        {
            image();
        }

        private void Save_Click(object sender, EventArgs e)//儲存紀錄的按鈕
        {
            checkHighestScore();//呼叫checkHighestScore function
        }

        /// <summary>
        /// Returns int.MaxValue when the file is absent; Convert.ToInt32 throws FormatException if
        /// the file holds anything other than an integer.
        /// </summary>
        private int getHighestScore()//取最⾼分
        {
            int score = int.MaxValue;//初始化分數為⼀個⾮常⼤的值

            string filePath = "easyhighScore.txt";//找紀錄最⾼分的⽂字檔
            if (File.Exists(filePath))//if⽂字檔存在或沒誤
            {
                string text = File.ReadAllText(filePath);//讀取⽂字內容
                score = Convert.ToInt32(text);//將字串轉換為整數
            }
            return score;
        }

        private void saveHighestScore(int highestScore)//儲存最⾼分
        {
            string filePath = "easyhighScore.txt";//找紀錄最⾼分的⽂字檔
            // WriteAllText replaces the whole file, so it only ever holds the latest record.
            File.WriteAllText(filePath, highestScore.ToString());//將最⾼分寫進⽂字檔內
        }

        /// <summary>
        /// Only a strictly lower time counts, so a tie keeps the old record. E.g. 1 min 30 s gives
        /// 90, and against a record of 100 it saves 90. The else branch reads the file again to
        /// show the stored record as minutes and seconds.
        /// </summary>
        private void checkHighestScore()//判斷是否有新⾼分
        {
            if ((min * 60 + sec) < highestScore)//判斷秒數是否小於最⾼分
            {
                saveHighestScore(min * 60 + sec);//呼叫function
                // Also updated in memory, so pressing Save again for the same run sees a tie and
                // does not rewrite the file.
                highestScore = min * 60 + sec;
                MessageBox.Show("你打破了⽬前的最快紀錄：" + min.ToString() + "分" + sec.ToString() + "秒！");
            }
            else//沒有
            {
                MessageBox.Show("未打破⽬前的最快紀錄：" + (getHighestScore() / 60).ToString() + "分" + (getHighestScore() % 60).ToString() + "秒，繼續加油喔!");
            }
        }

        private void Left1_Tick(object sender, EventArgs e)//hero2向左移動
        {
            if (hero2.Location.X > 0)
            {
                hero2.Location = new Point(hero2.Location.X - speed, hero2.Location.Y);
            }
        }

        private void Up1_Tick(object sender, EventArgs e)//hero2向上移動
        {
            if (hero2.Location.Y > 0)
            {
                hero2.Location = new Point(hero2.Location.X, hero2.Location.Y - speed);
            }
        }

        private void Right1_Tick(object sender, EventArgs e)//hero2向右移動
        {
            if (hero2.Location.X < 478)
            {
                hero2.Location = new Point(hero2.Location.X + speed, hero2.Location.Y);
            }
        }

        private void Down1_Tick(object sender, EventArgs e)//hero2向下移動
        {
            if (hero2.Location.Y < 438)
            {
                hero2.Location = new Point(hero2.Location.X, hero2.Location.Y + speed);
            }
        }

        /// <summary>
        /// Runs at a 1 ms interval once a key press has enabled it, and each hit moves the monster
        /// at once through Reset, so one contact counts once.
        /// </summary>
        private void check_Tick(object sender, EventArgs e)//確認hero是否抓到怪物
        {
            // Two 32x32 sprites count as touching when their boxes overlap or share an edge, e.g.
            // hero X 100 and monster X 132 still counts. Either hero can score, the second only when
            // two play.
            if ((hero.Location.X <= monster.Location.X + 32 && monster.Location.X <= hero.Location.X + 32 && hero.Location.Y <= monster.Location.Y + 32 && monster.Location.Y <= hero.Location.Y + 32) || (!onePlayer && hero2.Location.X <= monster.Location.X + 32 && monster.Location.X <= hero2.Location.X + 32 && hero2.Location.Y <= monster.Location.Y + 32 && monster.Location.Y <= hero2.Location.Y + 32))
            {
                monstercaught++;
                Catch.Text = "捕捉哥布林:" + monstercaught.ToString() + "隻";
                // Leaving monstercaught at 50 keeps KeyDown from restarting the timers after Stop.
                if (monstercaught >= 50)//抓到超過50隻結束遊戲
                {
                    hero.Location = new Point(229, 208);
                    hero2.Location = new Point(261, 208);
                    monster.Visible = false;
                    Save.Visible = true;
                    Stop();
                }
                else
                {
                    Reset();
                }
            }
        }

        /// <summary>
        /// Disposes the timers, all of which were created with components as their container.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Movement timers tick every 10 ms, chan every 200 ms, timer1 every 1000 ms and check
        /// every 1 ms. hero2 starts hidden and disabled until setValue shows it, and the form's
        /// KeyDown is wired to Easygame_KeyDown here.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Easygame));
            this.hero = new System.Windows.Forms.PictureBox();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.Catch = new System.Windows.Forms.Label();
            this.Time = new System.Windows.Forms.Label();
            this.monster = new System.Windows.Forms.PictureBox();
            this.Left = new System.Windows.Forms.Timer(this.components);
            this.Right = new System.Windows.Forms.Timer(this.components);
            this.Up = new System.Windows.Forms.Timer(this.components);
            this.Down = new System.Windows.Forms.Timer(this.components);
            this.chan = new System.Windows.Forms.Timer(this.components);
            this.Save = new System.Windows.Forms.Button();
            this.hero2 = new System.Windows.Forms.PictureBox();
            this.Left1 = new System.Windows.Forms.Timer(this.components);
            this.Right1 = new System.Windows.Forms.Timer(this.components);
            this.Up1 = new System.Windows.Forms.Timer(this.components);
            this.Down1 = new System.Windows.Forms.Timer(this.components);
            this.check = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.hero)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.monster)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.hero2)).BeginInit();
            this.SuspendLayout();
            // 
            // hero
            // 
            this.hero.BackColor = System.Drawing.Color.Transparent;
            this.hero.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.hero.Image = global::Player.Properties.Resources.hero;
            this.hero.Location = new System.Drawing.Point(229, 208);
            this.hero.Name = "hero";
            this.hero.Size = new System.Drawing.Size(32, 32);
            this.hero.TabIndex = 0;
            this.hero.TabStop = false;
            this.hero.WaitOnLoad = true;
            // 
            // timer1
            // 
            this.timer1.Interval = 1000;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // Catch
            // 
            this.Catch.AutoSize = true;
            this.Catch.BackColor = System.Drawing.Color.Transparent;
            this.Catch.Font = new System.Drawing.Font("微軟正黑體", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.Catch.ForeColor = System.Drawing.SystemColors.ButtonHighlight;
            this.Catch.Location = new System.Drawing.Point(35, 33);
            this.Catch.Name = "Catch";
            this.Catch.Size = new System.Drawing.Size(161, 26);
            this.Catch.TabIndex = 1;
            this.Catch.Text = "捕捉哥布林: 0隻";
            // 
            // Time
            // 
            this.Time.AutoSize = true;
            this.Time.BackColor = System.Drawing.Color.Transparent;
            this.Time.Font = new System.Drawing.Font("微軟正黑體", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.Time.ForeColor = System.Drawing.SystemColors.ButtonHighlight;
            this.Time.Location = new System.Drawing.Point(344, 33);
            this.Time.Name = "Time";
            this.Time.Size = new System.Drawing.Size(108, 26);
            this.Time.TabIndex = 2;
            this.Time.Text = "時間: 0:00";
            // 
            // monster
            // 
            this.monster.BackColor = System.Drawing.Color.Transparent;
            this.monster.Image = global::Player.Properties.Resources.monster;
            this.monster.Location = new System.Drawing.Point(89, 118);
            this.monster.Name = "monster";
            this.monster.Size = new System.Drawing.Size(32, 32);
            this.monster.TabIndex = 3;
            this.monster.TabStop = false;
            // 
            // Left
            // 
            this.Left.Interval = 10;
            this.Left.Tick += new System.EventHandler(this.Left_Tick);
            // 
            // Right
            // 
            this.Right.Interval = 10;
            this.Right.Tick += new System.EventHandler(this.Right_Tick);
            // 
            // Up
            // 
            this.Up.Interval = 10;
            this.Up.Tick += new System.EventHandler(this.Up_Tick);
            // 
            // Down
            // 
            this.Down.Interval = 10;
            this.Down.Tick += new System.EventHandler(this.Down_Tick);
            // 
            // chan
            // 
            this.chan.Interval = 200;
            this.chan.Tick += new System.EventHandler(this.chan_Tick);
            // 
            // Save
            // 
            this.Save.AutoSize = true;
            this.Save.Cursor = System.Windows.Forms.Cursors.Hand;
            this.Save.Font = new System.Drawing.Font("微軟正黑體", 15.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(136)));
            this.Save.Location = new System.Drawing.Point(201, 353);
            this.Save.Name = "Save";
            this.Save.Size = new System.Drawing.Size(107, 36);
            this.Save.TabIndex = 5;
            this.Save.Text = "儲存紀錄";
            this.Save.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.Save.UseVisualStyleBackColor = true;
            this.Save.Visible = false;
            this.Save.Click += new System.EventHandler(this.Save_Click);
            // 
            // hero2
            // 
            this.hero2.BackColor = System.Drawing.Color.Transparent;
            this.hero2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.hero2.Enabled = false;
            this.hero2.Image = global::Player.Properties.Resources.oreh;
            this.hero2.Location = new System.Drawing.Point(286, 208);
            this.hero2.Name = "hero2";
            this.hero2.Size = new System.Drawing.Size(32, 32);
            this.hero2.TabIndex = 6;
            this.hero2.TabStop = false;
            this.hero2.Visible = false;
            this.hero2.WaitOnLoad = true;
            // 
            // Left1
            // 
            this.Left1.Interval = 10;
            this.Left1.Tick += new System.EventHandler(this.Left1_Tick);
            // 
            // Right1
            // 
            this.Right1.Interval = 10;
            this.Right1.Tick += new System.EventHandler(this.Right1_Tick);
            // 
            // Up1
            // 
            this.Up1.Interval = 10;
            this.Up1.Tick += new System.EventHandler(this.Up1_Tick);
            // 
            // Down1
            // 
            this.Down1.Interval = 10;
            this.Down1.Tick += new System.EventHandler(this.Down1_Tick);
            // 
            // check
            // 
            this.check.Interval = 1;
            this.check.Tick += new System.EventHandler(this.check_Tick);
            // 
            // Easygame
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImage = global::Player.Properties.Resources.background;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.ClientSize = new System.Drawing.Size(509, 477);
            this.Controls.Add(this.hero2);
            this.Controls.Add(this.monster);
            this.Controls.Add(this.hero);
            this.Controls.Add(this.Save);
            this.Controls.Add(this.Time);
            this.Controls.Add(this.Catch);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "Easygame";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Easy";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Easygame_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.hero)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.monster)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.hero2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
