/*
 * The start window for the catch game. The radio buttons choose one or two players. Each level
 * button builds that level's window, sets its speed, player choice and starting clock text, then
 * calls setValue and shows the window.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Player
{
    /// <summary>
    /// Start window: picks one or two players and opens the Easy, Normal or Hard level.
    /// </summary>
    public class Form1 : Form
    {
        private const int speed = 4;//每10毫秒移動的像素
        private const string time = "時間: 0:00";//時間初始為0
        private RadioButton onePlayer;
        private RadioButton twoPlayers;
        private Button Easy;
        private Button Normal;
        private Button Hard;
        private IContainer components = null;

        public Form1()
        {
            InitializeComponent();
        }

        private void Easy_Click(object sender, EventArgs e)
        {
            Easygame game = new Easygame();
            game.speed = speed;
            // Only onePlayer is read. The two radio buttons share one container, so checking
            // twoPlayers unchecks onePlayer and sends false.
            game.onePlayer = onePlayer.Checked;
            game.time = time;
            // setValue is called only after all three fields have been assigned.
            game.setValue();
            // Show is modeless, so the start window stays usable and every click opens another
            // game window beside any already open.
            game.Show();
        }

        private void Normal_Click(object sender, EventArgs e)
        {
            Normalgame game = new Normalgame();
            game.speed = speed;
            game.onePlayer = onePlayer.Checked;
            game.time = time;
            game.setValue();
            game.Show();
        }

        private void Hard_Click(object sender, EventArgs e)
        {
            Hardgame game = new Hardgame();
            game.speed = speed;
            game.onePlayer = onePlayer.Checked;
            game.time = time;
            game.setValue();
            game.Show();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.onePlayer = new System.Windows.Forms.RadioButton();
            this.twoPlayers = new System.Windows.Forms.RadioButton();
            this.Easy = new System.Windows.Forms.Button();
            this.Normal = new System.Windows.Forms.Button();
            this.Hard = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // onePlayer
            // 
            this.onePlayer.AutoSize = true;
            this.onePlayer.Checked = true;
            this.onePlayer.Location = new System.Drawing.Point(40, 20);
            this.onePlayer.Name = "onePlayer";
            this.onePlayer.Size = new System.Drawing.Size(60, 20);
            this.onePlayer.TabIndex = 0;
            this.onePlayer.TabStop = true;
            this.onePlayer.Text = "單人";
            // 
            // twoPlayers
            // 
            this.twoPlayers.AutoSize = true;
            this.twoPlayers.Location = new System.Drawing.Point(120, 20);
            this.twoPlayers.Name = "twoPlayers";
            this.twoPlayers.Size = new System.Drawing.Size(60, 20);
            this.twoPlayers.TabIndex = 1;
            this.twoPlayers.Text = "雙人";
            // 
            // Easy
            // 
            this.Easy.Location = new System.Drawing.Point(60, 60);
            this.Easy.Name = "Easy";
            this.Easy.Size = new System.Drawing.Size(100, 30);
            this.Easy.TabIndex = 2;
            this.Easy.Text = "Easy";
            this.Easy.Click += new System.EventHandler(this.Easy_Click);
            // 
            // Normal
            // 
            this.Normal.Location = new System.Drawing.Point(60, 100);
            this.Normal.Name = "Normal";
            this.Normal.Size = new System.Drawing.Size(100, 30);
            this.Normal.TabIndex = 3;
            this.Normal.Text = "Normal";
            this.Normal.Click += new System.EventHandler(this.Normal_Click);
            // 
            // Hard
            // 
            this.Hard.Location = new System.Drawing.Point(60, 140);
            this.Hard.Name = "Hard";
            this.Hard.Size = new System.Drawing.Size(100, 30);
            this.Hard.TabIndex = 4;
            this.Hard.Text = "Hard";
            this.Hard.Click += new System.EventHandler(this.Hard_Click);
            // 
            // Form1
            // 
            this.ClientSize = new System.Drawing.Size(220, 190);
            this.Controls.Add(this.onePlayer);
            this.Controls.Add(this.twoPlayers);
            this.Controls.Add(this.Easy);
            this.Controls.Add(this.Normal);
            this.Controls.Add(this.Hard);
            this.MaximizeBox = false;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "捕捉哥布林";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
