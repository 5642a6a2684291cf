/*
 * Holds a single progress bar whose range and value callers set. The constructor replaces the
 * designer title with the localized one, and the window has no control box and stays on top.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
    /// <summary>
    /// Modeless progress window shown while tools are read from or written to the machine.
    /// </summary>
    public class MachineDialogInfo_Progress : Form
    {
        private IContainer components = null;
        private ProgressBar Machine_progressBar;

        public MachineDialogInfo_Progress()
        {
            InitializeComponent();
            this.Text = Languages.StringTables.MachineInfoDialog_Loading;
        }

        public void SetProgressBarRange(int maximum)
        {
            Machine_progressBar.Minimum = 0;
            Machine_progressBar.Maximum = Math.Max(maximum, 0);
        }

        /// <summary>
        /// A value outside the range is shown at the nearest end of the bar.
        /// </summary>
        public void SetProgressBarValue(int value)
        {
            // With a range of 0 to 10, a value of 15 shows as 10 and -3 as 0. Refresh repaints at
            // once, so the bar moves even if the UI thread does not reach its message loop between
            // calls.
            Machine_progressBar.Value = Math.Min(Math.Max(value, Machine_progressBar.Minimum), Machine_progressBar.Maximum);
            Machine_progressBar.Refresh();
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
            this.Machine_progressBar = new ProgressBar();
            this.SuspendLayout();
            // 
            // Machine_progressBar
            // 
            this.Machine_progressBar.Location = new Point(12, 12);
            this.Machine_progressBar.Name = "Machine_progressBar";
            this.Machine_progressBar.Size = new Size(300, 23);
            this.Machine_progressBar.TabIndex = 0;
            // 
            // MachineDialogInfo_Progress
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.Window;
            this.ClientSize = new Size(324, 47);
            this.ControlBox = false;
            this.Controls.Add(this.Machine_progressBar);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "MachineDialogInfo_Progress";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Loading";
            this.TopMost = true;
            this.ResumeLayout(false);
        }
    }
}
