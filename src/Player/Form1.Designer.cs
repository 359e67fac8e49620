using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Security.AccessControl;
using System.Security.Principal;
using AxWMPLib;

namespace PLayer
{
    partial class Form1
    {
        private IContainer components;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            axWindowsMediaPlayer1 = new AxWindowsMediaPlayer();
            ((System.ComponentModel.ISupportInitialize)axWindowsMediaPlayer1).BeginInit();
            SuspendLayout();
            // 
            // axWindowsMediaPlayer1
            // 
            axWindowsMediaPlayer1.Enabled = true;
            axWindowsMediaPlayer1.Location = new System.Drawing.Point(0, 2);
            axWindowsMediaPlayer1.Name = "axWindowsMediaPlayer1";
            axWindowsMediaPlayer1.OcxState = (AxHost.State)resources.GetObject("axWindowsMediaPlayer1.OcxState");
            axWindowsMediaPlayer1.Size = new System.Drawing.Size(2259, 677);
            axWindowsMediaPlayer1.TabIndex = 0;
            axWindowsMediaPlayer1.KeyDownEvent += new AxWMPLib._WMPOCXEvents_KeyDownEventHandler(axWindowsMediaPlayer1_KeyDownEvent);
            axWindowsMediaPlayer1.Enter += new EventHandler(axWindowsMediaPlayer1_Enter);
            axWindowsMediaPlayer1.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(axWindowsMediaPlayer1_PreviewKeyDown);
            axWindowsMediaPlayer1.DoubleClickEvent += new AxWMPLib._WMPOCXEvents_DoubleClickEventHandler(axWindowsMediaPlayer1_DoubleClickEvent);
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(1079, 587);
            Controls.Add(axWindowsMediaPlayer1);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            MaximizeBox = false;            
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.form1_FormClosing);
            Load += new EventHandler(Form1_Load);            
            ((System.ComponentModel.ISupportInitialize)axWindowsMediaPlayer1).EndInit();
            axWindowsMediaPlayer1.windowlessVideo= true;
            ResumeLayout(false);
        }

        private bool isPlaying()
        {
            return axWindowsMediaPlayer1.playState == WMPLib.WMPPlayState.wmppsReady ||
                   axWindowsMediaPlayer1.playState == WMPLib.WMPPlayState.wmppsPlaying;
        }

        private void axWindowsMediaPlayer1_DoubleClickEvent(object sender, _WMPOCXEvents_DoubleClickEvent e)
        {
            ScreenRecordingBlocker.BlockScreen(GetForegroundWindow());
            ScreenRecordingBlocker.BlockScreen(axWindowsMediaPlayer1.Handle);            
        }

        private void axWindowsMediaPlayer1_KeyDownEvent(object sender, _WMPOCXEvents_KeyDownEvent e)
        {
            step = 5;
            if (e.nShiftState == 2)
            {
                step = step + 10;
            }
            if (e.nShiftState == 4)
            {
                step = 60;
            }
            if ((Keys)e.nKeyCode == Keys.Space) // если нажатый клавиша пробел 
            {
                if (axWindowsMediaPlayer1.playState == WMPLib.WMPPlayState.wmppsPlaying) //если плеер проигрвает видео то поставить на паузу 
                {
                    axWindowsMediaPlayer1.Ctlcontrols.pause();
                }
                else
                {
                    axWindowsMediaPlayer1.Ctlcontrols.play(); //иначе плей
                }
            }
            else if ((Keys)e.nKeyCode == Keys.Left && isPlaying()) // если нажатый клавиша стрелка влево 
            {
                axWindowsMediaPlayer1.Ctlcontrols.currentPosition = axWindowsMediaPlayer1.Ctlcontrols.currentPosition - step;
                
            }
            else if ((Keys)e.nKeyCode == Keys.Right && isPlaying()) // если нажатый клавиша стрелка вправо 
            {
                axWindowsMediaPlayer1.Ctlcontrols.currentPosition = axWindowsMediaPlayer1.Ctlcontrols.currentPosition + step;
            }
            else if ((Keys)e.nKeyCode == Keys.Up && isPlaying()) // если нажатый клавиша стрелка вверх 
            {
                axWindowsMediaPlayer1.settings.volume = axWindowsMediaPlayer1.settings.volume + step;
                
            }
            else if ((Keys)e.nKeyCode == Keys.Down && isPlaying()) // если нажатый клавиша стрелка вниз 
            {
                axWindowsMediaPlayer1.settings.volume = axWindowsMediaPlayer1.settings.volume - step;
                
            }
        }

        private void axWindowsMediaPlayer1_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Down:
                    e.IsInputKey = true;
                    break;
                case Keys.Up:
                    e.IsInputKey = true;
                    break;
                case Keys.Left:
                    e.IsInputKey = true;
                    break;
                case Keys.Right:
                    e.IsInputKey = true;
                    break;
            }
        }

        private void form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            Application.RemoveMessageFilter(this);
            _timer.Stop();
        }

        public bool PreFilterMessage(ref Message m)
        {
            step = 5;
            if (m.Msg != WM_KEYDOWN || ModifierKeys.HasFlag(Keys.Control))
            {
                return false;
            }

            WMPLib.WMPPlayState playState = axWindowsMediaPlayer1.playState;
            Keys key = (Keys)(int)m.WParam & Keys.KeyCode;

            if (key == Keys.Escape)
            {
                axWindowsMediaPlayer1.fullScreen = false;
            }

            if (key == Keys.Space) // если нажатый клавиша пробел 
            {
                if (playState == WMPLib.WMPPlayState.wmppsPlaying) //если плеер проигрвает видео то поставить на паузу 
                { 
                    axWindowsMediaPlayer1.Ctlcontrols.pause(); 
                }
            
                else
                {
                    axWindowsMediaPlayer1.Ctlcontrols.play(); //иначе плей
                }
            }

            else if (key == Keys.Left && isPlaying()) // если нажатый клавиша стрелка влево 
            {
                axWindowsMediaPlayer1.Ctlcontrols.currentPosition = axWindowsMediaPlayer1.Ctlcontrols.currentPosition - step;
            }
            else if (key == Keys.Right && isPlaying()) // если нажатый клавиша стрелка вправо 
            {
                axWindowsMediaPlayer1.Ctlcontrols.currentPosition = axWindowsMediaPlayer1.Ctlcontrols.currentPosition + step;
            }
            else if (key == Keys.Up && isPlaying()) // если нажатый клавиша стрелка вверх 
            {
                axWindowsMediaPlayer1.settings.volume = axWindowsMediaPlayer1.settings.volume + step;
            }
            else if (key == Keys.Down && isPlaying()) // если нажатый клавиша стрелка вниз 
            {
                axWindowsMediaPlayer1.settings.volume = axWindowsMediaPlayer1.settings.volume - step;
            }
            else if (key == Keys.A)
            {
                axWindowsMediaPlayer1.settings.rate = 1;
            }
            else if (key == Keys.M)
            {
                axWindowsMediaPlayer1.settings.mute = !axWindowsMediaPlayer1.settings.mute;
            }

            else if (key == Keys.S)
            {
                axWindowsMediaPlayer1.settings.rate -= 0.25;
            }

            else if (key == Keys.W)
            {
                axWindowsMediaPlayer1.settings.rate += 0.25;
            }
            else
            {
                return false;
            }

            return true;
        }
        
    }
}
