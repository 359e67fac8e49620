// Stand-in for the media player's Windows Forms control (AxWMPLib): there is no COM under Mono,
// so nothing is decoded or shown. It keeps the URL, play state, position, volume, rate, mute
// and full-screen state, and raises its key and double-click events from the control's own.
using System;
using System.ComponentModel;
using System.Windows.Forms;
using WMPLib;

namespace AxWMPLib
{
    public class _WMPOCXEvents_KeyDownEvent
    {
        public short nKeyCode;
        public short nShiftState;
        public _WMPOCXEvents_KeyDownEvent(short nKeyCode, short nShiftState)
        {
            this.nKeyCode = nKeyCode;
            this.nShiftState = nShiftState;
        }
    }

    public class _WMPOCXEvents_DoubleClickEvent
    {
        public short nButton;
        public short nShiftState;
        public int fX;
        public int fY;
        public _WMPOCXEvents_DoubleClickEvent(short nButton, short nShiftState, int fX, int fY)
        {
            this.nButton = nButton;
            this.nShiftState = nShiftState;
            this.fX = fX;
            this.fY = fY;
        }
    }

    public delegate void _WMPOCXEvents_KeyDownEventHandler(object sender, _WMPOCXEvents_KeyDownEvent e);
    public delegate void _WMPOCXEvents_DoubleClickEventHandler(object sender, _WMPOCXEvents_DoubleClickEvent e);

    public class AxWindowsMediaPlayer : Control, ISupportInitialize, IWMPControls, IWMPSettings
    {
        string url = "";
        double position;
        int volume = 50;
        double rate = 1;
        bool mute;

        public AxHost.State OcxState { get; set; }
        public bool windowlessVideo { get; set; }
        public bool enableContextMenu { get; set; } = true;
        public bool fullScreen { get; set; }
        public WMPPlayState playState { get; private set; } = WMPPlayState.wmppsUndefined;
        public IWMPControls Ctlcontrols => this;
        public IWMPSettings settings => this;

        public string URL
        {
            get => url;
            // Here setting URL only resets the position and marks the player ready. The real
            // control loads the media and, with autoStart on by default, begins playing it.
            set
            {
                url = value ?? "";
                position = 0;
                playState = url.Length == 0 ? WMPPlayState.wmppsUndefined : WMPPlayState.wmppsReady;
            }
        }

        public event _WMPOCXEvents_KeyDownEventHandler KeyDownEvent;
        public event _WMPOCXEvents_DoubleClickEventHandler DoubleClickEvent;

        /// <summary>
        /// This stub only changes playState and never moves the position. The real control plays
        /// the media, and its currentPosition advances as it plays.
        /// </summary>
        void IWMPControls.play()
        {
            if (url.Length > 0) playState = WMPPlayState.wmppsPlaying;
        }

        void IWMPControls.pause()
        {
            if (playState == WMPPlayState.wmppsPlaying) playState = WMPPlayState.wmppsPaused;
        }

        double IWMPControls.currentPosition { get => position; set => position = Math.Max(0, value); }
        int IWMPSettings.volume { get => volume; set => volume = Math.Max(0, Math.Min(100, value)); }
        double IWMPSettings.rate { get => rate; set => rate = value; }
        bool IWMPSettings.mute { get => mute; set => mute = value; }

        static short ShiftState(Keys modifiers)
            => (short)(((modifiers & Keys.Shift) != 0 ? 1 : 0) | ((modifiers & Keys.Control) != 0 ? 2 : 0) | ((modifiers & Keys.Alt) != 0 ? 4 : 0));

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            KeyDownEvent?.Invoke(this, new _WMPOCXEvents_KeyDownEvent((short)e.KeyCode, ShiftState(e.Modifiers)));
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            short button = (short)(e.Button == MouseButtons.Left ? 1 : e.Button == MouseButtons.Right ? 2 : 4);
            DoubleClickEvent?.Invoke(this, new _WMPOCXEvents_DoubleClickEvent(button, ShiftState(ModifierKeys), e.X, e.Y));
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}
