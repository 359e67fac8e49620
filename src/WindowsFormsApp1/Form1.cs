/*
 * Lets the user open or drop one video file, looks for a key ID in its first 1000 bytes, and
 * unlocks playback through a license stored in the current user's registry before launching an
 * external player and closing the form. KeyLoad drives everything: with no key ID it plays
 * directly, and with a stored license it checks expiry and clock drift, rewrites the last-played
 * time and plays. Otherwise it gets a license from a key file beside the video or from a license
 * server, stores it and calls itself again. Registry records are AES-encrypted with a password
 * built from the machine UUID. The login fields appear only when authentication fails, and
 * SousinButton_Click then re-enters KeyLoad with the typed credentials.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using System.Net;
using System.Management;
namespace WindowsFormsApp1
{
    public partial class Form1 : Form
    {
        public Control owner2;
        /// <summary>
        /// Path of the file opened or dropped last; SousinButton_Click passes it back into KeyLoad,
        /// so it must be set before the login fields are shown.
        /// </summary>
        public string nowPlayFilePath_Filename;
        /// <summary>
        /// One Process object, configured and started by StartPlayer.
        /// </summary>
        public Process player = new System.Diagnostics.Process();
        public bool playerStarted = false;
        /// <summary>
        /// Read right after Start, so it holds whatever main window handle exists at that moment,
        /// or zero if there is none yet; it is only logged.
        /// </summary>
        public long playerHandleID = 0;
        IntPtr nextHandle = IntPtr.Zero;
        public static int GWL_STYLE = -16;
        /// <summary>
        /// While true, the first failed authentication just reveals the login fields without a
        /// failure message; the failure branches set it to false.
        /// </summary>
        public bool firstAuth = true;
        /// <summary>
        /// Registry key under HKEY_CURRENT_USER; each license is one string value, named by the kid
        /// encrypted with the machine string.
        /// </summary>
        public string regPath = @"Software\garrelix-player\lic";
        public Form1()
        {

            InitializeComponent();
            Application.EnableVisualStyles();
            this.DoubleBuffered = true;

            // Masks the typed password, which is read directly by KeyLoad's key-file branch.
            this.textBox_password.PasswordChar = '*';
            // Needed so the DragEnter and DragDrop handlers wired in the designer receive drops.
            this.fileDropBox.AllowDrop = true;
        }

        private void Button1_Click_1(object sender, EventArgs e)
        {
            SetLocalMedia();
        }
        //動画ファイルを指定する関数
        private void SetLocalMedia()
        {
            //OpenFileDialogクラスのインスタンスを作成
            OpenFileDialog ofd = new OpenFileDialog();

            //[ファイルの種類]ボックスに表示される選択肢を指定する
            ofd.Filter = "MP4ファイル(*.MP4;*.MP4D)|*.mp4;*.mp4d|すべてのファイル(*.*)|*.*";
            //[ファイルの種類]ボックスの選択肢を指定する
            ofd.FilterIndex = 1;
            //ダイアログボックスのタイトルを指定する
            ofd.Title = "開くファイルを選択してください";
            //ダイアログボックスを閉じる前に現在のディレクトリを復元する
            ofd.RestoreDirectory = true;
            //存在しないファイルの名前が指定されたとき警告を表示する
            //デフォルトでTrueなので指定する必要はない
            ofd.CheckFileExists = true;
            //存在しないパスが指定されたとき警告を表示する
            //デフォルトでTrueなので指定する必要はない
            ofd.CheckPathExists = true;

            //ダイアログを表示する
            if (ofd.ShowDialog() == DialogResult.OK)
            {
                //OKボタンがクリックされたとき
                //選択されたファイル名を表示する
                Console.WriteLine(ofd.FileName);
                Console.WriteLine(ofd.SafeFileName);
                this.nowPlayFilePath_Filename = ofd.FileName;
                // The first attempt passes empty credentials; typed ones arrive only through
                // SousinButton_Click.
                this.KeyLoad(this.nowPlayFilePath_Filename, "", "");
            }
        }

        //キーファイルを読み込む関数。
        private void KeyLoad(string filepathFilename, string userId, string userPassword)
        {

            //PCの固有値の取得処理
            string UUid = string.Empty;
            string UUidConvert = "";
            // Asks WMI for the machine UUID so that stored licenses only decrypt on this PC.
            ManagementClass mc = new ManagementClass("Win32_ComputerSystemProduct");
            ManagementObjectCollection moc = mc.GetInstances();
            foreach (ManagementObject mo in moc)
            {
                // Only the first instance's UUID is used; later instances are skipped because UUid
                // is no longer empty.
                if (UUid == "")
                {
                    UUid = mo.Properties["UUID"].Value.ToString();
                    string[] UUidSplitTemp = UUid.Split('-');
                    // Rejoins the five hyphen groups as third, fourth, second, fifth, first, with
                    // no hyphens; "A-B-C-D-E" gives "CDBEA". This string is the AES password for
                    // every registry record.
                    UUidConvert = UUidSplitTemp[2] + UUidSplitTemp[3] + UUidSplitTemp[1] + UUidSplitTemp[4] + UUidSplitTemp[0];
                }
            }
            Console.WriteLine("UUID:" + UUid);


            //kid取得の処理
            FileStream fs = new FileStream(filepathFilename, FileMode.Open, FileAccess.Read);
            // The length is only logged; the read below does not depend on it.
            int len = (int)fs.Length;
            Console.WriteLine("fileSize:" + len.ToString());
            // Only the first 1000 bytes are read, so the key ID must lie in this header; a shorter
            // file leaves the rest of the buffer as zeros.
            byte[] bs = new byte[1000];
            fs.Seek(0, SeekOrigin.Begin);
            fs.Read(bs, 0, bs.Length);
            fs.Close();
            string kidHikaku = "";
            // Uppercase hex with two characters per byte, so 1000 bytes give 2000 characters to
            // search.
            for (int i = 0; i < bs.Length; i++)
            {
                kidHikaku = kidHikaku + string.Format("{0:X2}", bs[i]);

            }
            Console.WriteLine("ファイルの中身:" + kidHikaku);

            bool kidFlag = false;
            string kid = "";
            // The kid is the 32 hex characters (16 bytes) that follow the first occurrence of this
            // fixed marker.
            if (kidHikaku.Contains("63656E630001000000000028736368690000002074656E630000000000000108"))
            {
                Console.WriteLine("見つかりました");
                string[] kidPlus = { "63656E630001000000000028736368690000002074656E630000000000000108" };
                string[] kidSplit = kidHikaku.Split(kidPlus, StringSplitOptions.None);
                kid = kidSplit[1].Substring(0, 32);
                kidFlag = true;
            }
            else
            {
                Console.WriteLine("見つかりませんでした");
            }
            Console.WriteLine("kid:" + kid);

            //kidない動画だとキーとる処理走らないようにする
            if (kidFlag)
            {
                // The registry value name is the kid encrypted with the machine string, so the
                // same video gives a different name on another PC.
                string kaizouKey = AesEnc(kid, UUidConvert);


                // RegLoad returns "no" when either the registry key or the value is missing, which
                // selects the acquisition branch.
                string rkCheck = RegLoad(kaizouKey);
                if (rkCheck != "no")
                {
                    Console.WriteLine("キーファイルが存在します");
                    //レジストリキーから時刻とaesキーを取り出してaesキーから中身をとりプレイ
                    string loadedCenc = rkCheck;
                    string aeskeyHensu = UUidConvert;
                    string decenc = this.AesDec(loadedCenc, aeskeyHensu);
                    // The decrypted record is "expiry;content key;last played", so index 0 is the
                    // expiry, 1 is the key and 2 is the last play time.
                    string[] decencSplit = decenc.Split(';');//1ライセンス期限 2aeskey 3最終再生時刻

                    DateTime nowTime = System.DateTime.Now;
                    // Both times are parsed with the current culture, the same culture
                    // DateTime.ToString used when the record was written.
                    DateTime licTime = System.DateTime.Parse(decencSplit[0]);
                    DateTime playLastTime = System.DateTime.Parse(decencSplit[2]);
                    TimeSpan ts = nowTime - playLastTime;

                    Console.WriteLine("nowTime_playLastTime:" + ts.ToString());
                    // An expired license is deleted, so the next attempt for this file goes
                    // through acquisition again.
                    if (nowTime > licTime)
                    {
                        Console.WriteLine("日付け");
                        MessageBox.Show("再生期限が過ぎました。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        this.RegDel(kaizouKey);
                    }
                    else if (nowTime < playLastTime.AddMinutes(-3))
                    {
                        // Reached when the clock is more than three minutes before the last
                        // recorded play, e.g. last play 10:00 and now 9:56; playback is refused
                        // and the record is kept.
                        MessageBox.Show("日時設定にズレがあるかも知れません。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        TimeSpan oneMinTime = new TimeSpan(0, 1, 0);
                        // tenSecTime holds five seconds. More than one minute since the last play
                        // shows the expiry notice, and under five seconds shows the
                        // license-received notice. A gap of 30 seconds shows neither and plays at
                        // once.
                        TimeSpan tenSecTime = new TimeSpan(0, 0, 5);//ここをめやすに再生期限の時間表示を決める
                        if (ts > oneMinTime)
                        {
                            MessageBox.Show("再生期限は" + licTime.ToString() + "です。" + Environment.NewLine + Environment.NewLine + "[OK]を押すと再生が始まります。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        // True right after acquisition, because the acquisition paths store "now"
                        // as the last play time and call KeyLoad again immediately.
                        if (ts < tenSecTime)
                        {
                            MessageBox.Show("ライセンスキーを受け取りました。" + Environment.NewLine + Environment.NewLine + "再生期限は" + licTime.ToString() + "です。" + Environment.NewLine + Environment.NewLine + "[OK]を押すと再生が始まります。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        string entireKey = decencSplit[1];
                        Console.WriteLine(licTime);
                        // Same expiry and key, with the current time as the new last play time;
                        // the clock-drift check compares against this value next time.
                        string newkeyplaytime = decencSplit[0] + ";" + decencSplit[1] + ";" + nowTime.ToString();
                        string aaa = this.AesEnc(newkeyplaytime, UUidConvert);

                        Encoding enc = Encoding.GetEncoding("Shift_JIS");



                        // Newlines are stripped before storing; AesDec also strips them on read.
                        this.RegSet(kaizouKey, (aaa.Replace(System.Environment.NewLine, "")));

                        // StartPlayer also closes this form.
                        this.StartPlayer(filepathFilename, entireKey);
                    }

                }
                else
                {
                    Console.WriteLine("キーファイルが存在しません");
                    // AES password shared by the server request and the server's response payload.
                    string initKey = @"YOUR_INIT_KEY";
                    Console.WriteLine("kid:" + kid);
                    // A kid whose first eight hex characters are all "0" selects the offline
                    // key-file path; any other kid goes to the server.
                    string kidLeftSub = kid.Substring(0, 8);

                    //確認ロジック
                    if (kidLeftSub == "00000000")
                    {
                        System.IO.FileStream fs2 = new System.IO.FileStream(filepathFilename, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read);

                        System.Security.Cryptography.MD5CryptoServiceProvider md5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
                        // The MD5 of the first 2000 bytes, zero-padded if the file is shorter, as
                        // lowercase hex, identifies this file's header.
                        byte[] bs2 = new byte[2000];
                        fs2.Seek(0, System.IO.SeekOrigin.Begin);
                        fs2.Read(bs2, 0, bs2.Length);

                        fs2.Close();

                        byte[] tempHash = md5.ComputeHash(bs2);

                        System.Text.StringBuilder tempSb = new System.Text.StringBuilder();

                        foreach (byte b in tempHash)
                        {
                            tempSb.Append(b.ToString("x2"));
                        }
                        string fileHash = tempSb.ToString();
                        Console.WriteLine("ファイルのハッシュ値：" + fileHash);

                        //keyhash取得
                        string keyHash = this.AesEnc(kid, fileHash);


                        string[] filenameSplit = filepathFilename.Split('\\', '/');
                        string filename = filenameSplit[filenameSplit.Length - 1];
                        // Swaps the file name for the key file name, e.g. "C:\v\a.mp4" becomes
                        // "C:\v\<keyHash>.key".
                        string keyfilepath = filepathFilename.Replace(filename, keyHash + ".key");
                        Console.WriteLine(keyfilepath);
                        //keyファイルが存在するかのチェック
                        if (System.IO.File.Exists(keyfilepath))
                        {
                        }
                        else
                        {
                            // Returns without showing the login fields, since credentials cannot
                            // help without the key file.
                            MessageBox.Show("キーファイルが存在しません。" + "\r\n" + "再生する動画ファイルと同じ位置にキーファイルが必要です。" + "\r\n" + "キーはランダムな文字列とkeyという拡張子で構成されています。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }
                        StreamReader sr = new StreamReader(@keyfilepath);

                        // The key file's password is the uppercase hex MD5 of the user ID and
                        // password, joined with fixed strings around them.
                        string md5Source = textBox_userId.Text + "pelviren" + textBox_password.Text + "garrelix";
                        byte[] md5Encode = System.Text.Encoding.UTF8.GetBytes(md5Source);
                        //.NET Frameworkで利用できるMD5のライブラリを利用する
                        System.Security.Cryptography.MD5CryptoServiceProvider cMd5 = new System.Security.Cryptography.MD5CryptoServiceProvider();
                        //MD5のハッシュを作成する
                        byte[] md5Result = cMd5.ComputeHash(md5Encode);
                        //StringBuilderを利用してbyte型配列から 16進数の文字列に変換
                        System.Text.StringBuilder cMd5Result2 = new System.Text.StringBuilder();
                        for (int f = 0; f < md5Result.Length; f++)
                        {
                            cMd5Result2.AppendFormat("{0:X2}", md5Result[f]);
                        }
                        string Read1 = sr.ReadToEnd();
                        string hashPass = cMd5Result2.ToString();
                        DateTime nowTime = System.DateTime.Now;
                        Console.WriteLine(nowTime.ToString());

                        // AesDec returns "ng" when decryption throws, such as a padding error from
                        // wrong credentials, and this shows the login form.
                        if (this.AesDec(Read1, hashPass) == "ng")
                        {
                            if (!firstAuth)
                            {
                                MessageBox.Show("正常に認証出来ませんでした。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            button1.Visible = false;
                            fileDropBox.Visible = false;
                            label_userId.Visible = true;
                            label_password.Visible = true;
                            textBox_userId.Visible = true;
                            textBox_password.Visible = true;
                            clearButton.Visible = true;
                            sousinButton.Visible = true;
                            firstAuth = false;
                        }
                        else
                        {
                            // The key file's plaintext plus ";" and the current time becomes the
                            // stored record, so the key file must hold "expiry;key" for the
                            // three-field split above.
                            string saveKey = this.AesEnc(this.AesDec(Read1, hashPass) + ";" + nowTime.ToString(), UUidConvert);
                            this.RegSet(kaizouKey, (saveKey.Replace(System.Environment.NewLine, "")));
                            // Re-entering now finds the registry value and takes the
                            // stored-license path.
                            this.KeyLoad(filepathFilename, "", "");
                        }
                    }
                    else
                    {
                        //以下はサーバーから拾って表示させるから。
                        DateTime nowTime = System.DateTime.Now;
                        // The request is "user;password;kid;time", encrypted with initKey and sent
                        // as hex in the query string.
                        string plainStr = userId + ";" + userPassword + ";" + kid + ";" + nowTime.ToString();
                        string keyReq = this.AesEnc(plainStr, initKey);

                        Console.WriteLine("test1:" + keyReq);
                        // If the request throws, this default is kept; it contains ";" but its
                        // first field is not "ok", so it falls to the failure branch.
                        string respoce = "ng;00";
                        try
                        {
                            WebClient wc = new WebClient();
                            System.IO.Stream st = wc.OpenRead("https://license-server.example/cenc/join.asp?data=" + keyReq);
                            StreamReader sr = new StreamReader(st);
                            respoce = sr.ReadToEnd();
                        }
                        catch
                        {
                            Console.WriteLine("decNG");
                        }
                        Console.WriteLine("test2:" + respoce);
                        // The server reports a clock mismatch; nothing is stored.
                        if (respoce == "ng;playertime")
                        {
                            MessageBox.Show("日時設定にズレがあるかも知れません。" + "\r\n" + "日時設定を見直して再生して下さい。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        else if (!respoce.Contains(";"))
                        {

                            // A reply without ";" shows the login fields with no failure message
                            // and leaves firstAuth unchanged.
                            button1.Visible = false;
                            fileDropBox.Visible = false;
                            label_userId.Visible = true;
                            label_password.Visible = true;
                            textBox_userId.Visible = true;
                            textBox_password.Visible = true;
                            clearButton.Visible = true;
                            sousinButton.Visible = true;
                        }
                        else//うまいこといったとき
                        {
                            string[] responceSpliyed = respoce.Split(';');
                            // On "ok;<hex>", the payload is stored as-is and later split into
                            // three fields, so it must already be "expiry;key;last played".
                            if (responceSpliyed[0] == "ok")
                            {
                                string cenc = AesDec(responceSpliyed[1], initKey);
                                string saveKey = this.AesEnc(cenc, UUidConvert);
                                this.RegSet(kaizouKey, (saveKey.Replace(System.Environment.NewLine, "")));
                                this.KeyLoad(filepathFilename, "", "");
                            }
                            else
                            {
                                if (!firstAuth)
                                {
                                    MessageBox.Show("正常に認証出来ませんでした。", "ライセンス管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                                }
                                button1.Visible = false;
                                fileDropBox.Visible = false;
                                label_userId.Visible = true;
                                label_password.Visible = true;
                                textBox_userId.Visible = true;
                                textBox_password.Visible = true;
                                clearButton.Visible = true;
                                sousinButton.Visible = true;
                                firstAuth = false;
                            }
                        }
                    }
                }


            }
            else
            {
                // A file with no kid plays with no decryption key.
                this.StartPlayer(filepathFilename, "");
            }


        }


        private void StartPlayer(string filepath, string aesKey)
        {
            // Stored keys can carry newlines, which would break the command line.
            aesKey = aesKey.Replace(System.Environment.NewLine, "");

            this.player.StartInfo.FileName = @"core\mpv.exe";
            if (aesKey != "")
            {
                // The key goes to the player as a demuxer option; the path is quoted so spaces
                // survive.
                this.player.StartInfo.Arguments = "--demuxer-lavf-o=decryption_key=" + aesKey + " \"" + filepath + "\"";
            }
            else
            {
                this.player.StartInfo.Arguments = "\"" + filepath + "\"";
            }
            this.player.StartInfo.CreateNoWindow = true;//CreateNoWindowプロパティにtrueを設定してコンソール・ウィンドウを開かない
            this.player.StartInfo.RedirectStandardOutput = true; // 標準出力のリダイレクション
            this.player.StartInfo.UseShellExecute = false;        // シェル機能を使用しない
            this.player.EnableRaisingEvents = true;       // プロセスのイベントを有効にする
            this.player.OutputDataReceived += (o, e) => Debug.WriteLine(e.Data ?? "NULL", "ffplay");
            this.player.ErrorDataReceived += (o, e) => Debug.WriteLine(e.Data ?? "NULL", "ffplay");
            this.player.Exited += (o, e) => Debug.WriteLine("Exited", "ffplay");
            this.player.Start();
            this.playerStarted = true;
            this.playerHandleID = this.player.MainWindowHandle.ToInt64();
            Console.WriteLine("ffplayHandleID:" + this.playerHandleID.ToString());



            this.nextHandle = this.player.MainWindowHandle;
            // Closing the form passed to Application.Run ends the message loop; the player runs as
            // a separate process.
            this.Close();

        }

        protected override void WndProc(ref Message msg)
        {
            base.WndProc(ref msg);




        }

        private void ClearButton_Click(object sender, EventArgs e)
        {
            this.textBox_userId.Text = "";
            this.textBox_password.Text = "";
        }

        private void SousinButton_Click(object sender, EventArgs e)
        {
            // Retries the same file with typed credentials; the server branch uses the parameters,
            // while the key-file branch reads the text boxes directly.
            this.KeyLoad(this.nowPlayFilePath_Filename, this.textBox_userId.Text, this.textBox_password.Text);
        }


        /// <summary>
        /// The key and IV come from Rfc2898DeriveBytes with the password as both password and UTF-8
        /// salt, so one password always gives the same key and IV. The library rejects salts under
        /// eight bytes, so shorter passwords throw.
        /// </summary>
        private string AesEnc(string c_data2, string password2)
        {
            //Rijndaelインスタンス生成

            string result = "";
            System.Security.Cryptography.RijndaelManaged myRijndael = new System.Security.Cryptography.RijndaelManaged();
            System.Security.Cryptography.Rfc2898DeriveBytes deriveBytes = new System.Security.Cryptography.Rfc2898DeriveBytes(password2, System.Text.Encoding.UTF8.GetBytes(password2));
            byte[] data = System.Text.Encoding.UTF8.GetBytes(c_data2);

            myRijndael.Padding = System.Security.Cryptography.PaddingMode.PKCS7;
            myRijndael.Mode = System.Security.Cryptography.CipherMode.CBC;
            myRijndael.BlockSize = 128;
            myRijndael.KeySize = 256;
            // Key bytes are drawn before IV bytes; AesDec draws in the same order, so the two
            // derive matching key and IV.
            myRijndael.Key = deriveBytes.GetBytes(myRijndael.KeySize / 8);
            myRijndael.IV = deriveBytes.GetBytes(myRijndael.BlockSize / 8);

            // 暗号化
            using (System.Security.Cryptography.ICryptoTransform encryptor = myRijndael.CreateEncryptor())
            using (MemoryStream memoryStream = new MemoryStream())
            using (System.Security.Cryptography.CryptoStream cryptoStream = new System.Security.Cryptography.CryptoStream(memoryStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Write))
            {
                // 暗号化処理の実行
                cryptoStream.Write(data, 0, data.Length);
                cryptoStream.Flush();
                cryptoStream.Close();

                // 暗号化結果取得
                byte[] encryptedData = memoryStream.ToArray();
                StringBuilder stringBuilder = new StringBuilder(encryptedData.Length * 2);
                foreach (byte b in encryptedData)
                {
                    // Pads single-digit bytes, so each byte is two lowercase hex digits; 0x0A
                    // becomes "0a".
                    if (b < 16) stringBuilder.Append('0');
                    stringBuilder.Append(Convert.ToString(b, 16));
                }

                // 16進表記に変換
                result = stringBuilder.ToString();
            }

            return result;
        }

        /// <summary>
        /// A hex pair that is not valid hex becomes byte 0, and a trailing odd character is
        /// ignored; "ng" means failure and any other value is the plaintext.
        /// </summary>
        private string AesDec(string c_data2, string password2)
        {
            c_data2 = c_data2.Replace(System.Environment.NewLine, "");
            List<byte> myList = new List<byte>();
            try
            {
                int length = c_data2.Length;
                // Stopping at length - 1 keeps Substring(i, 2) in range for odd-length input.
                for (int i = 0; i < length - 1; i += 2)
                {
                    string s = c_data2.Substring(i, 2);
                    if (System.Text.RegularExpressions.Regex.IsMatch(s, "^[0-9a-fA-F]{2}$"))
                    {
                        myList.Add(Convert.ToByte(s, 16));
                    }
                    else
                    {
                        myList.Add(Convert.ToByte("00", 16));
                    }

                }
                Console.WriteLine("decOK");
            }
            catch
            {
                Console.WriteLine("decNG");
            }
            string returnString = "";
            try
            {

                System.Security.Cryptography.RijndaelManaged myRijndael = new System.Security.Cryptography.RijndaelManaged();
                System.Security.Cryptography.Rfc2898DeriveBytes deriveBytes = new System.Security.Cryptography.Rfc2898DeriveBytes(password2, System.Text.Encoding.UTF8.GetBytes(password2));
                myRijndael.Padding = System.Security.Cryptography.PaddingMode.PKCS7;
                myRijndael.Mode = System.Security.Cryptography.CipherMode.CBC;
                myRijndael.KeySize = 256;
                myRijndael.Key = deriveBytes.GetBytes(myRijndael.KeySize / 8);
                myRijndael.BlockSize = 128;
                myRijndael.IV = deriveBytes.GetBytes(myRijndael.BlockSize / 8);

                byte[] encryptedData = myList.ToArray();

                using (System.Security.Cryptography.ICryptoTransform decryptor = myRijndael.CreateDecryptor())
                using (MemoryStream memoryStream = new MemoryStream())
                using (System.Security.Cryptography.CryptoStream cryptoStream = new System.Security.Cryptography.CryptoStream(memoryStream, decryptor, System.Security.Cryptography.CryptoStreamMode.Write))
                {
                    // 復号処理の実行
                    cryptoStream.Write(encryptedData, 0, encryptedData.Length);
                    cryptoStream.Flush();
                    cryptoStream.Close();

                    // 復号結果取得
                    byte[] decryptedData = memoryStream.ToArray();
                    returnString = System.Text.Encoding.UTF8.GetString(decryptedData, 0, decryptedData.Length);
                }

            }
            catch
            {
                // Any exception while decrypting, including a padding error from a wrong password,
                // becomes this sentinel that callers test for.
                returnString = "ng";
            }

            return returnString;
        }

        private void RegSet(string licName, string licData)
        {
            //フォルダ作って中にファイル作って書いて閉じて
            RegistryKey rk = Registry.CurrentUser.CreateSubKey(regPath);
            // CreateSubKey opens or creates the key path, and SetValue overwrites any value of the
            // same name.
            rk.SetValue(licName, licData);
            rk.Close();

        }

        private string RegLoad(string licName)
        {
            RegistryKey rk = Registry.CurrentUser.OpenSubKey(regPath, false);
            if (rk == null)
            {
                return "no";
            }
            else
            {
                // The default "no" makes a missing value look like a missing key to callers.
                string val = (string)rk.GetValue(licName, "no");
                rk.Close();
                return val;
            }
        }

        private void RegDel(string licName)
        {
            // Opened writable for deletion; it is only called after RegLoad found the value, so
            // the key exists.
            RegistryKey rk = Registry.CurrentUser.OpenSubKey(regPath, true);
            // false means no exception is thrown if the value is already gone.
            rk.DeleteValue(licName, false);
            rk.Close();
        }

        private void FileDragDrop(object sender, DragEventArgs e)
        {
            string[] files = (string[])e.Data.GetData(DataFormats.FileDrop);
            // Exactly one file is accepted; zero or several show a message.
            if (files.Length != 1)
            {
                MessageBox.Show("指定出来るファイル数は一つです。", "ファイル管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                string file_path_string = files[0];
                string file_path_extension = System.IO.Path.GetExtension(file_path_string);

                // Only a ".mp4" extension passes, in any letter case; the open dialog also allows
                // ".mp4d" and all files.
                if (!string.Equals(file_path_extension, ".mp4", StringComparison.OrdinalIgnoreCase))
                {
                    MessageBox.Show("指定出来るファイル数はMP4です。", "ファイル管理", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    Console.WriteLine("file_path_string");
                    Console.WriteLine(file_path_string);
                    this.nowPlayFilePath_Filename = file_path_string;
                    this.KeyLoad(file_path_string, "", "");
                }


            }


        }

        private void FileDragEnter(object sender, DragEventArgs e)
        {
            // Shows the copy cursor for any drag; file count and extension are checked only on
            // drop.
            e.Effect = DragDropEffects.Copy;//ここに青い+マーク的なのが出て Moveをかくと 白い丸に／
        }
    }
}
