/*
 * Window base adding license path, product ID and token properties for dialogs.
 */
using System.Windows;

namespace WinPlayWPF
{
    public class SuperWindow : Window
    {
        public string LicenseFilePath { get; set; }
        public string ProductID { get; set; }
        public string Token { get; set; }
    }
}
