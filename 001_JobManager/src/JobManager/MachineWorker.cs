/*
 * Polls a job folder for job subfolders, lets each worker claim one, and sends the claimed
 * folder's .prn files through this worker's MachineController. The job data, picture and
 * machining-information files are copied to a folder of the same name under
 * UtilityFunctions.cncDestinationDirectory, the archive. Two System.Timers.Timer instances drive
 * the work: the reader timer runs a read pass on every tick, and the timeout timer, started once a
 * folder is claimed, runs the archive pass that moves what is left and deletes the folder. Claims
 * live in a list shared with whoever created the worker and are locked on every access.
 * m_currentDirectory equal to UtilityFunctions.cncDirectory means no folder is claimed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Timers;
using System.IO;
using System.Windows;
using System.Diagnostics;

namespace JobManager
{
    /// <summary>
    /// Timer callbacks arrive on thread-pool threads, so ticks can overlap;
    /// m_WorkerThreadReaderMutex makes one worker's read passes and archive passes run one at a
    /// time.
    /// </summary>
    class MachineWorker
    {
        #region Log parameters
        
        /// <summary>
        /// Path of the log file shared by every worker in the process: a LAB folder under the temp
        /// path, then a subfolder named after the running process.
        /// </summary>
        static string logFileName = Path.GetTempPath() + "LAB\\" + Process.GetCurrentProcess().ProcessName + "\\MachineManager.log";
        /// <summary>
        /// Counts log entries dropped because the writer lock was not granted within 100 ms; raised
        /// through Interlocked because writers on different threads can fail at the same moment.
        /// </summary>
        static int writerTimeouts = 0;
        /// <summary>
        /// Static, so it orders appends from every worker in the process, not only this one.
        /// </summary>
        static ReaderWriterLock m_readerWriterLock = new ReaderWriterLock();
        #endregion Log parameters

        /// <summary>
        /// Folders claimed by workers; this is the list passed in by the creator, kept by reference
        /// and locked around each access so holders of the same list see one consistent set of
        /// claims.
        /// </summary>
        List<string> m_blockedObjectList;
        /// <summary>
        /// Folders this worker found were not for its machine; private to the worker, not locked,
        /// and pruned by CleanJumpList once a folder is gone from the job folder.
        /// </summary>
        List<string> m_jumpObjectList;
        private Thread m_ThreadWorkerReaderFolder;
        private Thread m_ThreadWorkerFolderTimeout;
        private System.Timers.Timer m_WorkerTimer;
        private System.Timers.Timer m_WorkerReaderTimeout;
        /// <summary>
        /// Held for a whole read pass and for a whole archive pass so the two never interleave; a
        /// Mutex is owned per thread and re-entrant, which lets WorkerReadFolder call
        /// WorkerTimeoutFunction while holding it.
        /// </summary>
        private Mutex m_WorkerThreadReaderMutex = new Mutex();
        /// <summary>
        /// Only WorkerTimeoutFunction takes this, and always after the reader mutex.
        /// </summary>
        private Mutex m_WorkerThreadTimeoutMutex = new Mutex();
        private MachineController m_machineController;
        /// <summary>
        /// The job folder itself is the idle marker; any other value is the full path of the
        /// claimed subfolder.
        /// </summary>
        private string m_currentDirectory = UtilityFunctions.cncDirectory;
        private UtilityFunctions.CancelRequired m_cancelRequested = UtilityFunctions.cancelRequested;
        
        /// <summary>
        /// Builds this worker's own MachineController from the one given, then runs LoadDefault and
        /// CreateController("") on it before any timer exists.
        /// </summary>
        public MachineWorker(List<string> blockedObjectList, MachineController machineController)
        {
            m_blockedObjectList = blockedObjectList;
            m_machineController = new MachineController(machineController);
            m_jumpObjectList = new List<string>();
            m_machineController.LoadDefault();
            m_machineController.CreateController("");
        }

        public static void WriteLogFileSync(string _whatToWrite)
        {
            try
            {
                m_readerWriterLock.AcquireWriterLock(100); // msec
                try
                {
                    if (!File.Exists(logFileName))
                        File.Create(logFileName).Close();
                    TextWriter tw = File.AppendText(logFileName);
                    // Entry layout: a newline, a row of # signs, a newline, a space, DateTime.Now,
                    // the managed thread id, then the text. No newline is written at the end, so
                    // the next entry's leading newline closes this one.
                    TextWriter.Synchronized(tw).Write(string.Format("{0}#########################{0} {1} - THREAD ID: {2}: {3}", Environment.NewLine, DateTime.Now, Thread.CurrentThread.ManagedThreadId, _whatToWrite));
                    tw.Close();
                }
                finally
                {
                    // The release sits in finally so a failed write never leaves the static lock
                    // held, which would make every later writer in the process time out.
                    m_readerWriterLock.ReleaseWriterLock();
                }
            }
            catch (ApplicationException)
            {
                // ignore write timeout exceptions
                Interlocked.Increment(ref writerTimeouts);
            }
        }

        /// <summary>
        /// Returns the controller built in the constructor, not the instance that was passed in.
        /// </summary>
        public MachineController _machController
        {
            get { return m_machineController; }
        }

        /// <summary>
        /// Stops both timers first so no new tick starts work, then aborts the two starter threads,
        /// which end as soon as their timer exists. A tick already inside a pass is not waited for.
        /// FreeDefault runs only when freeLibrary is set and DeleteController returns true. Both
        /// timers must already have been built by the StartThread threads.
        /// </summary>
        public void Destroy(bool freeLibrary)
        {
            m_WorkerTimer.Stop();
            m_WorkerReaderTimeout.Stop();
            m_ThreadWorkerReaderFolder.Abort();
            m_ThreadWorkerFolderTimeout.Abort();
            if (m_machineController.DeleteController() && freeLibrary)
                m_machineController.FreeDefault();
        }

        private void StartWorkerReaderFolder()
        {
            // AutoReset already defaults to true, so the timer repeats every checkCncFolderTimer
            // milliseconds from the moment Enabled is set; this thread then returns.
            m_WorkerTimer = new System.Timers.Timer(UtilityFunctions.checkCncFolderTimer);
            m_WorkerTimer.Elapsed += WorkerReaderFunction;
            m_WorkerTimer.Enabled = true;
            m_WorkerTimer.AutoReset = true;
        }

        private void StartTimeout()
        {
            // Created stopped. WorkerReadFolder starts it when it begins work on a claimed folder,
            // and WorkerTimeoutFunction stops it after archiving.
            m_WorkerReaderTimeout = new System.Timers.Timer(UtilityFunctions.checkFolderTimeout);
            m_WorkerReaderTimeout.Elapsed += WorkerTimeoutFunction;
            m_WorkerReaderTimeout.Enabled = false;
            m_WorkerReaderTimeout.AutoReset = true;
        }

        /// <summary>
        /// Overlapping ticks queue on the reader mutex. The Enabled check after the wait drops
        /// ticks that were already queued when Destroy stopped the timer.
        /// </summary>
        private void WorkerReaderFunction(object source, ElapsedEventArgs e)
        {
            m_WorkerThreadReaderMutex.WaitOne();
            if (!m_WorkerTimer.Enabled)
            {
                m_WorkerThreadReaderMutex.ReleaseMutex();
                return;
            }
            WorkerReadFolder();
            m_WorkerThreadReaderMutex.ReleaseMutex();
        }

        /// <summary>
        /// Archive pass. Each top-level file is moved into the archive folder of the same name,
        /// replacing any file already there; then the folder is deleted, the claim is released and
        /// the timeout timer stops. WorkerReadFolder also calls this directly while it holds the
        /// reader mutex. The re-entrant WaitOne lets that same thread through, and the two releases
        /// in finally balance the two waits. The event arguments are never read, so null is
        /// accepted.
        /// </summary>
        private void WorkerTimeoutFunction(object source, ElapsedEventArgs e)
        {
            m_WorkerThreadReaderMutex.WaitOne();
            m_WorkerThreadTimeoutMutex.WaitOne();
            // Any exception ends the pass silently; files moved so far stay moved and the claim
            // stays held, so a later pass tries again.
            try
            {
                if (UtilityFunctions.logToFile)
                    WriteLogFileSync(string.Format("MACHINE NAME:{0} - Timeout raised for the folder {1}", m_machineController._machineName, m_currentDirectory));

                // On an idle worker only the log line above is written, and the timer, if running,
                // keeps ticking.
                if (m_currentDirectory != UtilityFunctions.cncDirectory)
                {
                    DirectoryInfo actualFolder = new DirectoryInfo(m_currentDirectory);
                    FileInfo[] allFiles = actualFolder.GetFiles("*.*");
                    foreach (FileInfo fileInfo in allFiles)
                    {
                        // A .prn file whose difference from UtilityFunctions.LastAccessTime is
                        // zero or more stops the pass. Files moved before it stay moved, while the
                        // folder, the claim and the timer are left as they are. The return still
                        // goes through finally, so both mutexes are released.
                        if (fileInfo.Extension == ".prn" && UtilityFunctions.GetDifferencesBetweenDateTimes(fileInfo.LastWriteTime, UtilityFunctions.LastAccessTime) >= 0)
                            return;

                        if (!Directory.Exists(UtilityFunctions.cncDestinationDirectory + "\\" + actualFolder.Name))
                            Directory.CreateDirectory(UtilityFunctions.cncDestinationDirectory + "\\" + actualFolder.Name);

                        string fileToMove = UtilityFunctions.cncDestinationDirectory + "\\" + actualFolder.Name + "\\" + fileInfo.Name;
                        fileInfo.Attributes = FileAttributes.Normal;
                        // An earlier archived file with the same name is replaced; its attributes
                        // are reset first so a read-only copy can be deleted.
                        if (File.Exists(fileToMove))
                        {
                            File.SetAttributes(fileToMove, FileAttributes.Normal);
                            File.Delete(fileToMove);
                        }

                        File.Move(fileInfo.FullName, fileToMove);
                    }
                    // The delete is recursive, so subfolders and anything in them go too; only
                    // top-level files were moved.
                    Directory.Delete(m_currentDirectory, true);
                    // Release order: drop the claim under the shared lock, reset the idle marker,
                    // stop the timer; the next read pass then searches for a new folder.
                    lock (m_blockedObjectList)
                    {
                        m_blockedObjectList.Remove(m_currentDirectory);
                    }
                    m_currentDirectory = UtilityFunctions.cncDirectory;
                    m_WorkerReaderTimeout.Stop();
                }
            }
            catch (Exception)
            { }
            finally
            {
                m_WorkerThreadTimeoutMutex.ReleaseMutex();
                m_WorkerThreadReaderMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// One read pass, run from WorkerReaderFunction with the reader mutex held. It checks the
        /// machine, claims a folder if idle, prunes the jump list and carries out a pending cancel.
        /// It then sends or copies the claimed folder's files and archives the folder when it is
        /// done. Any exception ends the pass with no log line, and whatever state was changed
        /// before it stays changed.
        /// </summary>
        private void WorkerReadFolder()
        {
            try
            {
                if (UtilityFunctions.logToFile)
                    WriteLogFileSync(string.Format("MACHINE NAME:{0} - Read folder event raised. Current folder: {1}", m_machineController._machineName, m_currentDirectory));

                // An unavailable machine (see IsMachineAvailable) skips the whole pass, including
                // cancel handling and the ini re-read.
                if (!IsMachineAvailable())
                {
                    if (UtilityFunctions.logToFile)
                        WriteLogFileSync(string.Format("MACHINE NAME:{0} - Machine not available", m_machineController._machineName));
                    return;
                }

                DirectoryInfo directoryInformation = new DirectoryInfo(UtilityFunctions.cncDirectory);
                // GetDirectories lists only immediate subfolders; with none, the pass ends here,
                // before cancel handling and ReadIniFile.
                DirectoryInfo[] allDirectories = directoryInformation.GetDirectories("*.*");
                //No files
                if (allDirectories.Length == 0)
                    return;

                //If there is not a file in the machine, let's searh for a new one
                // (a claimed folder that is gone, archived by another worker's cancel pass, counts as
                // none, and its claim is let go, so a folder made again under its name is claimed)
                if (m_currentDirectory == UtilityFunctions.cncDirectory || !Directory.Exists(m_currentDirectory))
                {
                    lock (m_blockedObjectList)
                    {
                        m_blockedObjectList.Remove(m_currentDirectory);
                    }
                    m_currentDirectory = UtilityFunctions.cncDirectory;
                    // The first subfolder in GetDirectories order wins if it passes three tests.
                    // Its full path must be in neither the claim list nor this worker's jump list,
                    // both compared case-insensitively, and must not contain "_temp" anywhere. If
                    // no subfolder qualifies, the worker stays idle.
                    foreach (DirectoryInfo directory in allDirectories)
                    {
                        lock (m_blockedObjectList)
                        {
                            if (m_blockedObjectList.FindIndex(x => string.Compare(x, directory.FullName, true) == 0) == -1 &&
                                m_jumpObjectList.FindIndex(x => string.Compare(x, directory.FullName, true) == 0) == -1)
                            {
                                if (!directory.FullName.Contains("_temp"))
                                {
                                    m_currentDirectory = directory.FullName;
                                    // A leftover archive folder with the same name is removed
                                    // before claiming, so the archive holds only files from this
                                    // run.
                                    string destinationDirectory = UtilityFunctions.cncDestinationDirectory + "\\" + directory.Name;
                                    if (Directory.Exists(destinationDirectory))
                                    {
                                        Directory.Delete(destinationDirectory, true);
                                    }
                                    // The claim is added inside the same lock as the check, so two
                                    // workers sharing the list cannot both pass the check for one
                                    // folder.
                                    m_blockedObjectList.Add(m_currentDirectory);
                                    break;
                                }
                            }
                        }
                    }
                }

                // Runs on every pass that finds subfolders, so a skipped folder that is deleted
                // and later made again is looked at afresh.
                CleanJumpList();

                if (m_cancelRequested.isRequired)
                {
                    if (UtilityFunctions.logToFile)
                        WriteLogFileSync(string.Format("MACHINE NAME:{0} - Cancel required", m_machineController._machineName));

                    // The folders named by UtilityFunctions.cancelRequested, relative to the job
                    // folder, are moved into the archive and then deleted; one that is gone (listed
                    // once for each of its queued jobs, or archived already) is skipped. The claim
                    // is let go only when its folder was cancelled: a worker whose folder is not in
                    // the list keeps it and goes on with it.
                    for (int i = 0; i < UtilityFunctions.cancelRequested.FolderCount(); i++)
                    {
                        string directoryToCancel = UtilityFunctions.cncDirectory + "\\" + UtilityFunctions.cancelRequested.GetFolder(i);
                        if (!Directory.Exists(directoryToCancel))
                            continue;
                        DirectoryInfo actualFolder = new DirectoryInfo(directoryToCancel);
                        // Only top-level files are moved, and the recursive delete below removes
                        // the rest. Unlike WorkerTimeoutFunction, this pass does not wait for a
                        // recent .prn file.
                        FileInfo[] allFiles = actualFolder.GetFiles();

                        string destinationDirectory = UtilityFunctions.cncDestinationDirectory + "\\" + UtilityFunctions.cancelRequested.GetFolder(i);
                        if (!Directory.Exists(destinationDirectory))
                            Directory.CreateDirectory(destinationDirectory);

                        foreach (FileInfo fileInfo in allFiles)
                        {
                            string fileToMove = destinationDirectory + "\\" + fileInfo.Name;
                            if (File.Exists(fileToMove))
                            {
                                File.SetAttributes(fileToMove, FileAttributes.Normal);
                                File.Delete(fileToMove);
                            }

                            File.Move(fileInfo.FullName, fileToMove);
                        }
                        Directory.Delete(directoryToCancel, true);
                    }
                    if (!Directory.Exists(m_currentDirectory))
                    {
                        lock (m_blockedObjectList)
                        {
                            m_blockedObjectList.Remove(m_currentDirectory);
                        }
                        m_currentDirectory = UtilityFunctions.cncDirectory;
                    }
                    // The list is cleared and the flag reset only after every listed folder has
                    // been handled in this pass.
                    m_cancelRequested.ClearFolders();
                    m_cancelRequested.isRequired = false;
                    if (m_currentDirectory == UtilityFunctions.cncDirectory)
                    {
                        m_WorkerReaderTimeout.Stop();
                        // m_currentDirectory is the idle marker here, so this direct call only
                        // writes the timeout log line.
                        WorkerTimeoutFunction(new object(), null);
                    }
                }
                
                if (m_currentDirectory != UtilityFunctions.cncDirectory)
                {
                    bool endOfSequence = false;
                    bool timeout = false;
                    bool isForThisMachine = false;

                    // The timer starts on the first pass that works on the folder and is left
                    // running on later passes, so the archive pass first ticks checkFolderTimeout
                    // milliseconds after that.
                    if (!m_WorkerReaderTimeout.Enabled)
                        m_WorkerReaderTimeout.Start();

                    directoryInformation = new DirectoryInfo(m_currentDirectory);
                    // Top-level files only. An empty folder sets endOfSequence, but with no
                    // machining file it still counts as not for this machine below.
                    FileInfo[] allFiles = directoryInformation.GetFiles("*.*");
                    
                    //No files
                    if (allFiles.Length == 0)
                        endOfSequence = true;
                    
                    //Search for a machining information file
                    string machiningfileToCheck = directoryInformation.FullName + "\\" + UtilityFunctions.machiningInformationFilename;
                    if (File.Exists(machiningfileToCheck))
                    {
                        if (UtilityFunctions.logToFile)
                            WriteLogFileSync(string.Format("MACHINE NAME:{0} - Reading {1} file", m_machineController._machineName, machiningfileToCheck));
                        string[] machiningFileLines = File.ReadAllLines(machiningfileToCheck);
                        
                        // Finds lines containing "Machine Name: " in any case. The name is what
                        // follows the first colon on that line, trimmed, so "Machine Name:
                        // Router1 " gives "Router1", compared with _machineName
                        // case-insensitively. Any matching name line is enough, and it stops the
                        // scan, so an EndOfSequence line after it is not seen here. An
                        // EndOfSequence line before it (whole line, any case) sets endOfSequence.
                        foreach (string machiningLine in machiningFileLines)
                        {
                            //Is the machine name row?
                            if (machiningLine.IndexOf("Machine Name: ", StringComparison.OrdinalIgnoreCase) != -1)
                            {
                                string machineNameToCheck = "";
                                machineNameToCheck = machiningLine.Substring(machiningLine.IndexOf(':') + 1);
                                machineNameToCheck = machineNameToCheck.Trim();
                                if (UtilityFunctions.logToFile)
                                    WriteLogFileSync(string.Format("MACHINE NAME:{0} - file is for {1}", m_machineController._machineName, machineNameToCheck));
                                if (string.Compare(machineNameToCheck, m_machineController._machineName, StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    isForThisMachine = true;
                                    break;
                                }
                            }
                            else if (string.Compare(machiningLine, "EndOfSequence", StringComparison.OrdinalIgnoreCase) == 0)
                                endOfSequence = true;
                        }
                    }
                    else
                    {
                        // Without a machining file, a non-empty folder whose LastWriteTime gives a
                        // negative difference is archived at once. The worker is then idle, and
                        // the not-for-this-machine branch below only puts the job folder itself on
                        // the jump list. CleanJumpList drops that entry on the next pass because
                        // the job folder is not one of its own subfolders.
                        if ((allFiles.Length > 0) && (UtilityFunctions.GetDifferencesBetweenDateTimes(directoryInformation.LastWriteTime, UtilityFunctions.LastAccessTime) < 0))
                        {
                            m_WorkerReaderTimeout.Stop();
                            WorkerTimeoutFunction(new object(), null);
                        }
                    }
                        

                    if (isForThisMachine)
                    {
                        // A complete job is exactly three files: the job data file, the picture
                        // file and a machining file with an EndOfSequence line, with names
                        // compared case-sensitively. Any other file count leaves endOfSequence as
                        // set above.
                        if (allFiles.Count() == 3)
                        {
                            bool dataFileFound = false;
                            bool pictureFileFound = false;
                            bool machiningReady = false;

                            foreach (FileInfo fileInfo in allFiles)
                            {
                                if (fileInfo.Name == UtilityFunctions.jobDataFilename)
                                    dataFileFound = true;

                                if (fileInfo.Name == UtilityFunctions.pictureFilename)
                                    pictureFileFound = true;

                                if (fileInfo.Name == UtilityFunctions.machiningInformationFilename)
                                {
                                    foreach (string line in File.ReadAllLines(fileInfo.FullName))
                                    {
                                        if (string.Compare(line, "EndOfSequence", StringComparison.OrdinalIgnoreCase) == 0)
                                            machiningReady = true;
                                    }
                                }
                            }

                            if (dataFileFound && pictureFileFound && machiningReady)
                                endOfSequence = true;
                        }
                       
                        
                        
                        // Files are handled in GetFiles order. The first file whose LastWriteTime
                        // gives a negative difference sets timeout and stops the loop, and files
                        // before it have already been sent or copied.
                        for (int i = 0; i < allFiles.Length; i++)
                        {
                            FileInfo fileInfo = allFiles[i];
                            if (UtilityFunctions.GetDifferencesBetweenDateTimes(fileInfo.LastWriteTime, UtilityFunctions.LastAccessTime) < 0)
                            {
                                timeout = true;
                                if (UtilityFunctions.logToFile)
                                    WriteLogFileSync(string.Format("MACHINE NAME:{0} - file to NOT send for time difference: {1}", m_machineController._machineName, fileInfo));
                                break;
                            }
                            if (UtilityFunctions.logToFile)
                                WriteLogFileSync(string.Format("MACHINE NAME:{0} - file to send for time difference: {1}", m_machineController._machineName, fileInfo));
                            //If it's a ".prn" file, it has to be sent
                            if (fileInfo.Extension == ".prn")
                            {
                                // Any archived copy with this name is deleted before the send is
                                // tried.
                                string destinationFolder = UtilityFunctions.cncDestinationDirectory + "\\" + directoryInformation.Name;
                                if (!Directory.Exists(destinationFolder))
                                    Directory.CreateDirectory(destinationFolder);
                                destinationFolder = destinationFolder + "\\" + fileInfo.Name;

                                if (File.Exists(destinationFolder))
                                {
                                    File.SetAttributes(destinationFolder, FileAttributes.Normal);
                                    File.Delete(destinationFolder);
                                }
                                
                                bool sendFile = false;
                                if (!timeout)
                                {
                                    sendFile = m_machineController.OutputFile(fileInfo.FullName);
                                    if (sendFile)
                                    {
                                        if (UtilityFunctions.logToFile)
                                            WriteLogFileSync(string.Format("MACHINE NAME:{0} - file sent: {1}", m_machineController._machineName, fileInfo));
                                        // After a successful send, waits one second, then checks
                                        // once a second until IsFileLocked reports the file free,
                                        // so the move does not hit a file still held open; there
                                        // is no upper bound on the wait.
                                        Thread.Sleep(1000);

                                        while (UtilityFunctions.IsFileLocked(fileInfo))
                                            Thread.Sleep(1000);

                                        File.Move(fileInfo.FullName, destinationFolder);
                                    }
                                    else
                                    {
                                        // A failed send sets timeout, so later .prn files in this
                                        // pass are not sent, the named files are not copied, and
                                        // the folder goes to the archive pass. MessageBox.Show is
                                        // modal: this timer thread waits while holding the reader
                                        // mutex, and later read and archive ticks wait with it
                                        // until the box is dismissed.
                                        timeout = true;
                                        System.Windows.Forms.MessageBox.Show(string.Format("{0}: {1}", Properties.Resources.Generics_UnableToSendData, fileInfo.FullName), Properties.Resources.Generics_ApplicationName);
                                        if (UtilityFunctions.logToFile)
                                            WriteLogFileSync(string.Format("MACHINE NAME:{0} - unable to send file: {1}", m_machineController._machineName, fileInfo));
                                    }
                                }
                            }
                            //Job data, picture and machining files are copied
                            else if (fileInfo.Name == UtilityFunctions.jobDataFilename ||
                                     fileInfo.Name == UtilityFunctions.pictureFilename ||
                                     fileInfo.Name == UtilityFunctions.machiningInformationFilename)
                            {
                                // These three files are copied rather than moved, so the machining
                                // file is still there for the next pass's name check. The archive
                                // pass later moves them over these copies. Files with any other
                                // name are only moved by the archive pass.
                                if (!timeout)
                                {
                                    string destinationFolder = UtilityFunctions.cncDestinationDirectory + "\\" + directoryInformation.Name;
                                    if (!Directory.Exists(destinationFolder))
                                        Directory.CreateDirectory(destinationFolder);
                                    destinationFolder = destinationFolder + "\\" + fileInfo.Name;

                                    if (File.Exists(destinationFolder))
                                    {
                                        File.SetAttributes(destinationFolder, FileAttributes.Normal);
                                        File.Delete(destinationFolder);
                                    }
                                       
                                    File.Copy(fileInfo.FullName, destinationFolder);
                                }
                            }
                        }
                        // A complete job, a file with a negative difference or a failed send ends
                        // work on the folder: the timer is stopped, then the archive pass runs on
                        // this thread. If a recent .prn is still there, that pass returns without
                        // archiving, and the next read pass starts the timer again.
                        if(endOfSequence | timeout)
                        {
                            m_WorkerReaderTimeout.Stop();
                            WorkerTimeoutFunction(new object(), null);
                        }
                    }
                    else
                    {
                        // Not for this machine: the claim is released for other workers, and the
                        // folder goes on this worker's jump list. This worker then skips it for as
                        // long as it exists in the job folder. The timeout timer keeps running,
                        // and its ticks only log while the worker is idle.
                        lock (m_blockedObjectList)
                        {
                            m_blockedObjectList.Remove(m_currentDirectory);
                        }
                        m_jumpObjectList.Add(m_currentDirectory);
                        m_currentDirectory = UtilityFunctions.cncDirectory;
                    }
                }
                // Runs at the end of every pass that got past the empty-folder check; an earlier
                // exception skips it.
                UtilityFunctions.ReadIniFile();
                
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Drops jump-list entries whose folder is no longer an immediate subfolder of the job
        /// folder, comparing full paths case-insensitively. After RemoveAt the index steps back so
        /// the entry that moved into slot i is checked: with [A, B] and A gone, i goes 0, -1, 0,
        /// and B is checked next.
        /// </summary>
        private void CleanJumpList()
        {
            DirectoryInfo jobDir = new DirectoryInfo(UtilityFunctions.cncDirectory);

            for (int i = 0; i < m_jumpObjectList.Count; ++i)
            {
                bool toRemove = true;
                foreach (DirectoryInfo dir in jobDir.GetDirectories())
                {
                    if (string.Compare(dir.FullName, m_jumpObjectList[i], true) == 0)
                    {
                        toRemove = false;
                        break;
                    }
                }
                if (toRemove)
                {
                    m_jumpObjectList.RemoveAt(i);
                    --i;
                }
            }
        }
        /// <summary>
        /// True only when the simple status is none of offline, error or cover open and the
        /// operation status is none of offline, initial, error, maintenance or canceling. The
        /// operation status is not read when the simple status already rules the machine out. Raw
        /// uint codes are compared with the controller's mapping of each enum value.
        /// </summary>
        private bool IsMachineAvailable()
        {
            uint simpleStatus = m_machineController.GetSimpleStatus();
            if ((simpleStatus != m_machineController.GetSimpleStatusEnum(MachineController.MachineSimpleStatusEnum.SIMPLESTATUS_OFFLINE)) &&
                (simpleStatus != m_machineController.GetSimpleStatusEnum(MachineController.MachineSimpleStatusEnum.SIMPLESTATUS_ERROR)) &&
                (simpleStatus != m_machineController.GetSimpleStatusEnum(MachineController.MachineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN)))
            {
                uint operationStatus = m_machineController.GetOperationStatus();

                if ((operationStatus != m_machineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_OFFLINE)) &&
                    (operationStatus != m_machineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_INITIAL)) &&
                    (operationStatus != m_machineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_ERROR)) &&
                    (operationStatus != m_machineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE)) &&
                    (operationStatus != m_machineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_CANCELING)))
                    return true;
                else
                    return false;
            }
            else
                return false;
        }

        /// <summary>
        /// Returns true when some whole line of the file equals machineName, ignoring case, and
        /// stops reading at the first match; unlike the scan in WorkerReadFolder it looks for no
        /// "Machine Name:" prefix.
        /// </summary>
        private bool CheckIfFilesAreForTheMachine(string machiningFileToCheck, string machineName)
        {
            bool IsForTheMachine = false;
            string line = "";

            StreamReader file = new StreamReader(machiningFileToCheck);
            while ((line = file.ReadLine()) != null)
            {
                if (string.Compare(line, machineName, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    IsForTheMachine = true;
                    break;
                }
            }
            file.Close();

            return IsForTheMachine;
        }
        /// <summary>
        /// Start thread
        /// </summary>
        public void StartThread()
        {
            // Each thread only builds its timer and ends; the timer callbacks then run on
            // thread-pool threads.
            m_ThreadWorkerReaderFolder = new Thread(new ThreadStart(StartWorkerReaderFolder));
            m_ThreadWorkerReaderFolder.Name = string.Format("ThreadWorkerReaderFolder {0}", m_machineController._machineName);
            m_ThreadWorkerReaderFolder.Start();

            m_ThreadWorkerFolderTimeout = new Thread(new ThreadStart(StartTimeout));
            m_ThreadWorkerFolderTimeout.Name = string.Format("ThreadWorkerFolderTimeout{0}", m_machineController._machineName);
            m_ThreadWorkerFolderTimeout.Start();
            
        }

        public void Restart()
        {
            // Builds fresh threads and timers exactly as StartThread does. The previous timers are
            // not stopped here, so Destroy's Stop calls are what keep them from ticking alongside
            // the new ones.
            m_ThreadWorkerReaderFolder = new Thread(new ThreadStart(StartWorkerReaderFolder));
            m_ThreadWorkerReaderFolder.Name = string.Format("ThreadWorkerReaderFolder {0}", m_machineController._machineName);
            m_ThreadWorkerReaderFolder.Start();

            m_ThreadWorkerFolderTimeout = new Thread(new ThreadStart(StartTimeout));
            m_ThreadWorkerFolderTimeout.Name = string.Format("ThreadWorkerFolderTimeout{0}", m_machineController._machineName);
            m_ThreadWorkerFolderTimeout.Start();
        }
    }
}
