/*
 * A WinForms dialog that shows one tool's name, position and material and lets the user view or
 * edit its programmed life and its work time as hours, minutes and seconds. SetToolInfo copies a
 * ToolInformationItem into the labels and spinners. OkButton_Click parses the spinner text into
 * the two ToolLife fields and closes with DialogResult.OK. GetToolInfo then hands those fields
 * back to an item, so it reflects the user's edits only after OK has been clicked. Pressing the
 * left mouse button anywhere on the form's client area drags the window.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using ToolAdministrator.Languages;

namespace ToolAdministrator
{
    public partial class ToolLifeDialog : Form
    {
        /// <summary>
        /// Message and hit-test codes sent together so Windows treats a client-area press as a
        /// press on the title bar.
        /// </summary>
        public const int WM_NCLBUTTONDOWN = 0xA1;
        public const int HT_CAPTION = 0x2;

        /// <summary>
        /// Native user32 calls used only by ToolLifeDialog_MouseDown.
        /// </summary>
        [DllImportAttribute("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
        [DllImportAttribute("user32.dll")]
        public static extern bool ReleaseCapture();

        /// <summary>
        /// These hold parsed values only after OkButton_Click runs; until then they are freshly
        /// constructed ToolLife objects.
        /// </summary>
        private ToolLife m_programmedLife = new ToolLife();
        private ToolLife m_workLife = new ToolLife();
        /// <summary>
        /// When false, the three programmed-life spinners are disabled, so only work time can be
        /// edited.
        /// </summary>
        private bool m_advancedMode;

        /// <summary>
        /// Behaves like ToolLifeDialog(false). InitializeComponent must run first, because
        /// InitializeGuiString writes to the controls it creates.
        /// </summary>
        public ToolLifeDialog()
        {
            this.InitializeComponent();
            this.InitializeGuiString();
            this.m_advancedMode = false;
            if(!this.m_advancedMode)
            {
                this.ProgrammedLife_Hours_numericUpDown.Enabled = false;
                this.ProgrammedLife_Minutes_numericUpDown.Enabled = false;
                this.ProgrammedLife_Seconds_numericUpDown.Enabled = false;
            }

            // The NumericUpDown default Maximum is 100, so without raising it, a value such as 150
            // hours could not be held.
            this.ProgrammedLife_Hours_numericUpDown.Maximum = decimal.MaxValue;
            this.ProgrammedLife_Minutes_numericUpDown.Maximum = decimal.MaxValue;
            this.ProgrammedLife_Seconds_numericUpDown.Maximum = decimal.MaxValue;

            this.WorkTime_Hours_numericUpDown.Maximum = decimal.MaxValue;
            this.WorkTime_Minutes_numericUpDown.Maximum = decimal.MaxValue;
            this.WorkTime_Seconds_numericUpDown.Maximum = decimal.MaxValue;
        }

        /// <summary>
        /// Same setup as the parameterless constructor, but the caller chooses whether programmed
        /// life can be edited.
        /// </summary>
        public ToolLifeDialog(bool advancedMode)
        {
            this.InitializeComponent();
            this.InitializeGuiString();
            this.m_advancedMode = advancedMode;
            if (!this.m_advancedMode)
            {
                this.ProgrammedLife_Hours_numericUpDown.Enabled = false;
                this.ProgrammedLife_Minutes_numericUpDown.Enabled = false;
                this.ProgrammedLife_Seconds_numericUpDown.Enabled = false;
            }

            this.ProgrammedLife_Hours_numericUpDown.Maximum = decimal.MaxValue;
            this.ProgrammedLife_Minutes_numericUpDown.Maximum = decimal.MaxValue;
            this.ProgrammedLife_Seconds_numericUpDown.Maximum = decimal.MaxValue;

            this.WorkTime_Hours_numericUpDown.Maximum = decimal.MaxValue;
            this.WorkTime_Minutes_numericUpDown.Maximum = decimal.MaxValue;
            this.WorkTime_Seconds_numericUpDown.Maximum = decimal.MaxValue;
        }

        /// <summary>
        /// Replaces the designer's fixed English captions with strings from StringTables. The value
        /// labels keep their text until SetToolInfo runs.
        /// </summary>
        private void InitializeGuiString()
        {
            this.ToolName_label.Text = StringTables.ToolLifeDialog_ToolName;
            this.ToolPosition_label.Text = StringTables.ToolLifeDialog_ToolPosition;
            this.ToolMaterial_label.Text = StringTables.ToolLifeDialog_ToolMaterial;
            this.ProgrammedLife_groupBox.Text = StringTables.ToolLifeDialog_ProgrammedLife;
            this.ProgrammedLife_Hours_label.Text = StringTables.ToolLifeDialog_Hours;
            this.ProgrammedLife_Minutes_label.Text = StringTables.ToolLifeDialog_Minutes;
            this.ProgrammedLife_Seconds_label.Text = StringTables.ToolLifeDialog_Seconds;
            this.WorkTime_groupBox.Text = StringTables.ToolLifeDialog_WorkTime;
            this.WorkTime_Hours_label.Text = StringTables.ToolLifeDialog_Hours;
            this.WorkTime_Minutes_label.Text = StringTables.ToolLifeDialog_Minutes;
            this.WorkTime_Seconds_label.Text = StringTables.ToolLifeDialog_Seconds;
            this.WorkTime_Reset_Button.Text = StringTables.ToolLifeDialog_Reset;
        }

        /// <summary>
        /// Values are written through Text rather than Value, so a programmed life of 2 h 30 min 0
        /// s appears as "2", "30" and "0" in the three spinners.
        /// </summary>
        public void SetToolInfo(ToolInformationItem toolItem)
        {
            this.ToolNameValue_label.Text = toolItem.Name;
            this.ToolPositionValue_label.Text = toolItem.Position.ToString();
            this.ToolMaterialValue_label.Text = toolItem.Material;
            this.ProgrammedLife_Hours_numericUpDown.Text = toolItem.ProgrammedLife.Hours.ToString();
            this.ProgrammedLife_Minutes_numericUpDown.Text = toolItem.ProgrammedLife.Minutes.ToString();
            this.ProgrammedLife_Seconds_numericUpDown.Text = toolItem.ProgrammedLife.Seconds.ToString();
            this.WorkTime_Hours_numericUpDown.Text = toolItem.WorkTime.Hours.ToString();
            this.WorkTime_Minutes_numericUpDown.Text = toolItem.WorkTime.Minutes.ToString();
            this.WorkTime_Seconds_numericUpDown.Text = toolItem.WorkTime.Seconds.ToString();
        }

        /// <summary>
        /// Only the two lifetimes are written back; the name, position and material of the item are
        /// left unchanged.
        /// </summary>
        public void GetToolInfo(ToolInformationItem toolItem)
        {
            toolItem.ProgrammedLife = this.m_programmedLife;
            toolItem.WorkTime = this.m_workLife;
        }

        /// <summary>
        /// ReleaseCapture ends the mouse capture the press created, so the following
        /// WM_NCLBUTTONDOWN with HT_CAPTION can start the system's title-bar drag.
        /// </summary>
        private void ToolLifeDialog_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                ReleaseCapture();
                SendMessage(Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0);
            }
        }

        private void OkButton_Click(object sender, EventArgs e)
        {
            // DialogResult is set before Close so the caller sees OK. Each spinner's text is
            // parsed with Convert.ToInt32, so text that is not a whole number in int range, such
            // as an empty box, throws before Close is reached.
            DialogResult = System.Windows.Forms.DialogResult.OK;
            // Programmed life
            this.m_programmedLife.Hours = Convert.ToInt32(this.ProgrammedLife_Hours_numericUpDown.Text);
            this.m_programmedLife.Minutes = Convert.ToInt32(this.ProgrammedLife_Minutes_numericUpDown.Text);
            this.m_programmedLife.Seconds = Convert.ToInt32(this.ProgrammedLife_Seconds_numericUpDown.Text);
            // Work time
            this.m_workLife.Hours = Convert.ToInt32(this.WorkTime_Hours_numericUpDown.Text);
            this.m_workLife.Minutes = Convert.ToInt32(this.WorkTime_Minutes_numericUpDown.Text);
            this.m_workLife.Seconds = Convert.ToInt32(this.WorkTime_Seconds_numericUpDown.Text);

            this.Close();
        }
        
        /// <summary>
        /// Clears only the displayed work time. The m_workLife field changes only when OK is
        /// clicked.
        /// </summary>
        private void WorkTime_Reset_Button_Click(object sender, EventArgs e)
        {    // Work time
            this.WorkTime_Hours_numericUpDown.Text = Convert.ToString(0);
            this.WorkTime_Minutes_numericUpDown.Text = Convert.ToString(0);
            this.WorkTime_Seconds_numericUpDown.Text = Convert.ToString(0);
        }

        /// <summary>
        /// Blocks any key that is not a control key, a digit or '.', and also blocks a second '.'.
        /// For example, with the text "1.5" a further '.' is rejected, while '7' is accepted.
        /// </summary>
        private void ProgrammedLife_Hours_textBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (!char.IsControl(e.KeyChar)
                && !char.IsDigit(e.KeyChar)
                && e.KeyChar != '.')
            {
                e.Handled = true;
            }

            // only allow one decimal point
            if (e.KeyChar == '.'
                && (sender as TextBox).Text.IndexOf('.') > -1)
            {
                e.Handled = true;
            }
        }
    }
}
