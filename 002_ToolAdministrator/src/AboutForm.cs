/*
 * Shows the about box: a localized window title, fixed name and web-site labels, and a date taken
 * from the running executable's last-write time, with a link that opens the web site.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ToolAdministrator.Languages;

namespace ToolAdministrator
{
    public partial class AboutForm : Form
    {
        public AboutForm()
        {
            InitializeComponent();
            this.Text = StringTables.MainDialogString_AboutText;
            BelbeVia_Label.Text = "BelbeVia srl";
            BelbeViaWebSite_Label.Text = "www.belbevia.com";
            DateTime lastModification = new FileInfo(Assembly.GetExecutingAssembly().Location).LastWriteTime;
            // Gives the full month name in the current culture, the day without a leading zero,
            // then the year, separated by spaces.
            Version_Label.Text = string.Format("{0} {1} {2}", lastModification.ToString("MMMM"), lastModification.Day.ToString(), lastModification.Year.ToString());
        }

        private void BelbeViaWebSite_Label_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The address is handed to the shell, which opens it in the default browser.
            Process.Start(@"http://www.belbevia.com");
        }
    }
}
