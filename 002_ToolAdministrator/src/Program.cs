using System;
using System.Text;
using System.Windows.Forms;

namespace ToolAdministrator
{
    static class Program
    {
        /// <summary>
        /// Text encoding of every tool file (.tmp, .arl) and job_data file that UtilityFunctions
        /// reads.
        /// </summary>
        public static Encoding encoding = Encoding.Default;

        /// <summary>
        /// MainForm reads the tool file, machine name and material initials from the command line
        /// itself.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}
