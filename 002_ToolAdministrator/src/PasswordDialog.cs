/*
 * Single-field masked prompt whose OK handler checks the entry and closes the dialog whether it
 * matches or not. The Cancel text is localized, while the title and the OK text stay as
 * InitializeComponent sets them.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
    /// <summary>
    /// Modal dialog in front of the service test dialog. It gives OK only when the text entered
    /// equals the TestDialogPassword setting in the program's configuration file
    /// (ToolAdministrator.exe.config); while that setting is empty or missing, every entry is
    /// refused.
    /// </summary>
    public class PasswordDialog : Form
    {
        private IContainer components = null;
        private TextBox Password_textBox;
        private Button OK_Button;
        private Button Cancel_Button;

        public PasswordDialog()
        {
            InitializeComponent();
            Cancel_Button.Text = Languages.StringTables.CancelString;
        }

        private void OK_Button_Click(object sender, EventArgs e)
        {
            string password = ConfigurationManager.AppSettings["TestDialogPassword"];
            // The comparison is exact and case-sensitive. A wrong entry gives Cancel, which ends
            // the modal dialog just as the Cancel button or Esc would, so there is no second try
            // within the same dialog.
            bool isRightPassword = !string.IsNullOrEmpty(password) && Password_textBox.Text == password;
            this.DialogResult = isRightPassword ? DialogResult.OK : DialogResult.Cancel;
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
            this.Password_textBox = new TextBox();
            this.OK_Button = new Button();
            this.Cancel_Button = new Button();
            this.SuspendLayout();
            // 
            // Password_textBox
            // 
            this.Password_textBox.Location = new Point(12, 12);
            this.Password_textBox.Name = "Password_textBox";
            this.Password_textBox.Size = new Size(200, 20);
            this.Password_textBox.TabIndex = 0;
            this.Password_textBox.UseSystemPasswordChar = true;
            // 
            // OK_Button
            // 
            this.OK_Button.Location = new Point(56, 42);
            this.OK_Button.Name = "OK_Button";
            this.OK_Button.Size = new Size(75, 23);
            this.OK_Button.TabIndex = 1;
            this.OK_Button.Text = "OK";
            this.OK_Button.UseVisualStyleBackColor = true;
            this.OK_Button.Click += new EventHandler(this.OK_Button_Click);
            // 
            // Cancel_Button
            // 
            this.Cancel_Button.DialogResult = DialogResult.Cancel;
            this.Cancel_Button.Location = new Point(137, 42);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new Size(75, 23);
            this.Cancel_Button.TabIndex = 2;
            this.Cancel_Button.Text = "Cancel";
            this.Cancel_Button.UseVisualStyleBackColor = true;
            // 
            // PasswordDialog
            // 
            this.AcceptButton = this.OK_Button;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.Window;
            this.CancelButton = this.Cancel_Button;
            this.ClientSize = new Size(224, 77);
            this.Controls.Add(this.Password_textBox);
            this.Controls.Add(this.OK_Button);
            this.Controls.Add(this.Cancel_Button);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PasswordDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Password";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
