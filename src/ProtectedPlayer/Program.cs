/*
 * Starts the protected player and picks its window from the command-line arguments. The static
 * fields url and userEmail are filled from those arguments before the chosen window is built.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace PLayer
{
    internal static class Program
    {
        public static string applicationName = "Classes";
        public static string version = Application.ProductVersion;
        public static string domain = "https://classes.example";
        public static string _cacheFolderPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ProtectedPlayer");
        public static string userEmail = "";
        public static string url;

        /// <summary>
        /// No argument: the site (InitScreen). "url contentType [email]": that video or PDF
        /// (IFramePlayer). A URL alone: the media player (Form1).
        /// </summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            if (args.Length == 0)
            {
                Application.Run(new InitScreen());
                return;
            }
            url = args[0];
            // The third argument is the email; any further arguments are ignored.
            if (args.Length > 2)
            {
                userEmail = args[2];
            }
            // One argument opens Form1. Two or more open IFramePlayer, with the second argument as
            // the content type. The cast gives both branches a common type.
            Application.Run(args.Length == 1 ? new Form1(url) : (Form)new IFramePlayer(url, args[1]));
        }
    }
}
