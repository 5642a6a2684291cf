using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace JobManager
{
    /// <summary>
    /// Settings, shared state and helpers of the whole program. The settings live in a plain INI file
    /// beside the program (JobManager.ini, one "Key=Value" a line); relative folders in it are taken
    /// from the program's folder, and both folders are made when missing. The job-data readers and the
    /// time and picture helpers are ToolAdministrator's.
    /// </summary>
    public static class UtilityFunctions
    {
        public enum ExitApplicationDefaultChoice
        {
            RunInBackground,
            ExitApplication
        }

        /// <summary>
        /// The folders the dialog asks the workers to archive after the machine's queue was cancelled.
        /// </summary>
        public class CancelRequired
        {
            private readonly List<string> m_folders;

            public CancelRequired(bool isRequired, List<string> folders)
            {
                this.isRequired = isRequired;
                m_folders = folders;
            }

            public bool isRequired { get; set; }
            public void AddFolder(string folder) => m_folders.Add(folder);
            public int FolderCount() => m_folders.Count;
            public string GetFolder(int index) => m_folders[index];
            public void ClearFolders() => m_folders.Clear();
        }

        private static readonly string iniFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JobManager.ini");
        private static readonly object iniLock = new object();

        public static string cncDirectory;
        public static string cncDestinationDirectory;
        public static string pictureFilename;
        public static string machiningInformationFilename;
        public static double checkCncFolderTimer;
        public static double checkFolderTimeout;
        public static bool logToFile;
        public static bool showMachInfoOnStartup;
        public static ExitApplicationDefaultChoice exitApplicationChoice;
        public static bool isExitApplicationChoiceDefaultSet;
        /// <summary>
        /// Job files written before this time are not sent but archived (MachineWorker).
        /// </summary>
        public static DateTime LastAccessTime;

        public static bool isCurrentMachiningDialogShown;
        public static bool isOptionsWindowAlreadyShown;
        public static MachiningList machList = new MachiningList();
        public static CancelRequired cancelRequested = new CancelRequired(false, new List<string>());
        public static MachinesManager m_machinesManager;

        /// <summary>
        /// The job-data file name is the one ToolAdministrator's job-data readers use.
        /// </summary>
        public static string jobDataFilename
        {
            get => ToolAdministrator.UtilityFunctions.m_jobDataDefaultFilename;
            set => ToolAdministrator.UtilityFunctions.m_jobDataDefaultFilename = value;
        }

        public static void ReadIniFile()
        {
            Dictionary<string, string> values;
            lock (iniLock)
            {
                values = File.ReadAllLines(iniFileName).Where(line => line.Contains('='))
                    .ToDictionary(line => line.Substring(0, line.IndexOf('=')).Trim(), line => line.Substring(line.IndexOf('=') + 1).Trim());
            }
            cncDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, values["CncDirectory"]);
            cncDestinationDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, values["CncDestinationDirectory"]);
            jobDataFilename = values["JobDataFilename"];
            pictureFilename = values["PictureFilename"];
            machiningInformationFilename = values["MachiningInformationFilename"];
            checkCncFolderTimer = double.Parse(values["CheckCncFolderTimer"], CultureInfo.InvariantCulture);
            checkFolderTimeout = double.Parse(values["CheckFolderTimeout"], CultureInfo.InvariantCulture);
            logToFile = bool.Parse(values["LogToFile"]);
            showMachInfoOnStartup = bool.Parse(values["ShowMachInfoOnStartup"]);
            exitApplicationChoice = (ExitApplicationDefaultChoice)Enum.Parse(typeof(ExitApplicationDefaultChoice), values["ExitApplicationChoice"]);
            isExitApplicationChoiceDefaultSet = bool.Parse(values["IsExitApplicationChoiceDefaultSet"]);
            LastAccessTime = values["LastAccessTime"].Length == 0 ? DateTime.MinValue : DateTime.Parse(values["LastAccessTime"], CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            Directory.CreateDirectory(cncDirectory);
            Directory.CreateDirectory(cncDestinationDirectory);
        }

        /// <summary>
        /// Writes every setting. Every caller passes false, and nothing tells what true would change.
        /// </summary>
        public static void WriteIniFile(bool flag)
        {
            string[] lines =
            {
                "[JobManager]",
                "CncDirectory=" + cncDirectory,
                "CncDestinationDirectory=" + cncDestinationDirectory,
                "JobDataFilename=" + jobDataFilename,
                "PictureFilename=" + pictureFilename,
                "MachiningInformationFilename=" + machiningInformationFilename,
                "CheckCncFolderTimer=" + checkCncFolderTimer.ToString(CultureInfo.InvariantCulture),
                "CheckFolderTimeout=" + checkFolderTimeout.ToString(CultureInfo.InvariantCulture),
                "LogToFile=" + logToFile,
                "ShowMachInfoOnStartup=" + showMachInfoOnStartup,
                "ExitApplicationChoice=" + exitApplicationChoice,
                "IsExitApplicationChoiceDefaultSet=" + isExitApplicationChoiceDefaultSet,
                "LastAccessTime=" + (LastAccessTime == DateTime.MinValue ? "" : LastAccessTime.ToString("o", CultureInfo.InvariantCulture)),
            };
            lock (iniLock)
            {
                File.WriteAllLines(iniFileName, lines);
            }
        }

        public static void WriteLogFileSync(string whatToWrite) => MachineWorker.WriteLogFileSync(whatToWrite);

        /// <summary>
        /// True while another process holds the file open; a file that is gone (moved by a cancel) is not.
        /// </summary>
        public static bool IsFileLocked(FileInfo file)
        {
            try
            {
                file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close();
                return false;
            }
            catch (IOException)
            {
                return File.Exists(file.FullName);
            }
        }

        /// <summary>
        /// Seconds from b to a: negative when a is earlier than b.
        /// </summary>
        public static double GetDifferencesBetweenDateTimes(DateTime a, DateTime b) => (a - b).TotalSeconds;

        /// <summary>
        /// The machine names a job by the path that was sent: the part after the last folder separator.
        /// </summary>
        public static string GetJobNameWithoutFolderSpecification(string jobName) => jobName.Substring(jobName.LastIndexOfAny(new[] { '\\', '/' }) + 1);

        /// <summary>
        /// The archive folder of a job: the job's folder name under cncDestinationDirectory, where
        /// MachineWorker puts the job data and the picture.
        /// </summary>
        public static string GetMachiningDirectoryFromJobName(string jobName)
        {
            string jobFolder = jobName.Substring(0, Math.Max(jobName.LastIndexOfAny(new[] { '\\', '/' }), 0));
            return cncDestinationDirectory + "\\" + GetJobNameWithoutFolderSpecification(jobFolder);
        }

        /// <summary>
        /// The job's type from its line "&lt;job name&gt;: &lt;type&gt;" in the machining information file.
        /// </summary>
        public static string GetJobTypeInFileFromJobName(string machiningDirectory, string jobName)
        {
            string fileName = machiningDirectory + "\\" + machiningInformationFilename;
            if (!File.Exists(fileName))
                return "";
            using (StreamReader file = new StreamReader(fileName))
                return ToolAdministrator.UtilityFunctions.GetValueInFile(file, jobName + ":");
        }

        public static string GetTimeFromSeconds(uint seconds) => ToolAdministrator.UtilityFunctions.GetTimeFromSeconds(seconds);
        public static string GetStockTypeInFile(string machiningDirectory) => ToolAdministrator.UtilityFunctions.GetStockTypeInFile(machiningDirectory);
        public static string GetStockThicknessInFile(string machiningDirectory) => ToolAdministrator.UtilityFunctions.GetStockThicknessInFile(machiningDirectory);
        public static string GetPictureNameInFile(string machiningDirectory) => ToolAdministrator.UtilityFunctions.GetPictureNameInFile(machiningDirectory);
        public static System.Drawing.Bitmap getBitmapImageFromFilename(string fileName) => ToolAdministrator.UtilityFunctions.getBitmapImageFromFilename(fileName);
    }
}
