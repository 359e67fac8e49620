/*
 * The player window. It opens a protected package from a path, a second start's message or an http
 * address, and checks that the user's subscriptions cover it. It then plays the video from its
 * saved place or shows its PDF pages one at a time. Opening goes through App.SERVER, and its
 * MCEvent results are queued onto the UI thread. mGuid is set only for a covered package.
 * SaveBookmark runs before every open and on closing, and stores the video's position and the play
 * seconds counted by swPlaying.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interop;
using System.Windows.Media.Imaging;
using Microsoft.Win32;

namespace WinPlayWPF
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        // A package with more pages than this gets only its page table when it opens from the
        // cloud; its pages are fetched one at a time.
        internal const int PDF_MAX_VERTICALLAYOUTPAGES = 10;
        internal const string WINPLAY_VERSION = "7.0";

        /// <summary>
        /// The file given at start; it is opened when the window has loaded.
        /// </summary>
        private string mFile;
        private string mGuid;   // the package shown, null until one is opened and covered
        /// <summary>
        /// Zero-based page shown, kept between 0 and PDFPages.Count - 2. It is shown to the user as
        /// mPage + 1 of Count - 1, since index 0 of the page table holds no page.
        /// </summary>
        private int mPage;
        /// <summary>
        /// Seconds to seek to once the media opens; set to zero after that one use.
        /// </summary>
        private int mResumeSeconds;
        /// <summary>
        /// Counts time spent playing, not the position reached. It runs only between play and
        /// pause, end or failure, so seeking adds nothing.
        /// </summary>
        private Stopwatch swPlaying = new Stopwatch();

        public MainWindow(string file)
        {
            InitializeComponent();
            // App.Main finds the running player by this title to send it a second start's file.
            Title = String.Format("{0}_Player64_MP7", App.APPNAME);
            mFile = file;
            // Each row of arrMenuItems is a caption and an address; each row becomes a Help item
            // that starts that address.
            for (int i = 0; i < App.arrMenuItems.GetLength(0); i++)
            {
                // Declared inside the loop so that each item's handler captures its own address
                // rather than the last one.
                string url = App.arrMenuItems[i, 1];
                MenuItem mi = new MenuItem { Header = App.arrMenuItems[i, 0] };
                mi.Click += (s, e) => { Process.Start(url); };
                mnuHelp.Items.Add(mi);
            }
            // Events can arrive off the UI thread (an http open runs on a pool thread), so
            // handling is queued to the dispatcher.
            App.SERVER.MCEvent += (ev, info) => { Dispatcher.BeginInvoke(new Action(() => OnMCEvent(ev, info))); };
        }

        public static string GetLangResourceString(string key, string fallback)
        {
            // A missing key, or a resource that is not a string, gives the fallback text.
            return (Application.Current.Resources[key] as string) ?? fallback;
        }

        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);
            // The hook needs the window's handle, which exists only from this point on, not in the
            // constructor.
            HwndSource.FromHwnd(new WindowInteropHelper(this).Handle).AddHook(WndProc);
        }

        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            if (App.WM_COPYDATA == msg)
            {
                App.COPYDATASTRUCT oData = (App.COPYDATASTRUCT)Marshal.PtrToStructure(lParam, typeof(App.COPYDATASTRUCT));
                // cbData bytes are read as ANSI text, and any trailing NUL characters the sender
                // included are trimmed.
                string file = Marshal.PtrToStringAnsi(oData.lpData, oData.cbData).TrimEnd('\0');
                // The sender waits for this message to return, so the file opens after it.
                Dispatcher.BeginInvoke(new Action(() => OpenFile(file)));
                Activate();
                handled = true;
            }
            // Zero is returned for every message; handled stops WPF's own processing only for
            // WM_COPYDATA.
            return IntPtr.Zero;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            OpenFile(mFile);
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Runs before Close so that the position read is still that of the open media.
            SaveBookmark();
            mePlayer.Close();
        }

        private void mnuOpen_Clicked(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();
            dlg.Filter = string.Format("{0} (*.{1})|*.{1}", GetLangResourceString("lang_open_filter", "Protected Files"), App.VIDEXTENSION);
            dlg.CheckFileExists = true;
            if (dlg.ShowDialog(this) ?? false)
            {
                OpenFile(dlg.FileName);
            }
        }

        private void OpenFile(string file)
        {
            // Saves the old package's place and clears mGuid before anything else, so a failed or
            // uncovered open never saves under the previous package's id.
            SaveBookmark();
            mGuid = null;
            mePlayer.Close();
            mePlayer.Source = null;
            imgPage.Source = null;
            svPage.Visibility = Visibility.Collapsed;
            txtStatus.Text = string.Empty;
            // Only plain http addresses take this path; an https address or any other text is
            // treated as a file path.
            if (file.StartsWith("http://", StringComparison.OrdinalIgnoreCase))
            {
                // Opened on a pool thread; OPEN_URI_ENDED_SUCCESS or _FAIL follows.
                App.SERVER.SetFile(new Uri(file));
                return;
            }
            try
            {
                App.SERVER.SetFile(file);
            }
            catch (Exception ex)
            {
                CUtility.ShowOKMessageBox(GetLangResourceString("lang_open_failed", "The file could not be opened.") + "\r\n" + ex.Message);
                return;
            }
            // A local file is played from ServerURL, whereas an opened address uses TCPServerURL.
            ShowPackage(App.SERVER.VideoData.ServerURL);
        }

        private void OnMCEvent(MediaController.MCEventTypes ev, object info)
        {
            switch (ev)
            {
                // Every waiting event only sets the status text.
                case MediaController.MCEventTypes.OPEN_URI_STARTED:
                case MediaController.MCEventTypes.PW_1:
                case MediaController.MCEventTypes.GET_PDF_PAGE_STARTS:
                    txtStatus.Text = GetLangResourceString("lang_please_wait", "Please wait...");
                    break;
                case MediaController.MCEventTypes.OPEN_URI_ENDED_SUCCESS:
                    ShowPackage(App.SERVER.VideoData.TCPServerURL);
                    break;
                case MediaController.MCEventTypes.OPEN_URI_ENDED_FAIL:
                case MediaController.MCEventTypes.FATAL_ERROR_LINK_BROKEN:
                    mePlayer.Close();
                    txtStatus.Text = string.Empty;
                    CUtility.ShowOKMessageBox(GetLangResourceString("lang_open_failed", "The file could not be opened."));
                    break;
                case MediaController.MCEventTypes.FATAL_ERROR_MUST_QUIT:
                    Close();
                    break;
                case MediaController.MCEventTypes.GET_PDF_PAGE_ENDS:
                    // info should hold the page's bytes. Anything else becomes null, and ShowPage
                    // reports the failure when the stream constructor throws.
                    ShowPage(info as byte[]);
                    break;
            }
        }

        private void ShowPackage(string url)
        {
            CVideoData vd = App.SERVER.VideoData;
            // If the package is not covered, the server is paused and its file stream closed.
            // mGuid stays null, so nothing is bookmarked and paging stays off.
            if (!IsCovered(vd.PackageID))
            {
                App.SERVER.pauseServerAndCloseOpenedFileStream();
                txtStatus.Text = string.Empty;
                CUtility.ShowOKMessageBox(GetLangResourceString("lang_not_subscribed", "Your subscriptions do not cover this file."));
                return;
            }
            mGuid = vd.VideoGuid;
            txtStatus.Text = vd.ReadableVideoName;
            // A page table with fewer than two entries holds no page, so that package is played as
            // video.
            if (null != vd.PDFPages && vd.PDFPages.Count > 1)
            {
                svPage.Visibility = Visibility.Visible;
                // The stored page is one-based, so it is made zero-based and clamped to
                // 0..Count-2. Example: no bookmark (0) gives 0; bookmark 12 with Count 6 (five
                // pages) gives 11, clamped to 4.
                mPage = Math.Min(Math.Max(0, CWatchData.GetPDFBookmark(mGuid) - 1), vd.PDFPages.Count - 2);
                // The page arrives later as GET_PDF_PAGE_ENDS.
                App.SERVER.GetNextImage(mPage);
            }
            else
            {
                // Read before the source is set; it is applied in mePlayer_MediaOpened.
                mResumeSeconds = CWatchData.GetVideoBookmark(mGuid);
                mePlayer.Source = new Uri(url);
                mePlayer.Play();
                swPlaying.Restart();
            }
        }

        // A package opens only for a user whose subscriptions cover it; without one the user
        // may log in.
        private bool IsCovered(string packageID)
        {
            // Having no subscriptions, or none for this package, opens the licence dialog. Only a
            // true result goes on, and the list is checked again after the dialog.
            if (null == App.allSubscrtiptions || !App.allSubscrtiptions.Any(x => x.PackageID == packageID))
            {
                if (true != new frmLicense3() { Owner = this }.ShowDialog()) return false;
            }
            return App.allSubscrtiptions.Any(x => x.PackageID == packageID);
        }

        private void ShowPage(byte[] page)
        {
            try
            {
                BitmapImage bi = new BitmapImage();
                using (MemoryStream ms = new MemoryStream(page))
                {
                    bi.BeginInit();
                    // OnLoad reads the whole stream during EndInit, which lets the MemoryStream be
                    // disposed before the image is used.
                    bi.CacheOption = BitmapCacheOption.OnLoad;
                    bi.StreamSource = ms;
                    bi.EndInit();
                }
                imgPage.Source = bi;
            }
            catch
            {
                // A page that will not decode leaves the previous image and the saved page
                // unchanged.
                txtStatus.Text = GetLangResourceString("lang_open_failed", "The file could not be opened.");
                return;
            }
            txtStatus.Text = string.Format(GetLangResourceString("lang_page_of", "Page {0} of {1}"), mPage + 1, App.SERVER.VideoData.PDFPages.Count - 1);
            // Stored one-based, so the minus one in ShowPackage lands on this page next time.
            CWatchData.SavePDFBookmark(mGuid, mPage + 1);
        }

        private void GoToPage(int iPage)
        {
            // Does nothing when no covered package is open, outside page mode, or outside
            // 0..Count-2, so the buttons at either end have no effect.
            if (null == mGuid || svPage.Visibility != Visibility.Visible || iPage < 0 || iPage > App.SERVER.VideoData.PDFPages.Count - 2) return;
            mPage = iPage;
            App.SERVER.GetNextImage(mPage);
        }

        private void btnPrevious_Clicked(object sender, RoutedEventArgs e) { GoToPage(mPage - 1); }
        private void btnNext_Clicked(object sender, RoutedEventArgs e) { GoToPage(mPage + 1); }

        private void btnPlay_Clicked(object sender, RoutedEventArgs e)
        {
            // Does nothing for a PDF package or when nothing is loaded.
            if (null == mePlayer.Source) return;
            mePlayer.Play();
            // Start rather than Restart, so seconds already counted are kept.
            swPlaying.Start();
        }

        private void btnPause_Clicked(object sender, RoutedEventArgs e)
        {
            mePlayer.Pause();
            swPlaying.Stop();
        }

        private void mePlayer_MediaOpened(object sender, RoutedEventArgs e)
        {
            // GetVideoBookmark gives 2 or more; 2 stands for the start.
            if (mResumeSeconds > 2) mePlayer.Position = TimeSpan.FromSeconds(mResumeSeconds);
            // Cleared so the seek happens only once per ShowPackage.
            mResumeSeconds = 0;
        }

        private void mePlayer_MediaEnded(object sender, RoutedEventArgs e)
        {
            // Stop rewinds to the start, so a finished video's saved position is its beginning.
            mePlayer.Stop();
            swPlaying.Stop();
        }

        private void mePlayer_MediaFailed(object sender, ExceptionRoutedEventArgs e)
        {
            swPlaying.Stop();
            CUtility.ShowOKMessageBox(GetLangResourceString("lang_open_failed", "The file could not be opened.") + "\r\n" + e.ErrorException.Message);
        }

        // The video's place is kept for the next time it opens (a page's place is kept as it
        // is shown), and the seconds watched are counted for the subscription service.
        private void SaveBookmark()
        {
            // Nothing is saved for a PDF package (its Source stays null) or when no covered
            // package is open.
            if (null == mGuid || null == mePlayer.Source) return;
            CWatchData.SaveVideoBookmark(mGuid, (int)mePlayer.Position.TotalSeconds);
            // Only whole seconds are passed, and AddViewSeconds ignores zero. Because the
            // stopwatch is reset next, the fraction of a second is not carried over.
            CVideoViewData.AddViewSeconds(mGuid, (int)swPlaying.Elapsed.TotalSeconds);
            // Reset so that these seconds are not counted again at the next save.
            swPlaying.Reset();
        }
    }
}
