/*
 * Registers an installer class, which installer tooling finds through the RunInstaller attribute.
 * Install runs the base install and then creates the TaldenexGo folder tree under the roaming
 * application data folder of the account running the installer, including the history and session
 * folders the index helper scans. Uninstall runs the base uninstall and then passes the player
 * type constant to Helper to write a license file.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Install;
using System.IO;
using System.Windows.Forms;
using TaldenexGo_Libs;
using static TaldenexGo_Libs.Constants;

namespace Player
{
    [System.ComponentModel.RunInstaller(true)]
    public class TaldenexGoPlayerInstaller : System.Configuration.Install.Installer
    {
        private System.ComponentModel.IContainer components;

        public TaldenexGoPlayerInstaller()
        {
            InitializeComponent();
        }

        public override void Install(System.Collections.IDictionary mySavedState)
        {
            base.Install(mySavedState);

            // create folder in file system needed 
            var currentPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TaldenexGo");
            // Each folder is checked before it is created, so reinstalling over an existing tree
            // leaves the tree and its contents in place.
            if (!Directory.Exists(currentPath))
            {
                Directory.CreateDirectory(currentPath);
            }

            currentPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource");
            if (!Directory.Exists(currentPath))
            {
                Directory.CreateDirectory(currentPath);
            }

            currentPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\data");
            if (!Directory.Exists(currentPath))
            {
                Directory.CreateDirectory(currentPath);
            }

            currentPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\history");
            if (!Directory.Exists(currentPath))
            {
                Directory.CreateDirectory(currentPath);
            }

            currentPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"TaldenexGo\resource\session");
            if (!Directory.Exists(currentPath))
            {
                Directory.CreateDirectory(currentPath);
            }
        }

        public override void Uninstall(System.Collections.IDictionary savedState)
        {
            base.Uninstall(savedState);
            // This runs after base.Uninstall, so it happens only when the base step did not throw.
            Helper.WriteLicenseFile_WhenUnInstall(Player_Type);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
    }
}
