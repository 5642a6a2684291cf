using System;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace JobManager
{
    /// <summary>
    /// The program's start: the licence check, then the machines, the tray icon and its menu.
    /// </summary>
    public static class App
    {
        private static NotifyIcon trayIcon;

        [STAThread]
        static void Main()
        {
            // The licence codes of this application are not in the code.
            if (!Protection.CheckLicences(0, 0, 0, 0, Properties.Resources.Generics_ApplicationName))
                MessageBox.Show(Properties.Resources.Generics_Error, Properties.Resources.Generics_ApplicationName);
            else
                Start();
        }

        /// <summary>
        /// Everything behind the licence check; returns when the application exits.
        /// </summary>
        public static void Start()
        {
            UtilityFunctions.ReadIniFile();
            UtilityFunctions.m_machinesManager = new MachinesManager();

            trayIcon = new NotifyIcon { Icon = Properties.Resources.TrayIcon, Text = Properties.Resources.Generics_ApplicationName, ContextMenuStrip = new ContextMenuStrip() };
            trayIcon.ContextMenuStrip.Items.Add(Properties.Resources.TrayIconMenu_MachiningInformation, null, ShowMachiningInformation);
            trayIcon.ContextMenuStrip.Items.Add(Properties.Resources.TrayIconMenu_Options, null, ShowOptions);
            trayIcon.ContextMenuStrip.Items.Add(Properties.Resources.TrayIconMenu_About, null, ShowAbout);
            trayIcon.ContextMenuStrip.Items.Add(Properties.Resources.TrayIconMenu_Exit, null, ExitApplication);
            trayIcon.Visible = true;

            if (UtilityFunctions.showMachInfoOnStartup)
                ShowMachiningInformation(null, null);
            Application.Run();
        }

        private static void ShowMachiningInformation(object sender, EventArgs e)
        {
            if (!UtilityFunctions.isCurrentMachiningDialogShown)
                new CurrentMachiningDialog().Show();
        }

        private static void ShowOptions(object sender, EventArgs e)
        {
            if (UtilityFunctions.isOptionsWindowAlreadyShown)
                return;
            try
            {
                ShowOptionsPage();
            }
            catch (Exception)
            {
                // OptionsPage is a WPF window, which cannot be created where WPF is missing (Mono).
                MessageBox.Show(Properties.Resources.Generics_CannotCreateOptionsPage, Properties.Resources.Generics_ApplicationName);
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void ShowOptionsPage()
        {
            OptionsPage optionsPage = new OptionsPage();
            optionsPage.ShowDialog();
            UtilityFunctions.cncDirectory = optionsPage.CNCFilesDirectory;
            UtilityFunctions.cncDestinationDirectory = optionsPage.CNCDestinationDirectory;
            UtilityFunctions.checkCncFolderTimer = optionsPage.CheckFolderTimer;
            UtilityFunctions.checkFolderTimeout = optionsPage.CheckFolderTimeout;
            UtilityFunctions.showMachInfoOnStartup = optionsPage.ShowMachInfoOnStartup;
            UtilityFunctions.exitApplicationChoice = optionsPage.ExitApplicationChoice;
            UtilityFunctions.isExitApplicationChoiceDefaultSet = optionsPage.isDefaultExitValue;
            UtilityFunctions.WriteIniFile(false);
        }

        /// <summary>
        /// The program's name and the licence that Protection read: the dongle where there is one,
        /// else the temporary licence with its days.
        /// </summary>
        private static void ShowAbout(object sender, EventArgs e)
        {
            string licence = Protection.DongleNumber != 0 ? string.Format(Properties.Resources.AboutWindow_DongleLicence, Protection.DongleNumber)
                : string.Format(Properties.Resources.AboutWindow_TemporaryLicence, Protection.LicenceDays);
            MessageBox.Show(Properties.Resources.Generics_ApplicationName + Environment.NewLine + licence, Properties.Resources.Generics_ApplicationName);
        }

        public static void ExitApplication(object sender, EventArgs e)
        {
            // Application.Exit closes the machining dialog, whose FormClosed may call back here.
            if (trayIcon == null)
                return;
            trayIcon.Dispose();
            trayIcon = null;
            UtilityFunctions.m_machinesManager.Destroy();
            Application.Exit();
        }
    }
}
