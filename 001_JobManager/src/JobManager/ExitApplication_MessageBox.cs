/*
 * Builds a small fixed dialog in code. Each of its two buttons writes its choice and the check
 * box's state into UtilityFunctions' shared settings, then closes the dialog with OK, so callers
 * read the answer from those settings.
 */
using System;
using System.Windows.Forms;

namespace JobManager
{
    /// <summary>
    /// Asks what closing the machining dialog does: run on in the background or exit the application,
    /// optionally as the default from now on.
    /// </summary>
    public class ExitApplication_MessageBox : Form
    {
        private readonly CheckBox setAsDefault_CheckBox = new CheckBox { Text = Properties.Resources.ExitApplicationMessageBox_SetAsDefault, AutoSize = true, Left = 12, Top = 88 };

        public ExitApplication_MessageBox()
        {
            Text = Properties.Resources.Generics_ApplicationName;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MaximizeBox = MinimizeBox = ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(420, 120);
            Controls.Add(new Label { Text = Properties.Resources.ExitApplicationMessageBox_MessageText, Left = 12, Top = 12, Width = 396, Height = 32 });
            // The buttons start at left 12 and 216 and are each 192 wide, so the second ends at
            // 408, keeping a 12-pixel margin inside the 420-wide client area.
            Controls.Add(ChoiceButton(Properties.Resources.ExitApplicationMessageBox_RunInBackground, UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground, 12));
            Controls.Add(ChoiceButton(Properties.Resources.ExitApplicationMessageBox_ExitApplication, UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication, 216));
            Controls.Add(setAsDefault_CheckBox);
        }

        private Button ChoiceButton(string text, UtilityFunctions.ExitApplicationDefaultChoice choice, int left)
        {
            Button button = new Button { Text = text, Left = left, Top = 52, Width = 192, Height = 28, DialogResult = DialogResult.OK };
            // Both buttons give OK, so only this handler tells them apart; closing the window by
            // its title bar returns Cancel and leaves both settings unchanged.
            button.Click += (sender, e) =>
            {
                UtilityFunctions.exitApplicationChoice = choice;
                UtilityFunctions.isExitApplicationChoiceDefaultSet = setAsDefault_CheckBox.Checked;
            };
            return button;
        }
    }
}
