/*
 * Runs the registered application manager after this installer finishes. After install, it passes
 * the quoted path of Setup.ini from the folder holding this assembly. After uninstall, it passes
 * no argument. Both handlers share RunAppManager. That method looks up the executable under the
 * registry App Paths entry and shows a message box when it is missing.
 */
using System.ComponentModel;
using System.Configuration.Install;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using System.Diagnostics;
using System.Reflection;
using System.IO;

namespace CustomInstaller
{
    /// <summary>
    /// RunInstaller(true) makes installer tools discover and run this class.
    /// </summary>
    [RunInstaller(true)]
    public class CustomInstaller : System.Configuration.Install.Installer
    {

        //Installer overrides Dispose to clean up the component list.
        public CustomInstaller()
        {
            // Handlers are attached in the constructor so they are in place before any install or
            // uninstall step fires.
            this.AfterUninstall += CustomInstaller_AfterUninstall;
            this.AfterInstall += CustomInstaller_AfterInstall;

            //This call is required by the Designer.
            InitializeComponent();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //Required by the Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Designer
        //It can be modified using the Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        private void CustomInstaller_AfterInstall(object sender, System.Configuration.Install.InstallEventArgs e)
        {
            // Setup.ini is resolved beside the executing assembly, not in the current working
            // directory.
            string setupIniPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Setup.ini");
            RunAppManager(setupIniPath);
        }

        private void CustomInstaller_AfterUninstall(object sender, System.Configuration.Install.InstallEventArgs e)
        {
            RunAppManager(null);
        }

        private void RunAppManager(string arg)
        {
            RegistryKey regKey = Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe");

            // The key's unnamed default value holds the executable path; a missing key or
            // non-string value leaves appPath null.
            string appPath = regKey != null ? regKey.GetValue("") as string : null;
            if (regKey != null) regKey.Close();
            if (appPath != null)
            {
                // A null argument means the uninstall case, so the manager starts bare.
                if (arg == null)
                {
                    Process.Start(appPath);
                }
                else
                {
                    // Quoting keeps a path with spaces, such as C:\Program Files\App\Setup.ini, as
                    // one argument.
                    Process.Start(appPath, string.Format("\"{0}\"", arg));
                }
            }
            else
            {
                Interaction.MsgBox("Could not find app manager", MsgBoxStyle.OkOnly, null);
            }
        }
    }
}
