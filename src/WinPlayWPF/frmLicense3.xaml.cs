/*
 * Asks for a login ID, then asynchronously posts locally recorded video-view data to the
 * subscription login endpoint, with the login, PC code, client ID, OS major version and ad JSON in
 * the query string. When the reply arrives its view data is imported first. An empty subscription
 * list means the login was rejected and the form stays open for retry, while a non-empty one
 * stores any ads, the subscriptions and the login ID and ends the dialog with true. Network, parse
 * and import failures end it with false.
 */
using System;
using System.Net;
using System.Text;
using System.Windows;

namespace WinPlayWPF
{
    /// <summary>
    /// Interaction logic for frmLicense3.xaml
    /// </summary>
    public partial class frmLicense3 : Window
    {
        /// <summary>
        /// Replaced on each login attempt and disposed when the window closes.
        /// </summary>
        private WebClient wc;

        public frmLicense3()
        {
            InitializeComponent();
            txtPleaseWait.Text = MainWindow.GetLangResourceString("app3_auth_required", "Authorization Required");
            lblLogin.Text = MainWindow.GetLangResourceString("app3_lbl_login", "Login ID: ");
            btnOK.Content = MainWindow.GetLangResourceString("app3_btn_ok", "Click to Logon");
            // Prefilled with the last login ID that succeeded, which is saved near the end of a
            // successful reply.
            txtLogin.Text = Properties.Settings.Default.loginID;
            txtLogin.Focus();
        }

        private void btnOK_Clicked(object sender, RoutedEventArgs e)
        {
            // Trimming first means a login made only of spaces is rejected as empty.
            txtLogin.Text = txtLogin.Text.Trim();
            if (string.IsNullOrEmpty(txtLogin.Text))
            {
                System.Windows.MessageBox.Show(this, MainWindow.GetLangResourceString("app3_login_required", "Please enter a valid login id."), App.APPNAME, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                txtLogin.SelectAll(); txtLogin.Focus();
                return;
            }

            // Input stays disabled while the request is pending; the invalid-login branch
            // re-enables it for another try.
            btnCancel.IsEnabled = btnOK.IsEnabled = txtLogin.IsEnabled = false;
            txtPleaseWait.Text = MainWindow.GetLangResourceString("lang_frm_CONTACTINGINTERNET", "Please wait, contacting internet...");

            string jsonPostData = CVideoViewData.GetJSONForNewRecords();

            var xURL = GetAppType3URL(txtLogin.Text, true);
            // A retry after an invalid login reaches here again, so the previous client is
            // disposed before a new one replaces it.
            SafeDisposewc();
            // A null Proxy sends the request directly without proxy detection.
            wc = new WebClient() { Proxy = null, Encoding = Encoding.UTF8};
            wc.Headers.Add("Content-Type", "application/json");
            wc.Headers.Add("user-agent", App.USER_AGENT);
            // WebClient raises this on the thread that started the upload, here the UI thread, so
            // the handler may update controls.
            wc.UploadStringCompleted += (x, y) =>
            {
                if (y.Error == null)
                {
                    CVideoViewDataResponse resParsed = null;
                    try
                    {
                        resParsed = new System.Web.Script.Serialization.JavaScriptSerializer().Deserialize<CVideoViewDataResponse>(y.Result);
                    }
                    catch (Exception eee)
                    {
                        App.WriteLog("Serializer: " + eee.Message + ".\r\nInnerE: " + eee.InnerException + "\r\nST: " + eee.StackTrace + "\r\nyRes: " + y.Result);
                        resParsed = null;
                    }
                    // View data is imported before the login result is examined; a parse failure
                    // reports 0x7301 and a failed import 0x2901, and either one ends the dialog
                    // with false.
                    if (resParsed == null || !CVideoViewData.ImportAllRecords(resParsed.VideoViewData))
                    {
                        ShowMessageAsterisk("Login was successful, but some local error has occured. Please retry. Error code = " + (resParsed == null ? "0x7301" : "0x2901"));
                        DialogResult = false; return;
                    }
                    else
                    {
                        // An empty subscription list is how this reply signals a rejected login;
                        // the dialog stays open.
                        if (resParsed.Response.Count == 0)
                        {
                            ShowMessageAsterisk("Invalid login ID. Access denied. Did you type the login correctly? Please retry.");
                            txtPleaseWait.Text = "Please Retry";
                            btnCancel.IsEnabled = btnOK.IsEnabled = txtLogin.IsEnabled = true;
                            txtLogin.SelectAll(); txtLogin.Focus();
                        }
                        else
                        {
                            if (resParsed.ActiveAds != null)
                            {
                                CAdCampaignImageLinks.ImportAllRecords(resParsed.ActiveAds);
                            }

                            // Subscriptions are kept globally and applied to licenses before the
                            // login is saved and the dialog closes with true.
                            App.allSubscrtiptions = resParsed.Response;
                            CSubscriptionResponse.UpdateLicenses(App.allSubscrtiptions);

                            Properties.Settings.Default.loginID = txtLogin.Text;
                            Properties.Settings.Default.Save();
                            DialogResult = true;
                        }
                    }
                }
                else
                {
                    // The service host name is cut out of the error text before it is shown.
                    var plzretry = "Error occurred: Is internet connected? " + y.Error.Message.Replace(new Uri(App.TOKENVERIFICATIONSERVICE).Host,"");
                    var sorfail = MainWindow.GetLangResourceString("app3_frm_SORRY_YOU_FAILED",
                                    "We are sorry for the in-convenience, but authorization failed.\r\n\r\nDid you type the login correctly?\r\n\r\nAre you connected to the internet?\r\n\r\nPlease retry after a while. ") + plzretry;
                    ShowMessageAsterisk(sorfail);
                    DialogResult = false; return;
                }
            };

            // Exceptions thrown while starting the upload are logged here with the host name
            // removed.
            try { wc.UploadStringAsync(new Uri(xURL), jsonPostData); }
            catch (Exception eex) { App.WriteLog(("UploadAsync: " + eex.Message + ".\r\nInnerE: " + eex.InnerException + "\r\nST: " + eex.StackTrace).Replace(new Uri(App.TOKENVERIFICATIONSERVICE).Host, "")); }
        }

        /// <summary>
        /// Builds the login URL; the format's third argument, the service base, comes first. For
        /// example, fromBox true gives fromBox=1, and src is always W.
        /// </summary>
        internal static string GetAppType3URL(string loginID, bool fromBox)
        {
            return string.Format("{2}/Api/subscription/PostLogin/?id={0}&pccode={1}&cuscode={3}&src=W&os={4}&fromBox={5}&adan={6}",
                    CVideoViewData.EMailToUnderscoredSafe(loginID), App.PCIdentifier,
                    App.TOKENVERIFICATIONSERVICE,
                    App.CLIENT_ID, Environment.OSVersion.Version.Major, (fromBox) ? "1" : "0",
                    CAdCampaignImageLinks.GetJSONForNewRecords());
        }

        private void ShowMessageAsterisk(string msg)
        {
            txtPleaseWait.Text = msg;
            System.Windows.MessageBox.Show(this, msg, "Logon", MessageBoxButton.OK, MessageBoxImage.Asterisk);
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            SafeDisposewc();
        }
        private void SafeDisposewc() { if (wc != null) wc.Dispose(); }

        private void btnCancel_Clicked(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
