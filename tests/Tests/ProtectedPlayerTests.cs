/*
 * Drives the PLayer program's three windows through its own Main and checks each window from
 * inside the message loop. Start arms a 100 ms timer before calling Main. On the first tick the
 * timer runs the check on the newest open form of the requested type, then closes that form so
 * Main returns. Any assertion failure is captured during the check and rethrown after Main with
 * its original stack. Each WebView2 screen is reached through its single WebView2 control, and
 * page messages, navigations, permissions and new-window requests are driven through its
 * CoreWebView2. Private timers are read by reflection so they can be checked and stopped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Windows.Forms;
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using PLayer;
using WMPLib;
using Xunit;

namespace Tests
{
    public class ProtectedPlayerTests
    {
        // Starts the player from its command line, hands the window it opens to check, then closes it.
        static void Start<T>(Action<T> check, params string[] args) where T : Form
        {
            // An exception thrown in the tick would surface inside Main's message loop, so it is
            // captured here and rethrown only after Main has returned.
            ExceptionDispatchInfo failure = null;
            var timer = new Timer { Interval = 100 };
            timer.Tick += delegate {
                // Stopping first makes the check run once even if it takes longer than the
                // interval.
                timer.Stop();
                // Last picks the most recently opened form of that type.
                T form = Application.OpenForms.OfType<T>().Last();
                try { check(form); } catch (Exception e) { failure = ExceptionDispatchInfo.Capture(e); }
                // Closing the form runs even after a failed check, so Main always returns.
                form.Close();
            };
            timer.Start();
            try { Messages.Call(typeof(PLayer.Program), "Main", new object[] { args }); } finally { timer.Dispose(); }
            failure?.Throw();
        }

        /// <summary>
        /// Single fails unless the form holds exactly one WebView2 control.
        /// </summary>
        static CoreWebView2 Core(Form form) => form.Controls.OfType<WebView2>().Single().CoreWebView2;

        static void Toggles(Form form, CoreWebView2 core)
        {
            // The first doubleClick makes the window borderless and topmost, and the second
            // restores the sizable, non-topmost window.
            core.PostMessageFromPage("doubleClick");
            Assert.Equal(FormBorderStyle.None, form.FormBorderStyle);
            Assert.True(form.TopMost);
            core.PostMessageFromPage("doubleClick");
            Assert.Equal(FormBorderStyle.Sizable, form.FormBorderStyle);
            Assert.False(form.TopMost);
            // The form is hidden first, so the next assertion proves that pageLoaded shows it.
            form.Visible = false;
            core.PostMessageFromPage("pageLoaded");
            Assert.True(form.Visible);
            // No permission is granted without the user: each request takes the browser's default.
            foreach (var kind in new[] { CoreWebView2PermissionKind.Camera, CoreWebView2PermissionKind.Microphone, CoreWebView2PermissionKind.Notifications, CoreWebView2PermissionKind.Geolocation })
                Assert.Equal(CoreWebView2PermissionState.Default, core.RequestPermission(kind));
        }

        [Fact]
        public void TheSiteScreenOpensTheTenantPageWithTheAppHeadersAndAnswersThePage()
        {
            Start<InitScreen>(form => {
                CoreWebView2 core = Core(form);
                // The site screen opens on the tenant page.
                Assert.Equal("https://classes.example/select-tenants", core.Source);
                var headers = new Dictionary<string, CoreWebView2HttpRequestHeaders>();
                // Headers are kept per URI so each navigation below can be checked separately.
                core.WebResourceRequested += (s, e) => headers[e.Request.Uri] = e.Request.Headers;
                core.Navigate("https://classes.example/courses");
                core.Navigate("https://other.example/login");
                core.Navigate("https://classes.example/Login");
                core.Navigate("https://classes.example/select-tenants?disabled_auto_connect=1");
                // Every request, on any host, carries desktop-app.
                Assert.All(headers.Values, h => Assert.Equal("true", h.GetHeader("desktop-app")));
                // The machine's key goes only to the site's own host.
                foreach (string uri in headers.Keys.Take(2))
                    Assert.Null(headers[uri].GetHeader("x-desktop-key"));
                // The first two entries, the course page and the other host, carry no key. Only
                // the login and tenant pages carry the machine key and the Windows version.
                foreach (string uri in headers.Keys.Skip(2))
                {
                    Assert.Equal(MachineKeyProvider.GetMachineKey(), headers[uri].GetHeader("x-desktop-key"));
                    Assert.Equal(MachineName.GetWindowsVersion(), headers[uri].GetHeader("x-desktop-name"));
                }
                Toggles(form, core);
                // A new window of another host is left to the browser; one of the site opens in the view.
                Assert.False(core.RequestNewWindow("https://other.example/page"));
                Assert.True(core.RequestNewWindow("https://classes.example/courses"));
                Assert.Equal("https://classes.example/courses", core.Source);
            });
        }

        [Fact]
        public void TheSitePanelGoesHomeAndBackShrinksAfterItsDelayAndExpandsOnHover()
        {
            Start<InitScreen>(form => {
                CoreWebView2 core = Core(form);
                Panel panel = form.Controls.OfType<Panel>().Single();
                // The buttons are told apart by their order in the panel, home first and back
                // last.
                Button home = panel.Controls.OfType<Button>().First(), back = panel.Controls.OfType<Button>().Last();
                core.Navigate("https://classes.example/courses");
                home.PerformClick();
                // Home opens the tenant page with automatic connect turned off.
                Assert.Equal("https://classes.example/select-tenants?disabled_auto_connect=1", core.Source);
                back.PerformClick();
                Assert.Equal("https://classes.example/courses", core.Source);
                // shrinkTimer is private and is read by reflection.
                var shrink = (Timer)typeof(InitScreen).GetField("shrinkTimer", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Assert.True(shrink.Enabled);
                // The panel shrinks only after a 10 000 ms delay.
                Assert.Equal(10000, shrink.Interval);
                // Calling OnTick raises Tick at once, without waiting for the delay.
                Messages.Call(shrink, "OnTick", EventArgs.Empty);
                // The panel collapses to 25 by 25 and grows back to 140 by 35 when the mouse
                // enters.
                Assert.Equal(new System.Drawing.Size(25, 25), panel.Size);
                Messages.Call(panel, "OnMouseEnter", EventArgs.Empty);
                Assert.Equal(new System.Drawing.Size(140, 35), panel.Size);
                // While the mouse stays on the panel, no timer left from the start shrinks it.
                Messages.Call(panel, "OnMouseEnter", EventArgs.Empty);
                // Messages are pumped for 10.5 s, longer than the 10 000 ms delay, so any timer
                // still running would fire.
                var end = DateTime.Now.AddSeconds(10.5);
                while (DateTime.Now < end) Application.DoEvents();
                Assert.Equal(new System.Drawing.Size(140, 35), panel.Size);
            });
        }

        [Fact]
        public void TheContentScreenWatermarksVideoAndPdfAndNavigatesToDirectUrls()
        {
            Start<IFramePlayer>(form => {
                CoreWebView2 core = Core(form);
                // The e-mail and the URL are HTML-encoded in the page, each & becoming &amp;. The
                // arguments are URL, mode and e-mail.
                Assert.Contains("<div id='user-email' class='rand'>a&amp;b@mail.example</div>", core.Page);
                Assert.Contains("src ='https://cdn.example/v.mp4?a=1&amp;b=2'", core.Page);
                Toggles(form, core);
                // Unlike the site screen, this screen opens a new window of any host in the view.
                Assert.True(core.RequestNewWindow("https://other.example/page"));
                Assert.Equal("https://other.example/page", core.Source);
            }, "https://cdn.example/v.mp4?a=1&b=2", "video", "a&b@mail.example");
            Start<IFramePlayer>(form => Assert.Contains("src ='https://cdn.example/doc.pdf'", Core(form).Page), "https://cdn.example/doc.pdf", "pdf");
            Start<IFramePlayer>(form => {
                // pdf_url mode builds no page and navigates straight to the URL.
                Assert.Null(Core(form).Page);
                Assert.Equal("https://cdn.example/doc.pdf", Core(form).Source);
            }, "https://cdn.example/doc.pdf", "pdf_url");
            Start<IFramePlayer>(form => Assert.Equal("https://cdn.example/page", Core(form).Source), "https://cdn.example/page", "url_direct");
        }

        [Fact]
        public void TheMediaScreenPlaysTheUrlAndTheKeysControlIt()
        {
            // The static timer is read before the window opens so it can be checked and stopped
            // after the window closes.
            var timer = (Timer)typeof(PLayer.Form1).GetField("_timer", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            try
            {
                Start<PLayer.Form1>(form => {
                    var player = PLayer.Form1.axWindowsMediaPlayer1;
                    void Key(Keys key, bool consumed = true)
                    {
                        // 256 is WM_KEYDOWN; PreFilterMessage returns true when the screen
                        // consumes the key.
                        var m = Message.Create(form.Handle, 256, (IntPtr)(int)key, IntPtr.Zero);
                        Assert.Equal(consumed, form.PreFilterMessage(ref m));
                    }
                    Assert.Equal("https://cdn.example/v.mp4", player.URL);
                    Assert.Equal(WMPPlayState.wmppsPlaying, player.playState);
                    Key(Keys.Space);
                    Assert.Equal(WMPPlayState.wmppsPaused, player.playState);
                    // While paused, Right is not consumed and the position stays at 0.
                    Key(Keys.Right, false);
                    Assert.Equal(0, player.Ctlcontrols.currentPosition);
                    Key(Keys.Space);
                    // Each arrow press moves 5 seconds: 5 + 5 − 5 = 5.
                    Key(Keys.Right);
                    Key(Keys.Right);
                    Key(Keys.Left);
                    Assert.Equal(5, player.Ctlcontrols.currentPosition);
                    // Down lowers the volume by 5, from 50 to 45, and Up restores it.
                    Key(Keys.Down);
                    Assert.Equal(45, player.settings.volume);
                    Key(Keys.Up);
                    Assert.Equal(50, player.settings.volume);
                    // Each press changes the rate by 0.25: W gives 1.25, two presses of S give
                    // 0.75, and A resets it to 1.
                    Key(Keys.W);
                    Assert.Equal(1.25, player.settings.rate);
                    Key(Keys.S);
                    Key(Keys.S);
                    Assert.Equal(0.75, player.settings.rate);
                    Key(Keys.A);
                    Assert.Equal(1, player.settings.rate);
                    Key(Keys.M);
                    Assert.True(player.settings.mute);
                    player.fullScreen = true;
                    // Escape leaves full screen but is not consumed.
                    Key(Keys.Escape, false);
                    Assert.False(player.fullScreen);
                    // A key that the screen does not act on reaches the focused control.
                    Key(Keys.B, false);
                    // The player's own key event seeks 15 seconds with Ctrl and 60 with Alt.
                    Messages.Call(player, "OnKeyDown", new KeyEventArgs(Keys.Right | Keys.Control));
                    // From 5, Ctrl+Right gives 20, and Alt+Right then gives 80.
                    Assert.Equal(20, player.Ctlcontrols.currentPosition);
                    Messages.Call(player, "OnKeyDown", new KeyEventArgs(Keys.Right | Keys.Alt));
                    Assert.Equal(80, player.Ctlcontrols.currentPosition);
                }, "https://cdn.example/v.mp4");
                // Closing the window stops the static 500 ms timer, which would read its disposed player.
                Assert.False(timer.Enabled);
            }
            finally
            {
                // The timer is stopped here as well, in case the test failed before the window
                // closed.
                timer.Stop();
            }
        }
    }
}
