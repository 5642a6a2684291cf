/*
 * Callers fill the drop-down list slot by slot before showing the dialog and, after OK, read the
 * chosen number. Because the list does not allow typing, any selection is one of the slots added.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
    /// <summary>
    /// Modal dialog that offers the free slots and gives back the one chosen.
    /// </summary>
    public class SlotSelection : Form
    {
        private IContainer components = null;
        private Label Slot_label;
        private ComboBox Slot_comboBox;
        private Button Confirm_Button;

        public SlotSelection()
        {
            InitializeComponent();
            InitializeGUIStrings();
        }

        private void InitializeGUIStrings()
        {
            this.Text = Languages.StringTables.SlotSelection_Title;
            Slot_label.Text = Languages.StringTables.SlotSelection_SlotLabel;
            Confirm_Button.Text = Languages.StringTables.SlotSelection_Confirm;
        }

        /// <summary>
        /// Adds one slot to the list; the first slot added is the one preselected.
        /// </summary>
        public void AddAvailableSlots(int slot)
        {
            Slot_comboBox.Items.Add(slot);
            // Only the first add finds no selection, so adding 3 then 7 lists 3, 7 with 3
            // preselected; later adds keep the existing selection.
            if (Slot_comboBox.SelectedIndex == -1)
            {
                Slot_comboBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// The chosen slot; read after the dialog gave OK, which needs one.
        /// </summary>
        public int Slot
        {
            // Unboxing a null SelectedItem throws, which happens only when no slot was added.
            get { return (int)Slot_comboBox.SelectedItem; }
        }

        /// <summary>
        /// The dialog has no cancel button, so with no free slot only the title-bar close button
        /// ends it, returning Cancel.
        /// </summary>
        private void Confirm_Button_Click(object sender, EventArgs e)
        {
            // Without a free slot there is nothing to confirm, and the dialog stays open.
            this.DialogResult = Slot_comboBox.SelectedItem == null ? DialogResult.None : DialogResult.OK;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.Slot_label = new Label();
            this.Slot_comboBox = new ComboBox();
            this.Confirm_Button = new Button();
            this.SuspendLayout();
            // 
            // Slot_label
            // 
            this.Slot_label.AutoSize = true;
            this.Slot_label.Location = new Point(12, 15);
            this.Slot_label.Name = "Slot_label";
            this.Slot_label.Size = new Size(28, 13);
            this.Slot_label.TabIndex = 0;
            this.Slot_label.Text = "Slot:";
            // 
            // Slot_comboBox
            // 
            this.Slot_comboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.Slot_comboBox.FormattingEnabled = true;
            this.Slot_comboBox.Location = new Point(90, 12);
            this.Slot_comboBox.Name = "Slot_comboBox";
            this.Slot_comboBox.Size = new Size(80, 21);
            this.Slot_comboBox.TabIndex = 1;
            // 
            // Confirm_Button
            // 
            this.Confirm_Button.Location = new Point(95, 45);
            this.Confirm_Button.Name = "Confirm_Button";
            this.Confirm_Button.Size = new Size(75, 23);
            this.Confirm_Button.TabIndex = 2;
            this.Confirm_Button.Text = "OK";
            this.Confirm_Button.UseVisualStyleBackColor = true;
            this.Confirm_Button.Click += new EventHandler(this.Confirm_Button_Click);
            // 
            // SlotSelection
            // 
            this.AcceptButton = this.Confirm_Button;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.Window;
            this.ClientSize = new Size(182, 80);
            this.Controls.Add(this.Slot_label);
            this.Controls.Add(this.Slot_comboBox);
            this.Controls.Add(this.Confirm_Button);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SlotSelection";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "SlotSelection";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
