/*
 * Shows an information box with a single OK button, titled with the application's name.
 */
using System.Windows;

namespace WinPlayWPF
{
    static class CUtility
    {
        public static void ShowOKMessageBox(string msg)
        {
            MessageBox.Show(msg, App.APPNAME, MessageBoxButton.OK, MessageBoxImage.Information);
        }
    }
}
