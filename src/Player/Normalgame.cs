/*
 * Runs a timed round in which one or two sprites chase a monster that jumps to a random spot every
 * two seconds. Key presses start the clock, sprite swap, overlap check and monster timers, and
 * arrow or WASD keys start 10 ms timers that step each hero by speed pixels. A catch is counted
 * when a hero's 32-pixel box meets the monster's, after which Reset moves the monster. The
 * fiftieth catch stops every timer and shows Save, which checks the elapsed time against the best
 * time in normalhighScore.txt.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Player;

public class Normalgame : Form
{
	/// <summary>
	/// Number of catches; at 50 the round ends and key presses no longer restart anything.
	/// </summary>
	public int monstercaught;

	private bool change;

	private Random random = new Random();

	/// <summary>
	/// Step size in pixels per movement tick; this class never sets it, so it stays 0 until the
	/// caller assigns it.
	/// </summary>
	public int speed;

	/// <summary>
	/// True leaves hero2 hidden by setValue, ignores WASD and skips hero2 in the catch test.
	/// </summary>
	public bool onePlayer;

	/// <summary>
	/// Best time in total seconds, read once at construction and updated when Save sets a new one.
	/// </summary>
	private int highestScore;

	private IContainer components = null;

	private PictureBox monster;

	private PictureBox hero;

	private Label Time;

	private Label Catch;

	private Timer timer1;

	private Timer delay;

	/// <summary>
	/// Left, Right, Up and Down move hero; the same names ending in 1 move hero2.
	/// </summary>
	private Timer Left;

	private Timer Right;

	private Timer Up;

	private Timer Down;

	private Timer chan;

	private PictureBox hero2;

	private Button Save;

	private Timer Down1;

	private Timer Up1;

	private Timer Right1;

	private Timer Left1;

	private Timer check;

	public int min = 0;

	public int sec = 0;

	public string time = "";

	public Normalgame()
	{
		InitializeComponent();
		highestScore = getHighestScore();
		Reset();
	}

	/// <summary>
	/// Copies the time text and catch count into the labels, and shows the second hero only when
	/// onePlayer is false.
	/// </summary>
	public void setValue()
	{
		Time.Text = time;
		Catch.Text = "捕捉哥布林:" + monstercaught.ToString() + "隻";
		if (!onePlayer)
		{
			hero2.Visible = true;
			hero2.Enabled = true;
		}
		else
		{
			hero2.Visible = false;
			hero2.Enabled = false;
		}
	}

	/// <summary>
	/// Any key, not only movement keys, starts the game timers. A direction key stops only the
	/// opposite one, so a horizontal and a vertical timer can both run and the hero travels
	/// diagonally until the opposite key or Stop halts it.
	/// </summary>
	private void Normalgame_KeyDown(object sender, KeyEventArgs e)
	{
		if (monstercaught < 50)
		{
			timer1.Start();
			chan.Start();
			check.Start();
			delay.Start();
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
	/// X up to 477 and Y up to 437 keep the 32-pixel monster box inside the 509×477 client area.
	/// </summary>
	public void Reset()
	{
		hero.Location = new Point(229, 208);
		hero2.Location = new Point(197, 208);
		monster.Location = new Point(random.Next(0, 478), random.Next(0, 438));
		monster.Visible = true;
		Save.Visible = false;
		// Restarting delay resets its countdown, so the monster holds its new spot for a full two
		// seconds.
		delay.Stop();
		delay.Start();
	}

	/// <summary>
	/// At 60 seconds sec wraps to 0 and min advances, so min 0, sec 59 shows "1:00".
	/// </summary>
	private void timer1_Tick(object sender, EventArgs e)
	{
		sec++;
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
		else if (sec < 10)
		{
			Time.Text = "時間: " + min.ToString() + ":0" + sec.ToString();
		}
		else
		{
			Time.Text = "時間: " + min.ToString() + ":" + sec.ToString();
		}
	}

	private void delay_Tick(object sender, EventArgs e)
	{
		monster.Location = new Point(random.Next(0, 478), random.Next(0, 438));
	}

	private void image()
	{
		if (change)
		{
			hero.Image = Player.Properties.Resources.hero;
			hero2.Image = Player.Properties.Resources.hero;
			change = false;
		}
		else
		{
			hero.Image = Player.Properties.Resources.oreh;
			hero2.Image = Player.Properties.Resources.oreh;
			change = true;
		}
	}

	/// <summary>
	/// Stops all twelve timers; only KeyDown restarts them, and it does nothing after 50 catches.
	/// </summary>
	public void Stop()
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
		timer1.Stop();
		delay.Stop();
		check.Stop();
	}

	private void Left_Tick(object sender, EventArgs e)
	{
		// The bound is checked before moving, so with speed 4 a hero at X 2 lands at -2 and then
		// stays.
		if (hero.Location.X > 0)
		{
			hero.Location = new Point(hero.Location.X - speed, hero.Location.Y);
		}
	}

	private void Right_Tick(object sender, EventArgs e)
	{
		if (hero.Location.X < 478)
		{
			hero.Location = new Point(hero.Location.X + speed, hero.Location.Y);
		}
	}

	private void Up_Tick(object sender, EventArgs e)
	{
		if (hero.Location.Y > 0)
		{
			hero.Location = new Point(hero.Location.X, hero.Location.Y - speed);
		}
	}

	private void Down_Tick(object sender, EventArgs e)
	{
		if (hero.Location.Y < 438)
		{
			hero.Location = new Point(hero.Location.X, hero.Location.Y + speed);
		}
	}

	private void chan_Tick(object sender, EventArgs e)
	{
		image();
	}

	private void Left1_Tick(object sender, EventArgs e)
	{
		if (hero2.Location.X > 0)
		{
			hero2.Location = new Point(hero2.Location.X - speed, hero2.Location.Y);
		}
	}

	private void Up1_Tick(object sender, EventArgs e)
	{
		if (hero2.Location.Y > 0)
		{
			hero2.Location = new Point(hero2.Location.X, hero2.Location.Y - speed);
		}
	}

	private void Right1_Tick(object sender, EventArgs e)
	{
		if (hero2.Location.X < 478)
		{
			hero2.Location = new Point(hero2.Location.X + speed, hero2.Location.Y);
		}
	}

	private void Down1_Tick(object sender, EventArgs e)
	{
		if (hero2.Location.Y < 438)
		{
			hero2.Location = new Point(hero2.Location.X, hero2.Location.Y + speed);
		}
	}

	private void Save_Click(object sender, EventArgs e)
	{
		checkHighestScore();
	}

	/// <summary>
	/// int.MaxValue stands in when no file exists, so any first finished time becomes the record; a
	/// non-numeric file makes Convert.ToInt32 throw.
	/// </summary>
	private int getHighestScore()
	{
		int result = int.MaxValue;
		string path = "normalhighScore.txt";
		if (File.Exists(path))
		{
			string s = File.ReadAllText(path);
			result = Convert.ToInt32(s);
		}
		return result;
	}

	private void saveHighestScore(int highestScore)
	{
		string path = "normalhighScore.txt";
		File.WriteAllText(path, highestScore.ToString());
	}

	private void checkHighestScore()
	{
		// Total seconds decide the record: 2 min 10 sec is 130 and replaces a stored 150.
		if (min * 60 + sec < highestScore)
		{
			saveHighestScore(min * 60 + sec);
			highestScore = min * 60 + sec;
			MessageBox.Show("你打破了⽬前的最快紀錄：" + min.ToString() + "分" + sec.ToString() + "秒！");
		}
		else
		{
			MessageBox.Show("未打破⽬前的最快紀錄：" + (getHighestScore() / 60).ToString() + "分" + (getHighestScore() % 60).ToString() + "秒，繼續加油喔!");
		}
	}

	/// <summary>
	/// A catch needs each box within 32 pixels of the other on both axes, with touching edges
	/// counting. Hero (229,208) and monster (200,180) give 229≤232, 200≤261, 208≤212 and 180≤240,
	/// so that is a catch. hero wins over hero2 when both touch, so one catch per tick at most.
	/// </summary>
	private void check_Tick(object sender, EventArgs e)
	{
		if (hero.Location.X <= monster.Location.X + 32 && monster.Location.X <= hero.Location.X + 32 && hero.Location.Y <= monster.Location.Y + 32 && monster.Location.Y <= hero.Location.Y + 32)
		{
			monstercaught++;
			Catch.Text = "捕捉哥布林:" + monstercaught.ToString() + "隻";
			// On the fiftieth catch the monster is hidden, Save appears and Stop freezes min and
			// sec at the final time.
			if (monstercaught >= 50)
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
		else if (!onePlayer && hero2.Location.X <= monster.Location.X + 32 && monster.Location.X <= hero2.Location.X + 32 && hero2.Location.Y <= monster.Location.Y + 32 && monster.Location.Y <= hero2.Location.Y + 32)
		{
			monstercaught++;
			Catch.Text = "捕捉哥布林:" + monstercaught.ToString() + "隻";
			if (monstercaught >= 50)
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

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}

	/// <summary>
	/// Sets the timing: timer1 ticks every 1000 ms, delay every 2000 ms, movement every 10 ms, chan
	/// every 200 ms and check every 1 ms.
	/// </summary>
	private void InitializeComponent()
	{
		components = new System.ComponentModel.Container();
		System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Player.Normalgame));
		this.monster = new System.Windows.Forms.PictureBox();
		this.hero = new System.Windows.Forms.PictureBox();
		this.Time = new System.Windows.Forms.Label();
		this.Catch = new System.Windows.Forms.Label();
		this.timer1 = new System.Windows.Forms.Timer(this.components);
		this.delay = new System.Windows.Forms.Timer(this.components);
		this.Left = new System.Windows.Forms.Timer(this.components);
		this.Right = new System.Windows.Forms.Timer(this.components);
		this.Up = new System.Windows.Forms.Timer(this.components);
		this.Down = new System.Windows.Forms.Timer(this.components);
		this.chan = new System.Windows.Forms.Timer(this.components);
		this.hero2 = new System.Windows.Forms.PictureBox();
		this.Save = new System.Windows.Forms.Button();
		this.Down1 = new System.Windows.Forms.Timer(this.components);
		this.Up1 = new System.Windows.Forms.Timer(this.components);
		this.Right1 = new System.Windows.Forms.Timer(this.components);
		this.Left1 = new System.Windows.Forms.Timer(this.components);
		this.check = new System.Windows.Forms.Timer(this.components);
		((System.ComponentModel.ISupportInitialize)this.monster).BeginInit();
		((System.ComponentModel.ISupportInitialize)this.hero).BeginInit();
		((System.ComponentModel.ISupportInitialize)this.hero2).BeginInit();
		this.SuspendLayout();
		this.monster.BackColor = System.Drawing.Color.Transparent;
		this.monster.Image = Player.Properties.Resources.monster;
		this.monster.Location = new System.Drawing.Point(168, 177);
		this.monster.Name = "monster";
		this.monster.Size = new System.Drawing.Size(32, 32);
		this.monster.TabIndex = 5;
		this.monster.TabStop = false;
		this.hero.BackColor = System.Drawing.Color.Transparent;
		this.hero.Image = Player.Properties.Resources.hero;
		this.hero.Location = new System.Drawing.Point(308, 267);
		this.hero.Name = "hero";
		this.hero.Size = new System.Drawing.Size(32, 32);
		this.hero.TabIndex = 4;
		this.hero.TabStop = false;
		this.Time.AutoSize = true;
		this.Time.BackColor = System.Drawing.Color.Transparent;
		this.Time.Font = new System.Drawing.Font("微軟正黑體", 15.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 136);
		this.Time.ForeColor = System.Drawing.SystemColors.ButtonHighlight;
		this.Time.Location = new System.Drawing.Point(344, 33);
		this.Time.Name = "Time";
		this.Time.Size = new System.Drawing.Size(108, 26);
		this.Time.TabIndex = 7;
		this.Time.Text = "時間: 0:00";
		this.Catch.AutoSize = true;
		this.Catch.BackColor = System.Drawing.Color.Transparent;
		this.Catch.Font = new System.Drawing.Font("微軟正黑體", 15.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 136);
		this.Catch.ForeColor = System.Drawing.SystemColors.ButtonHighlight;
		this.Catch.Location = new System.Drawing.Point(35, 33);
		this.Catch.Name = "Catch";
		this.Catch.Size = new System.Drawing.Size(161, 26);
		this.Catch.TabIndex = 6;
		this.Catch.Text = "捕捉哥布林: 0隻";
		this.timer1.Enabled = false;
		this.timer1.Interval = 1000;
		this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
		this.delay.Enabled = true;
		this.delay.Interval = 2000;
		this.delay.Tick += new System.EventHandler(this.delay_Tick);
		this.Left.Interval = 10;
		this.Left.Tick += new System.EventHandler(this.Left_Tick);
		this.Right.Interval = 10;
		this.Right.Tick += new System.EventHandler(this.Right_Tick);
		this.Up.Interval = 10;
		this.Up.Tick += new System.EventHandler(this.Up_Tick);
		this.Down.Interval = 10;
		this.Down.Tick += new System.EventHandler(this.Down_Tick);
		this.chan.Interval = 200;
		this.chan.Tick += new System.EventHandler(this.chan_Tick);
		this.hero2.BackColor = System.Drawing.Color.Transparent;
		this.hero2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
		this.hero2.Enabled = false;
		this.hero2.Image = Player.Properties.Resources.oreh;
		this.hero2.Location = new System.Drawing.Point(278, 118);
		this.hero2.Name = "hero2";
		this.hero2.Size = new System.Drawing.Size(32, 32);
		this.hero2.TabIndex = 11;
		this.hero2.TabStop = false;
		this.hero2.Visible = false;
		this.hero2.WaitOnLoad = true;
		this.Save.AutoSize = true;
		this.Save.Cursor = System.Windows.Forms.Cursors.Hand;
		this.Save.Font = new System.Drawing.Font("微軟正黑體", 15.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 136);
		this.Save.Location = new System.Drawing.Point(201, 353);
		this.Save.Name = "Save";
		this.Save.Size = new System.Drawing.Size(107, 36);
		this.Save.TabIndex = 10;
		this.Save.Text = "儲存紀錄";
		this.Save.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
		this.Save.UseVisualStyleBackColor = true;
		this.Save.Visible = false;
		this.Save.Click += new System.EventHandler(this.Save_Click);
		this.Down1.Interval = 10;
		this.Down1.Tick += new System.EventHandler(this.Down1_Tick);
		this.Up1.Interval = 10;
		this.Up1.Tick += new System.EventHandler(this.Up1_Tick);
		this.Right1.Interval = 10;
		this.Right1.Tick += new System.EventHandler(this.Right1_Tick);
		this.Left1.Interval = 10;
		this.Left1.Tick += new System.EventHandler(this.Left1_Tick);
		this.check.Interval = 1;
		this.check.Tick += new System.EventHandler(this.check_Tick);
		base.AutoScaleDimensions = new System.Drawing.SizeF(6f, 12f);
		base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		base.BackgroundImage = Player.Properties.Resources.background;
		base.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
		base.ClientSize = new System.Drawing.Size(509, 477);
		base.Controls.Add(this.hero2);
		base.Controls.Add(this.Save);
		base.Controls.Add(this.monster);
		base.Controls.Add(this.hero);
		base.Controls.Add(this.Time);
		base.Controls.Add(this.Catch);
		base.DoubleBuffered = true;
		base.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
		base.MaximizeBox = false;
		base.Name = "Normalgame";
		base.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "Normal";
		base.KeyDown += new System.Windows.Forms.KeyEventHandler(Normalgame_KeyDown);
		((System.ComponentModel.ISupportInitialize)this.monster).EndInit();
		((System.ComponentModel.ISupportInitialize)this.hero).EndInit();
		((System.ComponentModel.ISupportInitialize)this.hero2).EndInit();
		this.ResumeLayout(false);
		this.PerformLayout();
	}
}
