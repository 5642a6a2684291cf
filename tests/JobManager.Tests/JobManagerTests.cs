using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace JobManager.Tests
{
    /// <summary>
    /// The program as App.Start runs it behind the licence check: two simulated machines, folders made
    /// here, the machining dialog open from the start.
    /// </summary>
    public sealed class RunningProgram : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "JobManager.Tests." + Guid.NewGuid().ToString("N"));
        public CurrentMachiningDialog Dialog;
        private readonly Thread programThread = new Thread(App.Start);

        public RunningProgram()
        {
            WriteSettings(Root, 1000);
            programThread.SetApartmentState(ApartmentState.STA);
            programThread.Start();
            WaitFor(() => (Dialog = Application.OpenForms.OfType<CurrentMachiningDialog>().FirstOrDefault()) != null);
        }

        /// <summary>
        /// The settings as the options write them: the job folders under root, the folder-check
        /// interval, no timeout within a test and no exit question (closing the dialog keeps the
        /// program running).
        /// </summary>
        public static void WriteSettings(string root, double folderCheckInterval)
        {
            Environment.SetEnvironmentVariable("DWX_MACHINES", "DWX-52DC-1;DWX-52DCi-2");
            UtilityFunctions.ReadIniFile();
            UtilityFunctions.cncDirectory = Path.Combine(root, "CNC");
            UtilityFunctions.cncDestinationDirectory = Path.Combine(root, "Done");
            UtilityFunctions.checkCncFolderTimer = folderCheckInterval;
            UtilityFunctions.showMachInfoOnStartup = true;
            UtilityFunctions.isExitApplicationChoiceDefaultSet = true;
            UtilityFunctions.exitApplicationChoice = UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground;
            UtilityFunctions.checkFolderTimeout = 600000;
            UtilityFunctions.WriteIniFile(false);
        }

        public static void WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 300 && !condition(); i++)
                Thread.Sleep(100);
            Assert.True(condition());
        }

        public string ArchiveFolder(string name) => Path.Combine(Root, "Done", name);

        /// <summary>
        /// A job folder as the CAM side leaves it: written under a "_temp" name, then renamed.
        /// </summary>
        public static string MakeJob(string name, string machineName, bool endOfSequence, params string[] prnFiles)
        {
            string folder = Path.Combine(UtilityFunctions.cncDirectory, name), temp = folder + "_temp";
            Directory.CreateDirectory(temp);
            foreach (string prnFile in prnFiles)
                File.WriteAllText(Path.Combine(temp, prnFile), new string('G', 20000));
            File.WriteAllLines(Path.Combine(temp, "job_data.txt"), new[] { "Blank picture: picture.png", "Blank: ZR", "Blank thickness: 14" });
            using (Bitmap picture = new Bitmap(8, 8))
                picture.Save(Path.Combine(temp, "picture.png"), ImageFormat.Png);
            File.WriteAllLines(Path.Combine(temp, "machining.txt"), new[] { "Machine Name: " + machineName }
                .Concat(prnFiles.Select(prnFile => prnFile + ": Crown")).Concat(new[] { endOfSequence ? "EndOfSequence" : "" }));
            Directory.Move(temp, folder);
            return folder;
        }

        public MachineController Machine(string name) => Enumerable.Range(0, UtilityFunctions.m_machinesManager.GetMachineWorkerCount())
            .Select(UtilityFunctions.m_machinesManager.GetMachineControllerAt).Single(machine => machine._machineName == name);

        public string[] QueuedJobs(string machineName)
        {
            MachineController machine = Machine(machineName);
            uint count = 0;
            machine.GetProcessingJobCount(ref count);
            return Enumerable.Range(0, (int)count).Select(i =>
            {
                uint estimated = 0, remaining = 0;
                machine.GetProcessingJobInfo((uint)i, out string jobName, ref estimated, ref remaining);
                return UtilityFunctions.GetJobNameWithoutFolderSpecification(jobName);
            }).ToArray();
        }

        public string DialogText(string controlName) => (string)Dialog.Invoke(new Func<string>(() => Dialog.Controls.Find(controlName, true)[0].Text));

        /// <summary>
        /// The message box that an action run on the program's thread opens (under Mono it is a form).
        /// </summary>
        public Form OpenMessageBox(Action action)
        {
            Dialog.BeginInvoke(action);
            Form box = null;
            WaitFor(() => (box = Application.OpenForms.OfType<Form>().FirstOrDefault(form => !(form is CurrentMachiningDialog))) != null);
            return box;
        }

        public void Dispose()
        {
            Dialog.Invoke(new Action(() => App.ExitApplication(null, null)));
            programThread.Join();
            Directory.Delete(Root, true);
        }
    }

    public class JobManagerTests : IClassFixture<RunningProgram>
    {
        private readonly RunningProgram program;

        public JobManagerTests(RunningProgram program)
        {
            this.program = program;
        }

        [Fact]
        public void JobFolder_IsSentToItsMachineAndArchived()
        {
            string folder = RunningProgram.MakeJob("Job1", "DWX-52DC-1", true, "crown1.prn");

            RunningProgram.WaitFor(() => !Directory.Exists(folder));
            Assert.Equal(new[] { "crown1.prn", "job_data.txt", "machining.txt", "picture.png" },
                Directory.GetFiles(program.ArchiveFolder("Job1")).Select(Path.GetFileName).OrderBy(name => name));
            Assert.Contains("crown1.prn", program.QueuedJobs("DWX-52DC-1"));
        }

        [Fact]
        public void FolderForAnotherMachine_IsSkippedAndSentByThatMachine()
        {
            string folder = RunningProgram.MakeJob("Job2", "DWX-52DCi-2", true, "crown2.prn");

            RunningProgram.WaitFor(() => !Directory.Exists(folder));
            Assert.Contains("crown2.prn", program.QueuedJobs("DWX-52DCi-2"));
            Assert.DoesNotContain("crown2.prn", program.QueuedJobs("DWX-52DC-1"));
        }

        [Fact]
        public void DeleteJobs_CancelsTheQueueArchivesItsFoldersAndTheMachineGoesOn()
        {
            program.Machine("DWX-52DC-1").CancelJob();
            string folder = RunningProgram.MakeJob("Job3", "DWX-52DC-1", false, "crown3a.prn", "crown3b.prn");
            // The last .prn the worker sends is still held open (as by the machine reading it), so the
            // worker waits in its tick and the cancel pass is run by the other machine's worker.
            FileStream held = File.Open(new DirectoryInfo(folder).GetFiles("*.*").Last(file => file.Extension == ".prn").FullName, FileMode.Open, FileAccess.Read, FileShare.None);
            // Meanwhile the other machine works on a folder of its own, which is not cancelled.
            string other = RunningProgram.MakeJob("Job7", "DWX-52DCi-2", false, "crown7.prn");
            RunningProgram.WaitFor(() => program.QueuedJobs("DWX-52DCi-2").Contains("crown7.prn"));
            // The dialog shows the first job and lists the folder once for each of its two queued jobs.
            RunningProgram.WaitFor(() => program.DialogText("jobName_TextBox").StartsWith("crown3") && UtilityFunctions.machList.Count == 2);

            // The dialog's Delete button, answered Yes in its confirmation box.
            Form confirmation = program.OpenMessageBox(() => ((Button)program.Dialog.Controls.Find("DeleteJobs_button", true)[0]).PerformClick());
            confirmation.Invoke(new Action(() => confirmation.DialogResult = DialogResult.Yes));

            RunningProgram.WaitFor(() => !Directory.Exists(folder));
            held.Dispose();
            Assert.True(File.Exists(Path.Combine(program.ArchiveFolder("Job3"), "machining.txt")));
            Assert.Empty(program.QueuedJobs("DWX-52DC-1"));

            // This machine's worker stops waiting for the moved file and lets go of the folder that the
            // other's pass archived: a folder made after the cancel is sent and archived, and the other
            // machine's folder is finished with the file it had sent.
            string next = RunningProgram.MakeJob("Job8", "DWX-52DC-1", true, "crown8.prn");
            File.AppendAllLines(Path.Combine(other, "machining.txt"), new[] { "EndOfSequence" });
            RunningProgram.WaitFor(() => !Directory.Exists(next) && !Directory.Exists(other));
            Assert.Contains("crown8.prn", program.QueuedJobs("DWX-52DC-1"));
            Assert.True(File.Exists(Path.Combine(program.ArchiveFolder("Job7"), "crown7.prn")));
        }

        [Fact]
        public void TrayMenuAbout_ShowsTheProgramAndTheLicenceThatWasRead()
        {
            ToolStripItem about = TrayMenuItem("About");

            Form box = program.OpenMessageBox(about.PerformClick);
            // Mono's message box keeps its text in this field; the refusing licence stand-in left zeros.
            string text = (string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box);
            box.Invoke(new Action(() => box.DialogResult = DialogResult.OK));
            RunningProgram.WaitFor(() => !Application.OpenForms.OfType<Form>().Contains(box));
            Assert.Equal(Properties.Resources.Generics_ApplicationName + Environment.NewLine + "Temporary-0", text);
        }

        [Fact]
        public void Dialog_ShowsTheCurrentJobFromTheMachinesQueue()
        {
            program.Machine("DWX-52DC-1").CancelJob();
            RunningProgram.MakeJob("Job4", "DWX-52DC-1", true, "crown4.prn");

            // The job data reaches the archive folder, where the dialog reads it, a moment after the job is sent.
            RunningProgram.WaitFor(() => program.DialogText("jobName_TextBox") == "crown4.prn" && program.DialogText("jobStockType_textBox") == "ZR");
            Assert.Equal("Crown", program.DialogText("jobType_Textbox"));
            Assert.Equal("14", program.DialogText("jobStockThickness_textBox"));
            PictureBox preview = (PictureBox)program.Dialog.Controls.Find("stockPreview_PictureBox", true)[0];
            Assert.Equal(8, (int)program.Dialog.Invoke(new Func<int>(() => preview.Image.Width)));

            // Closed and opened again from the tray menu, the dialog shows the job again, and the closed
            // dialog's timer is gone: a tick of it would fail on the disposed form and write the error.
            CurrentMachiningDialog closed = program.Dialog;
            closed.Invoke(new Action(() => { closed.Close(); TrayMenuItem("Machining Information").PerformClick(); }));
            RunningProgram.WaitFor(() => (program.Dialog = Application.OpenForms.OfType<CurrentMachiningDialog>().FirstOrDefault()) != null);
            RunningProgram.WaitFor(() => program.DialogText("jobName_TextBox") == "crown4.prn");
            TextWriter console = Console.Out;
            StringWriter written = new StringWriter();
            Console.SetOut(written);
            Thread.Sleep(2500);
            Console.SetOut(console);
            Assert.Equal("", written.ToString());
        }

        private static ToolStripItem TrayMenuItem(string text)
        {
            NotifyIcon trayIcon = (NotifyIcon)typeof(App).GetField("trayIcon", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            return trayIcon.ContextMenuStrip.Items.Cast<ToolStripItem>().Single(item => item.Text == text);
        }
    }

    public class StartAndSettingsTests
    {
        [Fact]
        public void JobFolders_AreCheckedAtTheIntervalOfTheOptions()
        {
            string root = Path.Combine(Path.GetTempPath(), "JobManager.Tests." + Guid.NewGuid().ToString("N"));
            RunningProgram.WriteSettings(root, 4000);
            // The machines as App.Start makes them, after reading the settings.
            UtilityFunctions.ReadIniFile();
            MachinesManager machines = new MachinesManager();
            try
            {
                string folder = RunningProgram.MakeJob("Job6", "DWX-52DC-1", true, "crown6.prn");
                // Checked every second, the folder would be sent and archived by now.
                Thread.Sleep(2500);
                Assert.True(Directory.Exists(folder));
                RunningProgram.WaitFor(() => !Directory.Exists(folder));
            }
            finally
            {
                machines.Destroy();
                Directory.Delete(root, true);
            }
        }

        [Fact]
        public void LicenceCheck_RefusesEvenBesideALicenceFile()
        {
            string licenceFile = Path.Combine(Path.GetDirectoryName(typeof(Protection).Assembly.Location), "UKDF0001.lkd");
            File.WriteAllText(licenceFile, "");
            try
            {
                Assert.False(Protection.CheckLicences(1, 1, 0, 1, "JobManager"));
                Assert.Equal(new[] { 0, 0, 0 }, new[] { Protection.LicenceDays, Protection.LicenceLevel, Protection.DongleNumber });
            }
            finally
            {
                File.Delete(licenceFile);
            }
        }

        [Fact]
        public void IniSettings_RoundTripAndMakeTheFolders()
        {
            UtilityFunctions.ReadIniFile();
            UtilityFunctions.cncDirectory = "RoundTrip_CNC";
            UtilityFunctions.checkFolderTimeout = 12000;
            UtilityFunctions.exitApplicationChoice = UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication;
            DateTime written = UtilityFunctions.LastAccessTime = new DateTime(2020, 1, 2, 3, 4, 5, DateTimeKind.Local);
            UtilityFunctions.WriteIniFile(false);

            UtilityFunctions.checkFolderTimeout = 0;
            UtilityFunctions.exitApplicationChoice = UtilityFunctions.ExitApplicationDefaultChoice.RunInBackground;
            UtilityFunctions.LastAccessTime = DateTime.MinValue;
            UtilityFunctions.ReadIniFile();

            Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RoundTrip_CNC"), UtilityFunctions.cncDirectory);
            Assert.True(Directory.Exists(UtilityFunctions.cncDirectory));
            Assert.Equal(12000, UtilityFunctions.checkFolderTimeout);
            Assert.Equal(UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication, UtilityFunctions.exitApplicationChoice);
            Assert.Equal(written, UtilityFunctions.LastAccessTime);
        }
    }
}
