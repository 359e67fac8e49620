/*
 * Shows a message with buttons to pick a license file, accept or cancel; after the dialog ends the
 * caller reads LicenseFilePath, which holds the chosen path or null.
 */
using System.Windows;
using Microsoft.Win32;
using System.Windows.Controls;

namespace WinPlayWPF
{
    /// <summary>
    /// Interaction logic for frmLicense.xaml
    /// </summary>
    public partial class frmLicense : SuperWindow
    {
        public frmLicense(string strMessage, bool showOK)
        {
            InitializeComponent();
            txtPleaseWait.Text = strMessage;
            // The copy, have-license and OK buttons are shown or collapsed together by showOK.
            btnCopyClipboard.Visibility = btnHaveLicense.Visibility = btnOK.Visibility = (showOK) ? Visibility.Visible : Visibility.Collapsed;
        }

        private void btnCancel_Clicked(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }

        private void btnOK_Clicked(object sender, RoutedEventArgs e)
        {
            // OK ends the dialog with true but with no license path.
            LicenseFilePath = null;
            DialogResult = true;
        }

        private void btnApplyLicense_Clicked(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlgPhoto = new OpenFileDialog();
            // Only a single existing .snkx file can be picked.
            dlgPhoto.Filter = "License Files (*.snkx)|*.snkx";
            dlgPhoto.CheckPathExists = true;
            dlgPhoto.CheckFileExists = true;
            dlgPhoto.Multiselect = false;
            dlgPhoto.Title = "Open File";

            bool? success = dlgPhoto.ShowDialog(this);

            // A cancelled or closed picker clears the path and leaves this dialog open.
            if (success ?? false)
            {
                LicenseFilePath = dlgPhoto.FileName;
                DialogResult = true;
            }
            else LicenseFilePath = null;
        }
    }
}
