using System;
using System.Runtime.InteropServices;

namespace PLayer
{
    /// <summary>
    /// Keeps a window out of screen captures and recordings.
    /// </summary>
    public static class ScreenRecordingBlocker
    {
        private const uint WDA_EXCLUDEFROMCAPTURE = 0x11;

        [DllImport("user32.dll")]
        private static extern bool SetWindowDisplayAffinity(IntPtr hWnd, uint dwAffinity);

        public static bool BlockScreen(IntPtr handle)
        {
            return SetWindowDisplayAffinity(handle, WDA_EXCLUDEFROMCAPTURE);
        }
    }
}
