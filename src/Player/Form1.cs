/*
 * Plays the video at the URL passed to the constructor in an embedded Windows Media Player
 * control, and repeatedly asks ScreenRecordingBlocker to cover both the foreground window and the
 * player's window. The constructor makes the first HideScreen call, and from then on the static
 * timer reruns it every 500 ms until the form closes and stops the timer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AxWMPLib;
using WMPLib;

namespace PLayer
{
    public partial class Form1 : Form, IMessageFilter
    {
        /// <summary>
        /// The timer is static, so every Form1 instance shares it, and the static constructor
        /// attaches the tick handler only once.
        /// </summary>
        private static Timer _timer;
        public string Url;
        public Form1(string url)
        {            
            Url = url;
            ScreenRecordingBlocker.BlockScreen(this.Handle);
            InitializeComponent();
            HideScreen();            
        }

        static Form1()
        {
            _timer = new Timer();
            _timer.Tick += new EventHandler(_timer_Tick);
        }

        public static void HideScreen()
        {
            ScreenRecordingBlocker.BlockScreen(GetForegroundWindow());
            // This relies on InitializeComponent having already set the static player field, which
            // is why the constructor calls HideScreen only after it.
            ScreenRecordingBlocker.BlockScreen(axWindowsMediaPlayer1.Handle);
            _timer.Interval = 500;
            _timer.Start();
        }

        static void _timer_Tick(object sender, EventArgs e)
        {
            HideScreen();
        }

        private void axWindowsMediaPlayer1_Enter(object sender, EventArgs e)
        {
            ScreenRecordingBlocker.BlockScreen(axWindowsMediaPlayer1.Handle);
        }

        [System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint = "GetForegroundWindow")]
        static extern IntPtr GetForegroundWindow();

        private void Form1_Load(object sender, EventArgs e)
        {

            // This replaces the 2259-pixel width set in InitializeComponent.
            axWindowsMediaPlayer1.Size = new System.Drawing.Size(1259, 677);            
            axWindowsMediaPlayer1.CreateControl();
            axWindowsMediaPlayer1.URL = Url;
            axWindowsMediaPlayer1.Ctlcontrols.play();

            axWindowsMediaPlayer1.enableContextMenu = false;
            MaximizeBox = false;

            FormBorderStyle = FormBorderStyle.FixedSingle;

            this.Text = Program.applicationName + " Desktop Application";

            // Every key-down reaches the filter first; those it acts on are swallowed by returning true,
            // and with Ctrl held they go on to the player's own key handler.
            Application.AddMessageFilter(this);
        }
        public static AxWindowsMediaPlayer axWindowsMediaPlayer1;
        /// <summary>
        /// Holds the seek amount in seconds and the volume change per arrow key; each key message
        /// resets it to 5 before any modifiers adjust it.
        /// </summary>
        int step;
        private const uint WM_KEYDOWN = 256U;
        
    }
}
