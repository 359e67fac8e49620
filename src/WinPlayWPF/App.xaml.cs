/*
 * Boots the player: it checks the Windows version, refreshes a licence file on a background
 * thread, derives a four-digit machine code from hardware serials, and then either passes a file
 * path to an instance that is already running or becomes the running instance itself. As the
 * running instance it loads embedded libraries on demand and starts a MediaController on a random
 * local port. For app type 3 it also resolves a token service host and checks or refreshes cached
 * subscriptions before showing MainWindow. Main fills shared static fields in order: LICENPATH,
 * PCIdentifier, SERVER, TOKENVERIFICATIONSERVICE and allSubscrtiptions. The named mutex muVidPlay
 * is held while the window runs, and later launches detect it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Management;
using System.Runtime.InteropServices;
using System.Threading;
using System.Reflection;
using System.ComponentModel;
using System.Security.Cryptography;
using System.IO;
using System.Net;
using System.Windows.Controls;
using System.Web.Script.Serialization;

namespace WinPlayWPF
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    
    public partial class App : Application
    {
        /// <summary>
        /// Selects the startup branch: only the value 3 runs the token service and subscription
        /// checks in Main.
        /// </summary>
        internal static int APPTYPE = 3;
        internal static string APPNAME = "Contoso Learning";
        internal static string CLIENT_ID = "<CLIENT_ID>";
        internal static string APPDATA_FOLDER_PRODUCERCOMPANY = "Contoso_Learning_ehb";
        internal static string PRODUCERCOMPANY = "Contoso Learning";
        internal static int CONTENTPERMISSIONS = 2; //1: URL, 2: DEMAND, 3: DATA, 8: YOUTUBE
        internal static string TOKENVERIFICATIONSERVICE = "token-service.example";
        internal static string USER_AGENT = "QUATATEC_WINPLAY/7.0 (Windows)";
        internal static string ZTOKEN = @"http://license-token.example";

        
        /// <summary>
        /// Each row holds a menu label and its URL; Main replaces the labels with localized
        /// resource strings after InitializeComponent, and the URLs stay as written here.
        /// </summary>
        internal static string[,] arrMenuItems = new string[,] {
            {"Our Website", @"http://www.learning-site.example/" },
            {"About Us", @"http://www.learning-site.example/about"}
        };
        internal static string[] arrCultures = new string[] { "en", "pt", "tr", "it" };
        /// <summary>
        /// Stays null unless Main accepts the cached subscriptions or receives a non-empty server
        /// response.
        /// </summary>
        internal static List<CSubscriptionResponse> allSubscrtiptions;
        /// <summary>
        /// Window message used to pass the opened file path to an instance that is already running.
        /// </summary>
        public const int WM_COPYDATA = 0x004A;
        [DllImport("User32.dll", EntryPoint = "FindWindow")]
        static extern IntPtr FindWindow(string sClassName, string sAppName);
        [DllImport("User32.dll", EntryPoint = "SendMessage")]
        static extern IntPtr SendMessage(IntPtr hWnd, Int32 Msg, IntPtr wParam, IntPtr lParam);
        /// <summary>
        /// Laid out to match the Win32 COPYDATASTRUCT that is marshalled with the WM_COPYDATA
        /// message, so field order and types must not change.
        /// </summary>
        public struct COPYDATASTRUCT
        {
            public IntPtr dwData;
            public int cbData;
            public IntPtr lpData;
        }


        [STAThread]
        public static void Main(string[] args)
        {

            // Runs before any folder, network or hardware work, so an unsupported system exits
            // without side effects.
            if (!IsVersionGreaterThanWin7())
            {
                CUtility.ShowOKMessageBox ("Windows7 and later only can be used to run this program.");
                return;
            }
            // Captured once, so every date check in Main and in the background licence thread uses
            // the same day even if the run crosses midnight.
            DateTime dtToday = DateTime.Today;
 
            string sApplicationFolderPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), APPDATA_FOLDER_PRODUCERCOMPANY);
            // The call does nothing if the folder exists; it must run before LICENPATH and the
            // first-run flag file are used.
            Directory.CreateDirectory(sApplicationFolderPath);
            LICENPATH = Path.Combine(sApplicationFolderPath, "player.lic");
            string sFirstrunFlagPath = Path.Combine(sApplicationFolderPath, "media.txt");
            //forfirstrun reset confused users who have deleted a few settings, by re-enabling the settings back to default.
            if (!File.Exists(sFirstrunFlagPath))
            {
                // ALLOWVLC is false, so a first run sets useWMP to true, and that later decides
                // whether MediaController gets an HTTP prefix.
                WinPlayWPF.Properties.Settings.Default.useWMP = !ALLOWVLC;
                WinPlayWPF.Properties.Settings.Default.Save();
                File.WriteAllText(sFirstrunFlagPath, "Delete this file to reset some factory defaults.");
            }


            //update License file once in a while
            if (!File.Exists(LICENPATH) || WinPlayWPF.Properties.Settings.Default.nextLicen < dtToday)
            {
                // Computed before queueing, so the worker knows whether a file existed when the
                // check started.
                bool bDeleteRequired = !File.Exists(LICENPATH);
                bool bSuccess = true;

                // The refresh runs on a thread-pool thread and Main does not wait for it, so the
                // player may start with the old licence file or with none.
                ThreadPool.QueueUserWorkItem((k) =>
                {
                    HttpWebRequest odsRequest = (HttpWebRequest)WebRequest.Create(ZTOKEN);
                    odsRequest.Proxy = null;
                    odsRequest.AllowAutoRedirect = true;
                    odsRequest.UserAgent = USER_AGENT;
                    string sURL = string.Empty;
                    try
                    {
                        using (WebResponse response = odsRequest.GetResponse())
                        {
                            // Only the final address after redirects is kept, with trailing
                            // slashes removed; the licence bytes are then fetched from that
                            // address.
                            sURL = response.ResponseUri.AbsoluteUri.TrimEnd(new char[] { '/', '\\' });
                        }
                    }
                    catch (Exception exr)
                    {
                        bSuccess = false;
                        string sSListOtherError1Liz = exr.Message;
                    }

                    if (bSuccess)
                    {
                        System.Net.WebClient wc = new WebClient() { Proxy = null };
                        wc.Headers.Add("user-agent", USER_AGENT);
                        try
                        {
                            byte[] bttFileIsLicen = wc.DownloadData(sURL);
                            // An existing licence is overwritten only when the download is longer
                            // than it; for example, a 900-byte file is not replaced by 850
                            // downloaded bytes.
                            if (bDeleteRequired || (new FileInfo(LICENPATH).Length < bttFileIsLicen.Length))
                            {
                                File.WriteAllBytes(LICENPATH, bttFileIsLicen);
                            }
                            // Any successful download, even one that is not written, postpones the
                            // next check by 60 days.
                            WinPlayWPF.Properties.Settings.Default.nextLicen = dtToday.AddDays(60);
                            WinPlayWPF.Properties.Settings.Default.Save();
                        }
                        catch
                        {
                            if (bDeleteRequired)
                            {
                                // Used only when no licence existed before, so a download that
                                // fails is not left behind as a partial file.
                                File.Delete(LICENPATH);
                            }
                        }
                    }

                });
            }
            
            StringBuilder sb = new StringBuilder();
            // The fingerprint string concatenates fixed-disk serial, manufacturer and model, then
            // baseboard serial and product, then BIOS serial; null properties are skipped.
            ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT * FROM Win32_DiskDrive WHERE MediaType LIKE 'Fixed%'");

            using (searcher)
            {
                foreach (ManagementObject wmi_HD in searcher.Get())
                {
                    var id = wmi_HD.GetPropertyValue("SerialNumber"); if (id != null) { sb.Append(id); };
                    id = wmi_HD.GetPropertyValue("Manufacturer"); if (id != null) { sb.Append(id); };
                    id = wmi_HD.GetPropertyValue("Model"); if (id != null) { sb.Append(id); };
                }
            }

            searcher = new ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard");
            using (searcher)
            {
                foreach (ManagementObject wmi_HD in searcher.Get())
                {
                    var id = wmi_HD.GetPropertyValue("SerialNumber"); if (id != null) { sb.Append(id); };
                    id = wmi_HD.GetPropertyValue("Product"); if (id != null) { sb.Append(id); };
                }
            }

            searcher = new ManagementObjectSearcher("SELECT * FROM Win32_BIOS");
            using (searcher)
            {
                foreach (ManagementObject wmi_HD in searcher.Get())
                {
                    var id = wmi_HD.GetPropertyValue("SerialNumber"); if (id != null) { sb.Append(id); };
                }
            }


            // The baseboard query runs a second time, so its values enter the string twice;
            // changing this order or content changes every PCIdentifier.
            searcher = new ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard");
            using (searcher)
            {
                foreach (ManagementObject wmi_HD in searcher.Get())
                {
                    var id = wmi_HD.GetPropertyValue("SerialNumber"); if (id != null) { sb.Append(id); };
                    id = wmi_HD.GetPropertyValue("Product"); if (id != null) { sb.Append(id); };
                }
            }
            // With almost no hardware data, a fixed suffix is added so the hash input is not
            // nearly empty.
            if(sb.Length < 5)
            {
                sb.Append("QUATATEC-DEFAULT");
            }
            string strIdentifier = sb.ToString();

            sb = new StringBuilder();
            using (System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create())
            {
                // ASCII encoding turns any non-ASCII character into '?', so such characters all
                // hash the same way.
                byte[] data = md5.ComputeHash(Encoding.ASCII.GetBytes(strIdentifier));
                for (int i = 0; i < data.Length; i++) sb.Append(data[i].ToString("X2"));
            }
            string strMD5Hash = sb.ToString();

            // The 32 hex digits of the MD5 are split into eight groups of four, and the digit
            // values in each group are summed, so each sum ranges from 0 to 60.
            int[] ipidsums = new int[8];
            int nTillWhere = Math.Min(strMD5Hash.Length, 32);
            int notPossibleDigits = -1;
            for (int nC = 0; nC < nTillWhere; nC++)
            {
                // notPossibleDigits starts at -1 and rises at positions 0, 4, 8 and so on up to
                // 28, giving group indexes 0 to 7.
                if (nC % 4 == 0)
                {
                    notPossibleDigits++;
                }
                int getIntVal = 0;
                getIntVal = Convert.ToInt32(Convert.ToString(strMD5Hash[nC]), 16);
                ipidsums[notPossibleDigits] = ipidsums[notPossibleDigits] + getIntVal;
            }

            sb = new StringBuilder();
            // Only the first four group sums are used, each reduced modulo 9; for example, hex
            // digits A1F0 give 10+1+15+0=26, and 26 % 9 = 8.
            for (int nND = 0; nND < 4; nND++)
            {
                sb.Append(ipidsums[nND] % 9);
            }

            PCIdentifier = sb.ToString();
            // With anything other than exactly one argument the process exits here, which is why
            // args[0] can be used freely below.
            if (1 != args.Length)
            {
                return;
            }

            try
            {
                string fileExtension = Path.GetExtension(args[0]);
                // Path.GetExtension includes the dot, so EndsWith matches an extension of
                // VIDEXTENSION followed by "q" in any letter case.
                if (!string.IsNullOrEmpty(fileExtension) && fileExtension.EndsWith(VIDEXTENSION + "q", StringComparison.OrdinalIgnoreCase))
                {
                    KillSplash();
                    CUtility.ShowOKMessageBox("This quiz file can be run only only inside the android app. So copy it to your phone, as you must be doing for the videos and pdf. The android app will detect this file, then you can take an MCQ self test.");
                    return;
                }
            }
            catch { }


            bool bOK = false;
            try
            {
                // Succeeds only if another instance created the mutex at startup, which means this
                // launch should hand its file over and exit.
                Mutex.OpenExisting("muVidPlay");
                bOK = true;
            }
            catch (WaitHandleCannotBeOpenedException exn)
            {
                bOK = false;
                // good, it means no listeners for the mutex                   
            }
            catch (Exception ex)
            {
                // Any other failure, such as denied access, is also treated as a running instance,
                // so a second window is not started.
                bOK = true;
            }
            if (bOK)
            {

                //******** SEND TO FIRST INSTANCE
                IntPtr hWndTemp = FindWindow(null, String.Format("{0}_Player64_MP7", APPNAME));
                // If no window with the expected title exists, the launch exits silently without
                // opening the file.
                if (IntPtr.Zero != hWndTemp)
                {
                    // weird- a single IntPtr should not be this painful, yet it is   
                    IntPtr CopyDataStructPtr = IntPtr.Zero;
                    try
                    {
                        COPYDATASTRUCT oData = new COPYDATASTRUCT();
                        oData.dwData = (IntPtr)2;
                        // The length counts the terminating zero that StringToHGlobalAnsi adds;
                        // for example, a 20-character path gives 21.
                        oData.cbData = args[0].Length + 1;
                        oData.lpData = Marshal.StringToHGlobalAnsi(args[0]);
                        CopyDataStructPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(oData));
                        Marshal.StructureToPtr(oData, CopyDataStructPtr, true);
                        // SendMessage returns only after the other window handles the message, so
                        // the string and the structure can be freed right after it.
                        SendMessage(hWndTemp, WM_COPYDATA, IntPtr.Zero, CopyDataStructPtr);
                        Marshal.FreeHGlobal(oData.lpData);
                    }
                    catch (Exception ex)
                    {
                        CUtility.ShowOKMessageBox("Please use File > Open to open a new file.");
                    }
                    finally
                    {
                        if (CopyDataStructPtr != IntPtr.Zero)
                        { Marshal.FreeCoTaskMem(CopyDataStructPtr); }
                    }
                }
                //******** NO MORE

                return;
            }
            // Registered before MediaController or App is created, so these four libraries are
            // loaded from embedded resources whenever the runtime cannot find them on disk; the
            // simple name is the part of the display name before the first comma.
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler((object s, ResolveEventArgs a) =>
            {
                if (a.Name.Substring(0, a.Name.IndexOf(',')) == "AxInterop.WMPLib") return Assembly.Load(res.AxInterop_WMPLib);
                else if (a.Name.Substring(0, a.Name.IndexOf(',')) == "Interop.WMPLib") return Assembly.Load(res.Interop_WMPLib);
                else if (a.Name.Substring(0, a.Name.IndexOf(',')) == "WPFToolkit") return Assembly.Load(res.WPFToolkit);
                else if (a.Name.Substring(0, a.Name.IndexOf(',')) == "LiteDB") return Assembly.Load(res.LiteDB);
                return null;
            });

            string debugLogPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "dbxkit.txt");
            // Logging is on only when this file already exists on the desktop; opening it
            // truncates the file for each run.
            if (System.IO.File.Exists(debugLogPath)) swDebug = new StreamWriter(debugLogPath) { AutoFlush = true };

            WriteLog("VERSION DOTNET: " + Environment.Version);

            // Tries up to three random ports from 49000 to 59999; MediaController also receives
            // the next port. If all three attempts fail, SERVER stays null and the error branch
            // near the end runs.
            for (int nTC = 0; nTC < 3; nTC++)
            {
                try
                {
                    int nPort = rand.Next(49000, 60000);
                    SERVER = new MediaController(WinPlayWPF.Properties.Settings.Default.useWMP ? String.Format("http://localhost:{0}/", nPort) : null, nPort + 1);
                    break;
                }
                catch { WriteLog("Attempt open failed."); }
            }

            App app = new App();
            // Must run before Application.Current.Resources is read for menu labels and messages.
            app.InitializeComponent();
            CAdCampaignImageLinks.downloadAdBanners();
            if (3 == APPTYPE)
            {
                if (!IS_MIGRATED)
                {
                    if (string.IsNullOrEmpty(WinPlayWPF.Properties.Settings.Default.lnkLock))
                    {
                        // The return value is ignored; if every mirror fails, lnkLock stays empty
                        // and the default host below is used.
                        collectLinks();
                    }
                    TOKENVERIFICATIONSERVICE = WinPlayWPF.Properties.Settings.Default.lnkLock;
                }
                
                List<CSubscriptionResponse> bUnlockStatus = CSubscriptionResponse.GetAllSubscriptions();
                // A stored install date later than today means the clock moved backwards, so the
                // cached subscriptions are thrown away.
                if (WinPlayWPF.Properties.Settings.Default.InstallDate > dtToday)
                {
                    bUnlockStatus.RemoveAll(x => true);
                }

                // Stored as yesterday; for example, a run on day 10 stores day 9, and a later run
                // dated day 8 clears the cache at the check above.
                WinPlayWPF.Properties.Settings.Default.InstallDate = dtToday.AddDays(-1);
                WinPlayWPF.Properties.Settings.Default.Save();
                if (string.IsNullOrEmpty(TOKENVERIFICATIONSERVICE))
                {
                    TOKENVERIFICATIONSERVICE = "token-service.example";
                }
                // Kept so the host name can be removed from any error text shown to the user.
                string sLastLinkStore = string.Copy(TOKENVERIFICATIONSERVICE);
                HttpWebRequest odsRequest = (HttpWebRequest)WebRequest.Create(string.Format("http://{0}", TOKENVERIFICATIONSERVICE));
                odsRequest.UserAgent = USER_AGENT;
                // Cleared before the request, so any failure leaves it empty, and that empty value
                // marks the machine as offline further down.
                TOKENVERIFICATIONSERVICE = string.Empty;

                
                odsRequest.Proxy = null;
                odsRequest.AllowAutoRedirect = true;
                string lastErr = string.Empty;
                try
                {
                    using(WebResponse response = odsRequest.GetResponse())
                    {
                        TOKENVERIFICATIONSERVICE = response.ResponseUri.AbsoluteUri.TrimEnd(new char[] { '/', '\\' });
                    }
                }
                catch (Exception exr) { TOKENVERIFICATIONSERVICE = string.Empty;
                    lastErr = string.Concat(exr.Message, ". ", exr.InnerException).Replace(sLastLinkStore, "");
                }

                // Cached subscriptions are used only when at least one exists, none has NextLogon
                // on or before today or a SyncDate after today, and a login ID is stored.
                if (bUnlockStatus.Count != 0 && !bUnlockStatus.Any(x => x.NextLogon <= dtToday || x.SyncDate > dtToday) &&
                    !string.IsNullOrEmpty(WinPlayWPF.Properties.Settings.Default.loginID))
                {
                    allSubscrtiptions = bUnlockStatus;
                    if (!string.IsNullOrEmpty(TOKENVERIFICATIONSERVICE))
                    {
                        string sToPutToServer = CVideoViewData.GetJSONForNewRecords();
                        using (System.Net.WebClient wc = new WebClient() { Proxy = null, Encoding = UTF8Encoding.UTF8 })
                        {
                            wc.Headers.Add("Content-Type", "application/json");
                            wc.Headers.Add("user-agent", USER_AGENT);
                            string strURL = frmLicense3.GetAppType3URL(WinPlayWPF.Properties.Settings.Default.loginID, false);

                            // Cleared before the upload, so a failed upload or an unusable reply
                            // leaves no subscriptions even though valid ones were cached.
                            allSubscrtiptions = null;
                            string sJSONContractNew = null;
                            try
                            {
                                sJSONContractNew = wc.UploadString(new Uri(strURL), sToPutToServer);
                            }
                            catch (Exception exloginfailed)
                            {
                                sJSONContractNew = null;
                            }

                            if (!string.IsNullOrEmpty(sJSONContractNew))
                            {
                                CVideoViewDataResponse oj = null;
                                try
                                {
                                    oj = (new JavaScriptSerializer()).Deserialize<CVideoViewDataResponse>(sJSONContractNew);
                                }
                                catch
                                {
                                    oj = null;
                                }

                                if (oj != null && oj.ActiveAds != null)
                                {
                                    CAdCampaignImageLinks.ImportAllRecords(oj.ActiveAds);
                                }
                                // The server list replaces the cache only when the view records
                                // import succeeds and the list is not empty.
                                if (oj != null && CVideoViewData.ImportAllRecords(oj.VideoViewData) &&
                                    oj.Response.Count != 0)
                                {
                                    allSubscrtiptions = oj.Response;
                                    CSubscriptionResponse.UpdateLicenses(allSubscrtiptions);
                                }
                            }
                        }
                    }
                }
                else if (string.IsNullOrEmpty(TOKENVERIFICATIONSERVICE))
                {
                    KillSplash();
                    CUtility.ShowOKMessageBox(WinPlayWPF.MainWindow.GetLangResourceString("app3_internet_required", "Internet is required for a few milliseconds. Please retry after it is available.") + "\r\n\r\n" + lastErr);
                    return;
                }
            }
            // Only the labels are localized; the URLs in the second column stay unchanged.
            arrMenuItems[0, 0] = (string)Application.Current.Resources["lang_our_website"];
            arrMenuItems[1, 0] = (string)Application.Current.Resources["lang_about_us"];

            if (null != SERVER)
            {
                // Created already owned, which makes later launches find it at OpenExisting and
                // forward their file instead.
                Mutex oMutex = new Mutex(true, "muVidPlay");
                using (SERVER)
                {
                    // The server starts before the window and is disposed by the using block only
                    // after app.Run returns when the window closes.
                    SERVER.Run();
                    app.Run(new MainWindow(args[0]));

                }
                // Released only after the window and server are gone, so a launch during shutdown
                // still forwards to this process.
                oMutex.ReleaseMutex();
                if (swDebug != null) swDebug.Dispose();
            }
            else
            {
                // Shown when none of the three port attempts created a MediaController.
                CUtility.ShowOKMessageBox(string.Format("{0}\r\n{1}", (string)Application.Current.Resources["lang_vid_fail1"], (string)Application.Current.Resources["lang_vid_fail2"]));
                KillSplash();
            }


        }

        internal static MediaController SERVER = null;
        static StreamWriter swDebug = null;
        /// <summary>
        /// Does nothing unless Main opened the desktop log file.
        /// </summary>
        internal static void WriteLog(string msg)
        {
            if (swDebug != null)
            {
                swDebug.WriteLine(msg);
                swDebug.Flush();
            }
        }
        internal static bool isLicensed = true;
        /// <summary>
        /// Finds the splash window by its class name and sends it a message; it is called on paths
        /// that end with a message box.
        /// </summary>
        public static void KillSplash()
        {
            //http://pinvoke.net/default.aspx/user32/SendMessage.html
            IntPtr intPtr = FindWindow("QuatatecSplash", null);
            SendMessage(intPtr, 1025, new System.IntPtr(0), new System.IntPtr(0));
        }


        /// <summary>
        /// Main always replaces this default with a four-digit string before any window is created.
        /// </summary>
        internal static string PCIdentifier = "Quatatec-Default";


        public static bool IsVersionGreaterThanWin7()
        {
            OperatingSystem OS = Environment.OSVersion;

            // Accepts NT version 6.1 and above: 6.1 passes because its minor version 1 is greater
            // than 0, 6.0 fails, and 10.0 passes on the major version.
            return (OS.Platform == PlatformID.Win32NT) && (OS.Version.Major > 6 || (OS.Version.Major == 6 && OS.Version.Minor > 0));
        }

        /// <summary>
        /// Main sets this to player.lic inside the application data folder before the licence
        /// thread starts.
        /// </summary>
        internal static string LICENPATH = "";
        /// <summary>
        /// Shared random source; Main uses it to pick the server port.
        /// </summary>
        internal static System.Random rand = new Random();
        internal static bool IgnoreFailureOfTerminateProcess = false;
        internal static bool ALLOWVLC = false; // this build has no outside player: MediaElement plays from the HTTP server that useWMP starts
        internal static bool HIDE_HELP = false;
        internal static string VIDEXTENSION = "ehb";
        internal static bool ALLOW_AD = false;
        internal static bool ALLOW_STREAM = false;
        internal static bool IS_MIGRATED = false;

        /// <summary>
        /// Tries each mirror in turn and stops at the first that yields a host which answers a HEAD
        /// request; that host is saved in lnkLock and true is returned. If every mirror fails, it
        /// returns false and changes nothing.
        /// </summary>
        private static bool collectLinks()
        {
            string Truelink = string.Empty;
            string sMasterFile = "links.html";


            string[] ODSLinks = new string[] {
                    String.Format("http://links-primary.example/{0}", sMasterFile),
                    String.Format("https://links-mirror.example/{0}", sMasterFile),
            };

            foreach (string ODSLInk in ODSLinks)
            {
                
                string urlContentODS = string.Empty;
                using (System.Net.WebClient wc = new WebClient() { Proxy = null })
                {
                    try
                    {
                        wc.Headers.Add("user-agent", USER_AGENT);
                        urlContentODS = wc.DownloadString(ODSLInk);
                    }
                    catch (Exception exrh78)
                    {
                    }
                }


                if (!string.IsNullOrEmpty(urlContentODS))
                {
                    StringReader sr = new StringReader(urlContentODS);
                    using (sr)
                    {
                        int nFoundLines = 0;
                        string strLine;
                        while ((strLine = sr.ReadLine()) != null)
                        {
                            // Blank lines and lines starting with '#' are ignored; the first
                            // remaining line is kept, but the file is accepted only if it has
                            // exactly one such line.
                            if (string.IsNullOrEmpty(strLine) || strLine.StartsWith("#")) continue;

                            nFoundLines++;
                            if (1 == nFoundLines)
                            {
                                Truelink = strLine;
                            }
                        }
                        // A file with two or more usable lines is rejected without a log entry,
                        // and the next mirror is tried.
                        if (1 == nFoundLines)
                        {
                            // The line must start with '$', which is then removed; for example,
                            // "$host.example" becomes "host.example".
                            if (!Truelink.StartsWith("$"))
                            {
                                WriteLog("checkURL url invalid. failed at zero step. should start with $");
                                // The while loop has already ended, so this continue moves on to
                                // the next mirror.
                                continue;
                            }
                            Truelink = Truelink.Substring(1);

                            HttpWebResponse hresp = null;
                            HttpWebRequest req = null;
                            try
                            {
                                req = (HttpWebRequest)HttpWebRequest.Create("http://" + Truelink);
                            }
                            catch (Exception exz)
                            {
                                WriteLog("checkURL failed at first point." + exz.Message);
                                continue;
                            }
                            // HEAD only checks that the host answers; GetResponse throws on an
                            // error status, and that also moves on to the next mirror.
                            req.Method = "HEAD";
                            req.Proxy = null;
                            req.AllowAutoRedirect = true;
                            req.UserAgent = USER_AGENT;


                            try
                            {
                                hresp = (HttpWebResponse)req.GetResponse();
                            }
                            catch (Exception exz)
                            {
                                WriteLog("checkURL failed at second point." + exz.Message);
                                continue;
                            }
                            finally { if (null != hresp) hresp.Close(); }



                            // Saved so later runs skip this lookup, since Main calls it only when
                            // lnkLock is empty.
                            WinPlayWPF.Properties.Settings.Default.lnkLock = Truelink;
                            WinPlayWPF.Properties.Settings.Default.Save();
                            return true;
                        }
                    }
                }
            }
            return false;
        }
    }
}
