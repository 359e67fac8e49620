/*
 * License dialog that checks a typed subscription key against a web service. The key is sanitized
 * and confirmed, then sent in an asynchronous GET with a fresh GUID, that GUID's MD5 hash and the
 * inherited Token and ProductID. The download handler set up in the constructor reads the first
 * response byte as a status code. Status 4 with a payload writes the remaining bytes to a local
 * file, stores its path in LicenseFilePath and ends the dialog with true; other outcomes show a
 * matching error where one exists and end it with false. Message texts and the service and payment
 * URLs are read from application resources.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Navigation;

namespace WinPlayWPF
{
    /// <summary>
    /// Interaction logic for frmLicense2.xaml
    /// </summary>
    public partial class frmLicense2 : SuperWindow
    {
        /// <summary>
        /// One client for the dialog's lifetime; it serves a single request because every reply
        /// ends the dialog.
        /// </summary>
        private WebClient wc = new WebClient();
        
        /// <summary>
        /// Resource strings hold backslash-r-backslash-n as literal characters; this turns them
        /// into real line breaks.
        /// </summary>
        private static string ReplaceNewLines(string str) { return str.Replace(@"\r\n", Environment.NewLine); }

        /// <summary>
        /// Each property reads the current application resources on every access; the setters do
        /// nothing.
        /// </summary>
        public static string WEBSERVICEURL { get { return (string)Application.Current.Resources["lang_frm_WEBSERVICEURL"]; } set { } }
        public static string SORRY_FAILED { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_SORRY_YOU_FAILED"]); } set { } }
        string PAYMENTURL { get { return (string)Application.Current.Resources["lang_frm_PAYMENTURL"]; } set { } }
        string CUSTOMER_MESSAGE { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_CUSTOMER_MESSAGE"]); } set { } }
        string DONTHAVE_INS { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_DONTHAVE_INS"]); } set { } }
        string ERR_SUBS_EXPIRED { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_SUBS_EXPIRED"]); } set { } }
        string ERR_SUBS_SUSPENDED { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_SUBS_SUSPENDED"]); } set { } }
        string ERR_SUBS_NOT_SAME_PC { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_SUBS_NOT_SAME_PC"]); } set { } }
        string ERR_NO_INTERNET { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_NO_INTERNET"]); } set { } }
        string ERR_UNKNOWN_ERROR { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_UNKNOWN_ERROR"]); } set { } }
        string ERR_BAD_SUBSCR_ENTERED { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_ERR_BAD_SUBSCR_ENTERED"]); } set { } }
        string VALIDATION_PL_ENTER_VALID_KEY { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_VALIDATION_PL_ENTER_VALID_KEY"]); } set { } }
        string VALIDATION_ARE_YOU_SURE { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_VALIDATION_ARE_YOU_SURE"]); } set { } }
        string CONTACTINGINTERNET { get { return ReplaceNewLines((string)Application.Current.Resources["lang_frm_CONTACTINGINTERNET"]); } set { } }

        public frmLicense2(string strMessage, bool showOK, bool showEditText)
        {
            InitializeComponent();
            LicenseFilePath = null;
            // Replaced just below by inlines that start with the same message.
            txtPleaseWait.Text = strMessage;
            dpProductKey.Visibility = (showEditText) ? Visibility.Visible : Visibility.Collapsed;

            // The message is followed by a link to the payment URL and then the customer message,
            // all in the one text block.
            txtPleaseWait.Inlines.Clear();
            txtPleaseWait.Inlines.Add(new Run(strMessage + " "));
            var hp = new Hyperlink()
            {
                TextDecorations = TextDecorations.Underline,
                FontSize = 16,
                NavigateUri = new Uri(PAYMENTURL)
            };
            hp.Inlines.Add(DONTHAVE_INS);
            // Opening the link starts the URI with the system's default handler instead of
            // navigating inside the window.
            hp.RequestNavigate += new RequestNavigateEventHandler((s, e) => { Process.Start(e.Uri.ToString()); });
            txtPleaseWait.Inlines.Add(hp);
            txtPleaseWait.Inlines.Add(new Run(CUSTOMER_MESSAGE)
            {
                FontSize = 14,
                Foreground = Brushes.Black
            });

            txtNewProductKey.Focus();
            // Have-license and OK share showOK, while the key entry row follows showEditText.
            btnHaveLicense.Visibility = btnOK.Visibility = (showOK) ? Visibility.Visible : Visibility.Collapsed;
            wc.DownloadDataCompleted += (s, o) => {
                if (o.Error == null)
                {
                    byte[] b = o.Result;

                    // The first byte is a status code; any value not listed shows no message and
                    // falls through to the false result below.
                    switch (Convert.ToInt32(b[0]))
                    {
                        case 4: // all ok
                            // Status 4 with only one byte carries no license data and is shown as
                            // an unknown error.
                            if (b.Length > 1)
                            {
                                LicenseFilePath = Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "tempstyleeyfwg.dat");
                                // The status byte is dropped and the rest is written as the
                                // license file, overwriting any earlier file at that path.
                                File.WriteAllBytes(LicenseFilePath, b.Skip(1).ToArray());
                                // Returning here skips the false result at the end of the handler.
                                DialogResult = true;
                                Close();
                                return;
                            }
                            else
                            {
                                System.Windows.MessageBox.Show(this, ERR_UNKNOWN_ERROR, "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                            }
                            break;
                        case 1: // rejected.
                            System.Windows.MessageBox.Show(this, ERR_BAD_SUBSCR_ENTERED, "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                            break;

                        case 2: // suspended
                            // The bytes after the status are decoded as UTF-16 little-endian and
                            // the first character is dropped; the rest fills the {0} placeholder
                            // of the suspended message.
                            String rmsg = System.Text.Encoding.Unicode.GetString(b.Skip(1).ToArray()).Substring(1);
                            System.Windows.MessageBox.Show(this, string.Format(ERR_SUBS_SUSPENDED, rmsg), "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                            break;

                        case 5: // service end date is in past.
                            System.Windows.MessageBox.Show(this, ERR_SUBS_EXPIRED, "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                            break;

                        case 6: // access from wrong pc.
                            System.Windows.MessageBox.Show(this, ERR_SUBS_NOT_SAME_PC, "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                            break;
                    }
                }
                else
                {
                    // Any transport error, including a failed connection, shows the no-internet
                    // message.
                    System.Windows.MessageBox.Show(this, ERR_NO_INTERNET, "Failed", MessageBoxButton.OK, MessageBoxImage.Error);
                }
                // Reached by every outcome except a successful status 4.
                DialogResult = false;
            };
            wc.Proxy = null;
        }

        private void btnCancel_Clicked(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }

        private void btnOK_Clicked(object sender, RoutedEventArgs e)
        {
            LicenseFilePath = null;
            DialogResult = true;
        }

        /// <summary>
        /// Trims, keeps letters, digits and @, replaces anything else with an underscore and
        /// upper-cases; e.g. " ab-12@x " becomes AB_12@X, and null becomes empty.
        /// </summary>
        private string Sanitize(string strInX)
        {
            if (string.IsNullOrEmpty(strInX)) return "";
            var s = strInX.Trim();
            StringBuilder x = new StringBuilder();
            foreach (char c in s)
            {
                if (char.IsLetterOrDigit(c) || c == '@') x.Append(c);
                else x.Append('_');
            }
            return x.ToString().ToUpper();
        }

        private void btnApplyLicense_Clicked(object sender, RoutedEventArgs e)
        {
            txtNewProductKey.Text = Sanitize(txtNewProductKey.Text);
            // After sanitizing, the text is never null, so this rejects keys shorter than four
            // characters, e.g. ab.
            if (string.IsNullOrEmpty(txtNewProductKey.Text) || txtNewProductKey.Text.Length < 4)
            {
                System.Windows.MessageBox.Show(this, VALIDATION_PL_ENTER_VALID_KEY, "Key Required", MessageBoxButton.OK, MessageBoxImage.Warning);
                txtNewProductKey.SelectAll();
                txtNewProductKey.Focus();
            }
            else if (System.Windows.MessageBoxResult.Yes == System.Windows.MessageBox.Show(this,
                    VALIDATION_ARE_YOU_SURE,
                    "Sure?",
                    MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No))
            {
                // Each request gets a new GUID string with a fixed suffix; both it and its hash
                // are sent.
                Guid g = Guid.NewGuid(); string strGuid = g.ToString() + "hot";

                // Create a new instance of the MD5 object.
                MD5 md5Hasher = MD5.Create();

                string hash;
                try
                {
                    // Convert the input string to a byte array and compute the hash.
                    byte[] data = md5Hasher.ComputeHash(System.Text.Encoding.ASCII.GetBytes(strGuid));

                    // Create a new Stringbuilder to collect the bytes
                    // and create a string.
                    StringBuilder sBuilder = new StringBuilder();

                    // Loop through each byte of the hashed data 
                    // and format each one as a hexadecimal string.
                    for (int i = 0; i < data.Length; i++)
                    {
                        // X2 gives two upper-case hex digits per byte, so the 16-byte MD5 becomes
                        // 32 characters.
                        sBuilder.Append(data[i].ToString("X2"));
                    }

                    // Keep the hexadecimal string.
                    hash = sBuilder.ToString();
                }
                finally
                {
                    // Disposed even if hashing throws.
                    if (md5Hasher != null) ((IDisposable)md5Hasher).Dispose();
                }

                wc.Headers.Add("user-agent", App.USER_AGENT);
                // The format puts WEBSERVICEURL first as {5}; the key sent is the sanitized text,
                // and Token and ProductID are the inherited SuperWindow properties.
                wc.DownloadDataAsync(
                    new Uri(string.Format("{5}?guid={0}&retguid={1}&mac={2}&pid={3}&subscriptionId={4}", strGuid, hash,
                        Token, ProductID, txtNewProductKey.Text, WEBSERVICEURL)));

                // Controls stay disabled; the dialog ends once the response handler runs.
                btnCancel.IsEnabled = false;
                btnHaveLicense.IsEnabled = btnOK.IsEnabled = false;
                txtNewProductKey.IsEnabled = false;
                txtPleaseWait.Text = CONTACTINGINTERNET;

            }
            else txtNewProductKey.Focus();
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Runs on every close, including the one caused by setting DialogResult.
            wc.Dispose();
        }
    }
}
