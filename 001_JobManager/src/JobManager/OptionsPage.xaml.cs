/*
 * Options dialog that loads the application-wide settings kept as static members of
 * UtilityFunctions into its controls when it is constructed. It exposes the edited values through
 * properties and does not write them back itself. Timer settings are kept in milliseconds and
 * shown as TimeSpan values. The OK button and any close of the window both set DialogResult to
 * true and clear the isOptionsWindowAlreadyShown flag that the constructor sets.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Forms;

namespace JobManager
{
    /// <summary>
    /// Interaction logic for OptionsPage.xaml
    /// </summary>
    public partial class OptionsPage : Window
    {
        public OptionsPage()
        {
            InitializeComponent();

            // This has to run before the exit choice is applied below. Setting SelectedIndex to 0
            // or 1 only selects an entry once the two combo items exist.
            InitializeGUIStrings();

            OptionsDialog_CNCFilesDirectory_textBox.Text = UtilityFunctions.cncDirectory;
            OptionsDialog_CNCDestinationfolder_textBox.Text = UtilityFunctions.cncDestinationDirectory;
            OptionsDialog_CheckFolderTimer_TimeSpanUpDown.Value = TimeSpan.FromMilliseconds(UtilityFunctions.checkCncFolderTimer);
            OptionsDialog_CheckFolderTimeout_TimeSpanUpDown.Value = TimeSpan.FromMilliseconds(UtilityFunctions.checkFolderTimeout);
            OptionsDialog_ShowMachInfoOnStartup.IsChecked = UtilityFunctions.showMachInfoOnStartup;
            // If the stored choice matches neither value, the combo keeps no selection (index -1),
            // and the ExitApplicationChoice getter then reports RunInBackground.
            if (UtilityFunctions.exitApplicationChoice == UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground)
                this.OptionsDialog_ExitApplicationComboBox.SelectedIndex = 0;
            else if (UtilityFunctions.exitApplicationChoice == UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication)
                this.OptionsDialog_ExitApplicationComboBox.SelectedIndex = 1;

            OptionsDialog_IsDefaultExitSetCheckBox.IsChecked = UtilityFunctions.isExitApplicationChoiceDefaultSet;

            // The flag stays true while the dialog is open and is cleared again by OkButton_Click
            // or Window_Closing.
            UtilityFunctions.isOptionsWindowAlreadyShown = true;
        }

        void InitializeGUIStrings()
        {
            Title = Properties.Resources.OptionsWindow_Title;

            OptionsDialog_CheckFolderTimer_label.Content = Properties.Resources.OptionsWindow_CheckFolderTimer;
            OptionsDialog_CheckFolderTimeout_label.Content = Properties.Resources.OptionsWindow_CheckFolderTimeout;
            OptionsDialog_CNCFilesDirectory_label.Content = Properties.Resources.OptionsWindow_CNCFilesDirectory;
            OptionsDialog_CNCDestinationfolder_label.Content = Properties.Resources.OptionsWindow_CNCFilesDestinationDirectory;

            OptionsDialog_ShowMachInfoOnStartup.Content = Properties.Resources.OptionsWindow_ShowMachInfoOnStartup;
            OptionsDialog_ExitApplicationValueLabel.Content = Properties.Resources.OptionsWindow_ExitMachInfoSelectedOpt;
            //add items to Combobox
            OptionsDialog_ExitApplicationComboBox.SelectedValuePath = "Key";
            OptionsDialog_ExitApplicationComboBox.DisplayMemberPath = "Value";
            // The order in which items are added fixes the index mapping: 0 is RunInBackground and
            // 1 is ExitApplication. The constructor and ExitApplicationChoice both rely on this
            // order. The key holds the enum value and the value holds the localized text that is
            // shown.
            OptionsDialog_ExitApplicationComboBox.Items.Add(new KeyValuePair<UtilityFunctions.ExitApplicationDefaultChoice, string>(UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground, Properties.Resources.OptionsWindow_ComboBoxValue_RunInBackground));
            OptionsDialog_ExitApplicationComboBox.Items.Add(new KeyValuePair<UtilityFunctions.ExitApplicationDefaultChoice, string>(UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication, Properties.Resources.OptionsWindow_ComboBoxValue_ExitApplication));

            OptionsDialog_IsDefaultExitSetCheckBox.Content = Properties.Resources.OptionsWindow_Default;
        }

        public string CNCFilesDirectory
        {
            get => OptionsDialog_CNCFilesDirectory_textBox.Text;
            set => OptionsDialog_CNCFilesDirectory_textBox.Text = value;
        }

        public string CNCDestinationDirectory
        {
            get => OptionsDialog_CNCDestinationfolder_textBox.Text;
            set => OptionsDialog_CNCDestinationfolder_textBox.Text = value;
        }

        public double CheckFolderTimer
        {
            // Takes the control value, or the stored millisecond setting when the value is null,
            // converts it to text and parses it back into total milliseconds. For example,
            // 00:00:30 yields 30000.
            get => TimeSpan.Parse((OptionsDialog_CheckFolderTimer_TimeSpanUpDown.Value ?? TimeSpan.FromMilliseconds(UtilityFunctions.checkCncFolderTimer)).ToString()).TotalMilliseconds;
            set => OptionsDialog_CheckFolderTimer_TimeSpanUpDown.Value = TimeSpan.FromMilliseconds(value);
        }

        public double CheckFolderTimeout
        {
            get => TimeSpan.Parse((OptionsDialog_CheckFolderTimeout_TimeSpanUpDown.Value ?? TimeSpan.FromMilliseconds(UtilityFunctions.checkFolderTimeout)).ToString()).TotalMilliseconds;
            set => OptionsDialog_CheckFolderTimeout_TimeSpanUpDown.Value = TimeSpan.FromMilliseconds(value);
        }

        /// <summary>
        /// The cast from bool? throws InvalidOperationException if the checkbox is ever left in its
        /// null state.
        /// </summary>
        public bool ShowMachInfoOnStartup { get => (bool)OptionsDialog_ShowMachInfoOnStartup.IsChecked; set => OptionsDialog_ShowMachInfoOnStartup.IsChecked = value; }

        public UtilityFunctions.ExitApplicationDefaultChoice ExitApplicationChoice
        {
            // Index 0 maps to RunInBackground and index 1 to ExitApplication. Any other index,
            // including -1 when nothing is selected, falls back to RunInBackground.
            get => this.OptionsDialog_ExitApplicationComboBox.SelectedIndex == 0 ? UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground
                                                                                 : this.OptionsDialog_ExitApplicationComboBox.SelectedIndex == 1 ? UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication
                                                                                                                                                 : UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground;

            set
            {
                // Values other than the two known choices select index 0, which matches the
                // getter's fallback.
                if (value == UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground)
                    this.OptionsDialog_ExitApplicationComboBox.SelectedIndex = 0;
                else if (value == UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication)
                    this.OptionsDialog_ExitApplicationComboBox.SelectedIndex = 1;
                else
                    this.OptionsDialog_ExitApplicationComboBox.SelectedIndex = 0;
            }
        }

        public bool isDefaultExitValue { get => (bool)OptionsDialog_IsDefaultExitSetCheckBox.IsChecked; set => OptionsDialog_IsDefaultExitSetCheckBox.IsChecked = value; }

        //Events
        private void OptionsDialog_CNCFilesDirectory_button_Click(object sender, RoutedEventArgs e)
        {
            var dlg = new FolderBrowserDialog();
            // The text box changes only when the user confirms with OK, so cancelling keeps the
            // path already shown.
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                OptionsDialog_CNCFilesDirectory_textBox.Text = dlg.SelectedPath;
            }
        }

        private void OptionsDialog_CNCDestinationfolder_button_Click(object sender, RoutedEventArgs e)
        {
            var dlg = new FolderBrowserDialog();
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                OptionsDialog_CNCDestinationfolder_textBox.Text = dlg.SelectedPath;
            }
        }

        private void OkButton_Click(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes a window shown with ShowDialog, so Window_Closing also
            // runs after this.
            DialogResult = true;
            UtilityFunctions.isOptionsWindowAlreadyShown = false;
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            // Closing from the title bar also reports true, so the caller cannot tell it apart
            // from OK by DialogResult alone.
            DialogResult = true;
            UtilityFunctions.isOptionsWindowAlreadyShown = false;
        }
    }
}
