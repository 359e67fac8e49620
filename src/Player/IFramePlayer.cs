/*
 * Shows a borderless, screen-sized WebView2 window that plays content from Program.url. The
 * constructor shows the form, which raises Load; Load hides the form and starts WebView2 with a
 * cache folder. When WebView2 is ready, CoreWebView2InitializationCompleted sets browser settings
 * by domain. It then either renders a page with a moving email watermark around an iframe or
 * navigates straight to the URL. Messages from the page reveal the form once loaded and toggle
 * fullscreen on double-click, tracked in the shared fullscreen flag.
 */
using Microsoft.Web.WebView2.Core;
using Microsoft.Web.WebView2.WinForms;
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;

namespace PLayer
{
    public partial class IFramePlayer : Form
    {
        public string url;
        public string userEmail;
        public string contentType;
        /// <summary>
        /// True while the window is borderless, maximized and topmost. messageFromClient reads it
        /// to choose the next state, and the url_direct path resets it.
        /// </summary>
        public bool fullscreen;
        public WatingScreen watingScreen;
        /// <summary>
        /// Show() here raises Load straight away, so WebView2 starts before the caller gets the
        /// form back.
        /// </summary>
        public IFramePlayer(string url,string contentType)
        {
            
            this.ShowInTaskbar = true;
            this.contentType = contentType;
            // Reading this.Handle creates the window handle before InitializeComponent runs.
            ScreenRecordingBlocker.BlockScreen(this.Handle);
            InitializeComponent();
            this.Bounds = Screen.PrimaryScreen.Bounds;
            this.Show();
            this.Activate();
        }
        /// <summary>
        /// Exceptions thrown while creating the environment or the control are caught here and
        /// shown in a message box. EnsureCoreWebView2Async also raises
        /// CoreWebView2InitializationCompleted, where the page is set up.
        /// </summary>
        private async void IFramePlayer_Load(object sender, EventArgs e)
        {

            // The form stays hidden until the loaded page posts 'pageLoaded' to messageFromClient.
            this.Visible = false;
            this.WindowState = FormWindowState.Normal;
            this.FormBorderStyle = FormBorderStyle.None;
            this.Bounds = Screen.PrimaryScreen.Bounds;
            this.Icon = Icon.ExtractAssociatedIcon(Application.ExecutablePath);
            try
            {
                // The folder must exist because it is passed to CreateAsync as the WebView2 user
                // data folder.
                if (!Directory.Exists(Program._cacheFolderPath))
                {
                    Directory.CreateDirectory(Program._cacheFolderPath);
                }
                CoreWebView2EnvironmentOptions coreWebView2EnvironmentOptions = new CoreWebView2EnvironmentOptions(
                      "--disable-site-isolation-trials");
                // A null browser folder makes WebView2 use the installed runtime. The options add
                // one command-line switch for the browser process.
                CoreWebView2Environment coreWebView2Environment = await CoreWebView2Environment.CreateAsync(null, Program._cacheFolderPath, coreWebView2EnvironmentOptions);
                await webView21.EnsureCoreWebView2Async(coreWebView2Environment);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
        }

        /// <summary>
        /// Besides laying out the control, this wires the Load, Resize and InitializationCompleted
        /// handlers that drive the rest of the form.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IFramePlayer));
            this.webView21 = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.webView21)).BeginInit();
            this.SuspendLayout();
       
