/*
 * Opens five of the program's dialogs modally, drives their controls by name as a user would, and
 * then reads back what each dialog reports. ShowAndDo runs the user's steps from the Shown event,
 * when the controls exist and the modal loop is running. It then posts a Close so that a dialog
 * left open still ends ShowDialog. An exception from the steps is kept and rethrown once the
 * dialog is gone, so a failed lookup or cast fails the test.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ToolAdministrator.Tests
{
    /// <summary>
    /// The dialogs the main window opens, shown under Xvfb and filled in as a user would.
    /// </summary>
    public class DialogTests
    {
        /// <summary>
        /// Shows the dialog modally, does what the user does once it is on screen, and closes it
        /// should that leave it open.
        /// </summary>
        private static DialogResult ShowAndDo(Form dialog, Action<Func<string, Control>> userAction)
        {
            // Set inside the Shown handler and read after ShowDialog returns; both run on this
            // thread.
            Exception error = null;
            dialog.Shown += (sender, e) =>
            {
                // Controls.Find searches nested containers too. Single throws when a name matches
                // no control or more than one, and that exception is kept in error.
                try { userAction(name => dialog.Controls.Find(name, true).Single()); }
                catch (Exception ex) { error = ex; }
                // BeginInvoke queues the close behind the current handler. If the user's click
                // already closed the dialog, Visible is false and nothing happens.
                dialog.BeginInvoke((Action)(() => { if (dialog.Visible) dialog.Close(); }));
            };
            DialogResult result = dialog.ShowDialog();
            // Rethrown here, after the modal loop has ended, so the failure surfaces in the test
            // method.
            if (error != null) throw error;
            return result;
        }

        private static void Click(Control button)
        {
            ((Button)button).PerformClick();
        }

        [Fact]
        public void ToolSelectionGivesBackTheToolsCheckedFromAFileOfMoreThan16()
        {
            // Tool files are looked up relative to the program's folder, as in ToolFileTests.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            // i % 15 + 1 keeps tool numbers between 1 and 15: tools 1 to 14 get 2 to 15, tool 15
            // gets 1, and tools 16 and 17 get 2 and 3.
            File.WriteAllText("seventeen.arl", string.Concat(Enumerable.Range(1, 17).Select(i => ToolFileTests.ArlBlock(i, "DWX-52DC", i % 15 + 1, $"T{i}/A-zr", 10))));
            Assert.Equal(17, UtilityFunctions.numberOfToolsInFile("seventeen.arl"));
            ToolSelection selection = new ToolSelection();
            selection.SetFileName("seventeen.arl");
            selection.SetMachineName("DWX-52DC");
            selection.SetMaterialName(UtilityFunctions.aliasFunction.Zirconium);
            Assert.True(selection.LoadToolArchive());

            Assert.Equal(DialogResult.OK, ShowAndDo(selection, find =>
            {
                DataGridView grid = (DataGridView)find("ToolSelector_GridView");
                // Rows 0 and 16 are the first and seventeenth tools. Their names come back as T1
                // and T17, the part of each description before the slash.
                grid.Rows[0].Cells["ToolSelection_toolCheckColumn"].Value = true;
                grid.Rows[16].Cells["ToolSelection_toolCheckColumn"].Value = true;
                Click(find("OKButton"));
            }));

            ToolInformationList selected = new ToolInformationList();
            selection.GetSelectedTools(ref selected);
            Assert.Equal(new[] { "T1", "T17" }, selected.Cast<ToolInformationItem>().Select(t => t.Name));
        }

        [Fact]
        public void ToolLifeDialogGivesBackTheLifeAndWorkTimeEntered()
        {
            ToolInformationItem tool = new ToolInformationItem { Name = "Drill", Position = 3, ProgrammedLife = new ToolLife(0, 0, 10), WorkTime = new ToolLife(0, 0, 4) };
            ToolLifeDialog dialog = new ToolLifeDialog(true);
            dialog.SetToolInfo(tool);

            Assert.Equal(DialogResult.OK, ShowAndDo(dialog, find =>
            {
                // The text is set as if typed. The minutes are added to the programmed 10 h, and
                // the hours replace the 4 h work time.
                find("ProgrammedLife_Minutes_numericUpDown").Text = "15";
                find("WorkTime_Hours_numericUpDown").Text = "6";
                Click(find("OkButton"));
            }));

            ToolInformationItem entered = new ToolInformationItem();
            dialog.GetToolInfo(entered);
            // 10 h plus 15 min gives 36900 s.
            Assert.Equal(10 * 3600 + 15 * 60, entered.ProgrammedLife.TotalSeconds);
            Assert.Equal(6 * 3600, entered.WorkTime.TotalSeconds);
        }

        [Fact]
        public void OptionsDialogGivesBackTheOptionsChosen()
        {
            string fileName = Path.Combine(Path.GetTempPath(), "ToolAdministrator.Options.config");
            File.Delete(fileName);
            UtilityFunctions.m_xmlDataManagerFileName = fileName;
            UtilityFunctions.m_DataManager = new XMLDataManager();
            UtilityFunctions.ReadConfigurationFile(fileName);
            OptionsDialog options = new OptionsDialog();
            options.SetConfiguration(UtilityFunctions.m_DataManager, false);

            Assert.Equal(DialogResult.OK, ShowAndDo(options, find =>
            {
                ((RadioButton)find("generalLockSlotYES_radioButton")).Checked = true;
                ((RadioButton)find("generalShowPercentageYES_radioButton")).Checked = true;
                // ColorButton_2 maps to ColorList[1], the second colour.
                find("ColorButton_2").BackColor = System.Drawing.Color.Navy;
                Click(find("OK_Button"));
            }));

            options.GetConfiguration(out XMLDataManager configuration);
            Assert.True(configuration.m_ConfigurationItems.lockSlot);
            Assert.True(configuration.m_ConfigurationItems.showPercentage);
            Assert.Equal(System.Drawing.Color.Navy, (System.Drawing.Color)configuration.m_ConfigurationItems.ColorList[1]);
        }

        [Fact]
        public void SlotSelectionGivesBackTheFreeSlotChosen()
        {
            SlotSelection selection = new SlotSelection();
            selection.AddAvailableSlots(3);
            selection.AddAvailableSlots(9);

            Assert.Equal(DialogResult.OK, ShowAndDo(selection, find =>
            {
                ((ComboBox)find("Slot_comboBox")).SelectedItem = 9;
                Click(find("Confirm_Button"));
            }));
            Assert.Equal(9, selection.Slot);
        }

        [Fact]
        public void PasswordDialogRefusesAWrongPassword()
        {
            // After the refusal, the posted Close ends the dialog if it is still open. Whatever
            // result that leaves must not be OK.
            Assert.NotEqual(DialogResult.OK, ShowAndDo(new PasswordDialog(), find =>
            {
                find("Password_textBox").Text = "wrong";
                Click(find("OK_Button"));
            }));
        }
    }
}