            this.Load += new System.EventHandler(this.IFramePlayer_Load);
            this.webView21.CreationProperties = null;
            this.webView21.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webView21.Location = new System.Drawing.Point(-3, 1);
            this.webView21.Name = "webView21";
            this.webView21.Size = new System.Drawing.Size(1418, 556);
            this.webView21.TabIndex = 0;
            this.webView21.AutoSize = true;
            this.webView21.ZoomFactor = 1D;
            this.webView21.CoreWebView2InitializationCompleted += new System.EventHandler<Microsoft.Web.WebView2.Core.CoreWebView2InitializationCompletedEventArgs>(this.CoreWebView2InitializationCompleted);
            this.ClientSize = new System.Drawing.Size(1416, 556);
            this.Controls.Add(this.webView21);
            this.Name = "IFramePlayer";
            ((System.ComponentModel.ISupportInitialize)(this.webView21)).EndInit();
            this.ResumeLayout(false);
            this.Resize += new System.EventHandler(this.IFramePlayer_Resize);
            this.Text = Program.applicationName + " Protected Player V: " + Program.version;
        }

        private void IFramePlayer_Resize(object sender, EventArgs e)
        {
            // Fills the client area from the control's offset. For example, a 1416x556 client with
            // location (-3,1) gives 1419x555.
            webView21.Size = this.ClientSize - new Size(webView21.Location);
        }
        private void CoreWebView2InitializationCompleted(object sender, EventArgs e)
        {
            // A failed start reaches IFramePlayer_Load's catch, which shows it.
            if (webView21.CoreWebView2 == null) return;
            // Only when Program.domain equals this one address are scripts, context menus,
            // DevTools, accelerator keys and host objects turned on. In that case
            // permissionRequested also grants every request; other domains get these features off.
            if (Program.domain == "http://devsite.example")
            {
                webView21.CoreWebView2.Settings.IsScriptEnabled = true;
                webView21.CoreWebView2.PermissionRequested += permissionRequested;
                webView21.CoreWebView2.Settings.AreDefaultContextMenusEnabled = true;
                webView21.CoreWebView2.Settings.AreDevToolsEnabled = true;
                webView21.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = true;
                webView21.CoreWebView2.Settings.AreHostObjectsAllowed = true;
                
                
            }
            else
            {
                webView21.CoreWebView2.Settings.AreDefaultContextMenusEnabled = false;
                webView21.CoreWebView2.Settings.AreDevToolsEnabled = false;
                webView21.CoreWebView2.Settings.AreBrowserAcceleratorKeysEnabled = false;
                webView21.CoreWebView2.Settings.AreHostObjectsAllowed = false;
            }
            // Builds the host page used by the 'video' and 'pdf' types. The watermark div comes
            // first, then an iframe for the content.
            string html = @"<html
                            <head>
                                <title>"+ Program.applicationName + @" Player</title>
                                <meta http-equiv='Content-Type' content='text/html; charset=utf-8' />
                                <meta name = 'viewport' content='width=device-width, initial-scale=1.0'>
                                <style>
                                    .rand {
                                      font-family: Helvetica, sans-serif;
                                      word-wrap: break;
                                      text-align: center;
                                      position: relative;
                                      position:absolute;
                                    }
                                 </style>
                                
                            </head>
                            <body>";
            // Encoding keeps characters in the email or URL from breaking the markup or the src
            // attribute.
            html += "<div id='user-email' class='rand'>" + WebUtility.HtmlEncode(Program.userEmail) + "</div>";
            if (this.contentType == "video")
            {
              html +="<iframe width = '100%' loading='lazy' height = '100%' allowfullscreen = 'true' src ='" + WebUtility.HtmlEncode(Program.url) + "'> </iframe>";
            }
            else if(this.contentType == "pdf")
            {
                html += "<iframe width = '100%' loading='lazy' height = '100%' allowfullscreen = 'true' src ='" + WebUtility.HtmlEncode(Program.url) + "'> </iframe>";
            }
            // Every 10000 ms the script moves the watermark to a random point inside the body. It
            // relays 'doubleClick' messages posted to this window by the framed content to the
            // host, and posts 'pageLoaded' when the DOM is ready.
            html += @"</body>  
                        <script>
                            setInterval(function(){
                                var bodyWidth = document.body.clientWidth
                                var bodyHeight = document.body.clientHeight;
                                var randPosX = Math.floor((Math.random()*bodyWidth));
                                var randPosY = Math.floor((Math.random()*bodyHeight));
                                document.getElementById('user-email').style.left = randPosX;
                                document.getElementById('user-email').style.top = randPosY;
                                                var posXY = 'x: ' + randPosX + '<br />' + 'y: ' + randPosY;
                              }, 10000);
                            window.addEventListener('message', sendEvent, false);
                            function sendEvent(event){
                                    if(event.data == 'doubleClick') {
                                        window.chrome.webview.postMessage(event.data);
                                    }
                            };
                            window.addEventListener('DOMContentLoaded', function() {
                                    window.chrome.webview.postMessage('pageLoaded');
                            }, false);
                        </script>
                    </html>";
           // 'video' and 'pdf' render the built page. 'pdf_url' and 'url_direct' navigate straight
           // to the URL, without the watermark page. Any other type navigates nowhere.
           if(this.contentType == "video")
            {
                webView21.NavigateToString(html);
            }
            else if (this.contentType == "pdf")
            {
                webView21.NavigateToString(html);
            }
            else if (this.contentType == "pdf_url")
            {
                webView21.CoreWebView2.Navigate(Program.url);
            }
            else if (this.contentType == "url_direct")
            {
                // Only this type opens as a normal bordered, non-topmost window, so fullscreen
                // starts false.
                fullscreen = false;
                this.FormBorderStyle = FormBorderStyle.Sizable;
                this.TopMost = false;
                webView21.CoreWebView2.Navigate(Program.url);
            }
            webView21.CoreWebView2.WebMessageReceived += messageFromClient;
            try
            {
                webView21.CoreWebView2.PermissionRequested += CoreWebView2_PermissionRequested;
                webView21.CoreWebView2.NewWindowRequested += CoreWebView2_NewWindowRequested;
            }catch(Exception exception)
            {
                MessageBox.Show(exception.ToString());
            }
            // Maximizes for every content type, including url_direct's bordered window.
            this.WindowState = FormWindowState.Maximized;

        }

        /// <summary>
        /// Handles the two string messages the host page posts; any other message is ignored.
        /// </summary>
        public void messageFromClient(object sender, CoreWebView2WebMessageReceivedEventArgs e)
        {
             
           string data = e.TryGetWebMessageAsString();
            if (data == "doubleClick")
            {
                // Flips the state. For example, with fullscreen false, a double-click picks
                // "FullScreen": borderless, maximized, topmost and flag true. The next
                // double-click restores a sizable normal window.
                data = fullscreen ? "borderScreen" : "FullScreen";
               
                if (data == "FullScreen")
                {
                    this.fullscreen = true;
                    this.FormBorderStyle = FormBorderStyle.None;
                    this.WindowState = FormWindowState.Maximized;
                    this.TopMost = true;
                }
                else if(data == "borderScreen")
                {
                    this.fullscreen = false;
                    this.FormBorderStyle = FormBorderStyle.Sizable;
                    this.WindowState = FormWindowState.Normal;
                    this.TopMost = false;
                }
            }
            else if(data == "pageLoaded")
            {
                // Reveals the form that Load hid.
                this.Visible = true;
                this.Activate();
            }
        }
        /// <summary>
        /// Grants every permission kind. It is subscribed only on the development domain.
        /// </summary>
        public void permissionRequested(object sender, CoreWebView2PermissionRequestedEventArgs e)
        {
            e.State = CoreWebView2PermissionState.Allow;

        }
        /// <summary>
        /// Every permission kind, whatever branch it takes, ends as Default, which leaves the
        /// decision to WebView2's own handling.
        /// </summary>
        private void CoreWebView2_PermissionRequested(object? sender, Microsoft.Web.WebView2.Core.CoreWebView2PermissionRequestedEventArgs e)
        {
            if (e.PermissionKind == CoreWebView2PermissionKind.Microphone || e.PermissionKind == CoreWebView2PermissionKind.Camera || e.PermissionKind == CoreWebView2PermissionKind.Notifications)
            {
                // The browser asks the user.
                e.State = CoreWebView2PermissionState.Default;
            }
            else
            {
                // All other kinds are left to WebView2's default as well.
                e.State = CoreWebView2PermissionState.Default;
            }
        }
        private  void CoreWebView2_NewWindowRequested(object? sender, Microsoft.Web.WebView2.Core.CoreWebView2NewWindowRequestedEventArgs e)
        {
            // Marking the request handled stops WebView2 from opening a separate window. The
            // target URI replaces the current page in this view, which also removes the watermark
            // page.
            e.Handled = true;
            webView21.CoreWebView2.Navigate(e.Uri);
        }
        private WebView2 webView21;
    }
}
