/*
 * Shows the live state of one selected machine: its status labels, the job it is cutting, a stock
 * preview picture and the queue of jobs, with done, current and waiting rows. The constructor
 * fills the machine list and runs SetUI once on the UI thread. It then starts a short-lived thread
 * that creates a one-second System.Timers.Timer, whose Elapsed handler, UpdateDataEvent, repeats
 * the same queries from a pool thread and routes every control write through small helpers that
 * re-invoke themselves on the UI thread. The static UpdateDataMutex serializes ticks with each
 * other and with the delete button's read of the shared UtilityFunctions.machList, and the
 * deleteNecessary flag passes a completed cancel to the next tick, which clears the view. Closing
 * stops and disposes the timer and may end the application.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Timers;
using System.Windows.Forms;


namespace JobManager
{
    public partial class CurrentMachiningDialog : Form
    {
        /// <summary>
        /// Set in CurrentMachiningDialog_FormClosing when the stored exit choice is
        /// ExitApplication, and read once in CurrentMachiningDialog_FormClosed, so the application
        /// exit runs only after the form has finished closing.
        /// </summary>
        private bool needToExitApplication = false;
        /// <summary>
        /// Raised on the UI thread by DeleteJobs_button_Click after a successful cancel. The next
        /// timer tick sees it and calls DeleteGUI instead of refreshing, and DeleteGUI lowers it
        /// again.
        /// </summary>
        private bool deleteNecessary = false;

        /// <summary>
        /// Runs only SetTimer and then ends; the timer it creates keeps raising Elapsed on
        /// thread-pool threads afterwards.
        /// </summary>
        private Thread RemaingTimeStatusThread;
        /// <summary>
        /// Static, so it is shared by every instance of the dialog. FormClosed sets it back to
        /// null, and machineName_comboBox_SelectedIndexChanged uses that null to tell whether the
        /// timer exists yet.
        /// </summary>
        private static System.Timers.Timer m_currentJobRemainingTimer;

        /// <summary>
        /// Zero-based position of the running job in the machine's processing list, as last
        /// reported by GetCurrentJobIndex. Both -1 and int.MaxValue are treated as no current job;
        /// every row is classified against this value.
        /// </summary>
        int m_currentJobIndex = -1;

        /// <summary>
        /// Held for the whole of each UpdateDataEvent tick and briefly by DeleteJobs_button_Click.
        /// A Mutex is owned by the thread that acquired it, so each WaitOne is paired with a
        /// ReleaseMutex on the same thread inside a finally block. A missed release would block
        /// every later tick on other threads.
        /// </summary>
        private static Mutex UpdateDataMutex = new Mutex();

        /// <summary>
        /// Placeholder controller of UNKNOWN type, replaced by the first combo box entry in the
        /// constructor. If no machine workers exist, the dialog keeps querying this placeholder.
        /// </summary>
        private MachineController m_currentMachineController = new MachineController(MachineController.MachineTypeEnum.UNKNOWN);

        // Constructor
        public CurrentMachiningDialog()
        {
            // Nothing is written to the log unless UtilityFunctions.logToFile is set; the same
            // guard wraps every log call in this class.
            if (UtilityFunctions.logToFile)
                UtilityFunctions.WriteLogFileSync(String.Format("CurrentMachiningDialog started"));

            // InitializeComponent must run first, because the string and grid setup below write to
            // the controls it creates.
            InitializeComponent();
            InitializeGUIStrings();

            // Column sizing, sort mode and alignment are fixed here, before SetUI adds any row.
            InitializeDialog();

            // reset the boolean to know if the current machining dialog is shown to the user
            UtilityFunctions.isCurrentMachiningDialogShown = true;

            /* Machine list */
            int machineController_count = UtilityFunctions.m_machinesManager.GetMachineWorkerCount();

            if (UtilityFunctions.logToFile)
                UtilityFunctions.WriteLogFileSync(String.Format("machine worker count: {0}", machineController_count));

            // Adds one combo entry per machine worker, in the manager's order. The Item wrapper
            // makes the combo display the machine name while keeping the controller itself.
            for (int i = 0; i < machineController_count; i++)
            {
                machineName_comboBox.Items.Add(new Item(UtilityFunctions.m_machinesManager.GetMachineControllerAt(i)));
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("Machine controller added: {0}", UtilityFunctions.m_machinesManager.GetMachineControllerAt(i)._machineName));
            }

            // Setting SelectedIndex raises SelectedIndexChanged, but that handler acts only when
            // the static timer is non-null. This instance's timer is created only after SetUI, so
            // the controller is also assigned directly here.
            if (machineName_comboBox.Items.Count > 0)
            {
                machineName_comboBox.SelectedIndex = 0;
                Item item = ((Item)(machineName_comboBox.Items[0]));
                m_currentMachineController = item._value;
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("Current machine: {0}", m_currentMachineController._machineName));
            }

            // First fill of the view, done synchronously on the UI thread before the timer exists,
            // so the dialog opens already showing data instead of the designer's empty fields.
            SetUI();

            // Start the thread to get the remaining time
            RemaingTimeStatusThread = new Thread(SetTimer);
            // The thread only builds and starts the timer; the first Elapsed event arrives about
            // one second later on a pool thread.
            RemaingTimeStatusThread.Start();
        }

        /// <summary>
        /// Updates the Labels (Text) to the selected language
        /// </summary>
        private void InitializeGUIStrings()
        {
            // Every visible text is replaced with a resource string, so labels, column headers and
            // buttons follow the resource culture instead of the designer's literal texts.
            this.Text = Properties.Resources.CurrentMachiningDialog_Title;
            currentMachiningInfo_GroupBox.Text = Properties.Resources.CurrentMachiningDialog_CurMachInfoGroupBox;
            jobName_Label.Text = Properties.Resources.CurrentMachiningDialog_JobName;
            jobType_Label.Text = Properties.Resources.CurrentMachiningDialog_JobType;
            jobPallet_Label.Text = Properties.Resources.CurrentMachiningDialog_Pallet;
            jobStockType_Label.Text = Properties.Resources.CurrentMachiningDialog_StockType;
            jobStockThickness_Label.Text = Properties.Resources.CurrentMachiningDialog_StockThickness;
            jobTool_Label.Text = Properties.Resources.CurrentMachiningDialog_Tool;
            jobRemainingTime_label.Text = Properties.Resources.CurrentMachiningDialog_RemainingTime;
            JobInfo_GroupBox.Text = Properties.Resources.CurrentMachiningDialog_JobsInformation;
            jobElapsedTime_Label.Text = Properties.Resources.CurrentMachiningDialog_ElapsedTime;
            jobEstimatedTime_Label.Text = Properties.Resources.CurrentMachiningDialog_EstimatedTime;
            machineName_Label.Text = Properties.Resources.CurrentMachiningDialog_MachineName;
            MachineStatusLabel.Text = Properties.Resources.CurrentMachiningDialog_MachineStatus;
            // The two status labels start as offline text until SetUI or the first tick writes the
            // controller's actual status and colour.
            MachineStatusInfo.Text = Properties.Resources.MachineStatusEvent_Offline;
            OperationStatusLabel.Text = Properties.Resources.CurrentMachiningDialog_OperationStatus;
            OperationStatusInfo.Text = Properties.Resources.OperationStatus_Offline;
            MachiningQueue_GroupBox.Text = Properties.Resources.CurrentMachiningDialog_MachiningQueueGroupBox;
            jobName_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_JobName;
            jobType_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_JobType;
            stockName_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_AdapterName;
            Pallet_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_Pallet;
            stockType_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_StockType;
            stockThickness_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_StockThickness;
            estimatedTime_machiningQueueColumn.HeaderText = Properties.Resources.CurrentMachiningDialog_EstimatedTime;
            DeleteJobs_button.Text = Properties.Resources.CurrentMachiningDialog_DeleteJobs;
            CloseDialog_Button.Text = Properties.Resources.CurrentMachiningDialog_CloseButton;
        }


        /// <summary>
        /// Set the parameters in order to get a timer to fire an UpdateDataEvent
        /// every Xsecond.
        /// </summary>
        private void SetTimer()
        {
            // Create a timer with a 1000 milliseconds interval (1 second).
            m_currentJobRemainingTimer = new System.Timers.Timer(1000);

            // Hook up the UpdateDataEvent callback for the Elapsed event.
            m_currentJobRemainingTimer.Elapsed += UpdateDataEvent;

            // Start the timer
            m_currentJobRemainingTimer.Enabled = true;

            // Have the timer fire repeated events
            m_currentJobRemainingTimer.AutoReset = true;

        }

        /// <summary>
        /// Function called in order to update the datas available in the GUI
        /// </summary>
        // source:System.Object, e:Elapsed event args
        private void UpdateDataEvent(Object source, ElapsedEventArgs e)
        {
            // Waits without a timeout. System.Timers.Timer can raise Elapsed again before an
            // earlier handler has returned, so a tick that starts while another tick or the delete
            // button holds the mutex waits until it is released.
            UpdateDataMutex.WaitOne();

            try
            {
                // local variables
                UInt32 jobCount = 0;
                UInt32 jobNameMaxLength = (UInt32)m_currentMachineController.GetGenericEnum(MachineController.MachineGenericEnum.JOB_NAME_MAX_LENGTH);

                // Refreshes the shared index field on every tick; the branches and row colouring
                // below all compare against this value.
                m_currentMachineController.GetCurrentJobIndex(ref m_currentJobIndex);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting current job index: {1}", m_currentMachineController._machineName, m_currentJobIndex));

                // machList is a shared static list that is emptied and rebuilt from scratch on
                // each tick, so while a tick runs it may hold only part of the queue.
                UtilityFunctions.machList.Clear();

                int currentSimpleStatus = (int)m_currentMachineController.GetSimpleStatus();
                // Read once per tick; the same value decides below whether the machine is
                // cancelling.
                int currentOperationStatus = (int)m_currentMachineController.GetOperationStatus();
                string stString = "";
                Color statusColor = Color.Red;

                // The controller turns the numeric status into display text and a colour through
                // the ref parameters. The same two variables are reused for the operation status
                // call below.
                m_currentMachineController.GetMachineStatusString(currentSimpleStatus, ref stString, ref statusColor);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting simple status: {1}", m_currentMachineController._machineName, stString));

                // Marshalled to the UI thread; the tick blocks here until the label has been
                // updated.
                SetLabelTextAndColor(stString, statusColor, MachineStatusInfo);
                m_currentMachineController.GetOperationStatusString(currentOperationStatus, ref stString, ref statusColor);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting operation status: {1}", m_currentMachineController._machineName, stString));

                SetLabelTextAndColor(stString, statusColor, OperationStatusInfo);

                // if delete order requested 
                if (deleteNecessary)
                {
                    // On the first tick after a successful cancel, DeleteGUI runs instead of a
                    // refresh. That tick skips the whole queue rebuild, and only the status labels
                    // above are updated.
                    DeleteGUI();
                }
                else
                {
                    // A job index of -1 or int.MaxValue, or a cancel in progress, means there is
                    // no current job to show. The detail fields are blanked, the times show zero
                    // and the placeholder picture is restored. Unlike SetUI, a finished operation
                    // status does not take this branch.
                    if (m_currentJobIndex == -1 || m_currentJobIndex == int.MaxValue || currentOperationStatus == m_currentMachineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_CANCELING))
                    {
                        SetText("", jobName_TextBox);
                        SetText("", jobType_Textbox);
                        SetText("", jobPallet_textBox);
                        SetText("", jobTool_TextBox);
                        SetText("", jobStockType_textBox);
                        SetText("", jobStockThickness_textBox);
                        SetText(UtilityFunctions.GetTimeFromSeconds(0), jobRemainingTime_textBox);
                        SetText(UtilityFunctions.GetTimeFromSeconds(0), jobEstimatedTime_textBox);
                        SetText(UtilityFunctions.GetTimeFromSeconds(0), jobElapsedTime_textBox);
                        // The job name box stays blue even when empty, the colour used elsewhere
                        // for the current job.
                        SetTextColor(Color.FromArgb(0, 125, 250), jobName_TextBox);
                        SetBitmapInPictureBox(Properties.Resources.CurrentMachining_NoPreviewAvailable, stockPreview_PictureBox);

                        jobCount = 0;
                        // The grid is emptied only when the machine reports no processing jobs;
                        // otherwise the old rows are kept and overwritten further down.
                        m_currentMachineController.GetProcessingJobCount(ref jobCount);
                        if (UtilityFunctions.logToFile)
                            UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting processing job count: {1}", m_currentMachineController._machineName, jobCount));
                        if (jobCount == 0)
                            RemoveAllDataGridViewRows(machiningQueue_DataGridViewTable);

                        // While cancelling, the tick stops here after blanking the view; the
                        // finally block still releases the mutex.
                        if (currentOperationStatus == m_currentMachineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_CANCELING))
                            return;
                    }

                // Also reached when there is no current job. With index -1 the loop below adds
                // nothing, while with int.MaxValue every job is added and marked done.
                jobCount = 0;
                // Read once per tick and used only for the current job's pallet text.
                string theMagazineState = m_currentMachineController.GetMagazineStatusString();
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting magazine status: {1}", m_currentMachineController._machineName, theMagazineState));

                m_currentMachineController.GetProcessingJobCount(ref jobCount);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting processing job count: {1}", m_currentMachineController._machineName, jobCount));

                // Indexes run from 0 to jobCount-1 in the machine's queue order, which is also the
                // order the rows appear in the grid.
                for (UInt32 i = 0; i < jobCount; i++)
                {
                    string stJobName = "";
                    UInt32 ulEstimatedTime = 0;
                    UInt32 ulRemaingTime = 0;
                    // With an index of -1 no entry is built, so machList stays empty and the
                    // existing grid rows are left as they were.
                    if (m_currentJobIndex != -1)
                    {
                        // A job whose info cannot be read is skipped, so later jobs move up one
                        // row and their order numbers shift down by one.
                        if (m_currentMachineController.GetProcessingJobInfo(i, out stJobName, ref ulEstimatedTime, ref ulRemaingTime))
                        {
                            if (UtilityFunctions.logToFile)
                                UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Succesfully got processing job info: index: {1} | name: {2} | estimatedTime: {3} | remaininingTime: {4}",
                                    m_currentMachineController._machineName, i, stJobName, ulEstimatedTime, ulRemaingTime));

                            // isCurrentJob and isJobDone start false and are set below from the
                            // position of i relative to the current index.
                            MachiningInformation machiningInfo = new MachiningInformation();
                            machiningInfo.isCurrentJob = false;
                            machiningInfo.isJobDone = false;

                            // Only the display name has the folder part removed; the full
                            // stJobName is still used below to locate the job's directory.
                            machiningInfo.JobName = UtilityFunctions.GetJobNameWithoutFolderSpecification(stJobName);

                            machiningInfo.RemainingTime = ulRemaingTime;
                            machiningInfo.EstimatedTime = ulEstimatedTime;

                            // The comparison mixes UInt32 and int, and C# widens both to long, so
                            // a negative index never matches.
                            if (i == m_currentJobIndex)
                            {
                                machiningInfo.isCurrentJob = true;

                                // A magazine state of UNKNOWN, in any letter case, is shown whole.
                                // Any other state is cut to its first character: a state of "Abc"
                                // shows "A". An empty state string makes the indexer throw, which
                                // ends the tick through the catch below.
                                if (String.Compare("UNKNOWN", theMagazineState, true) == 0)
                                    machiningInfo.PalletName = theMagazineState;
                                else
                                    machiningInfo.PalletName = String.Format("{0}", theMagazineState[0]);

                                UInt32 ulToolNumber = 0;
                                UInt32 ulToolTypeNumber = 0;
                                UInt32 ulToolSubIndex = 0;
                                // The tool is looked up only for the current job, so waiting and
                                // done entries carry no tool name.
                                m_currentMachineController.GetCurrentToolNumber(ref ulToolNumber);
                                if (UtilityFunctions.logToFile)
                                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting current tool number: {1}", m_currentMachineController._machineName, ulToolNumber));

                                // When GetInsertedTool returns false, only a log line is written
                                // and ToolName keeps whatever MachiningInformation starts with.
                                if (m_currentMachineController.GetInsertedTool(ulToolNumber, ref ulToolTypeNumber, ref ulToolSubIndex))
                                {
                                    if (UtilityFunctions.logToFile)
                                        UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Successfully got inserted tool: typeNumber: {1} | subIndex: {2}", m_currentMachineController._machineName, ulToolTypeNumber, ulToolSubIndex));
                                    machiningInfo.ToolName = m_currentMachineController.GetToolName(ulToolTypeNumber);
                                    if (UtilityFunctions.logToFile)
                                        UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting tool name: {1}", m_currentMachineController._machineName, machiningInfo.ToolName));
                                }
                                else
                                {
                                    if (UtilityFunctions.logToFile)
                                        UtilityFunctions.WriteLogFileSync(String.Format("Unsuccessfully got inserted tool"));
                                }
                            }

                            // The test uses >=, so the current job is also marked done. The row
                            // loop below checks isCurrentJob first, so only jobs before the
                            // current one are drawn grey. With index 2 and five jobs, rows 1 and 2
                            // are grey, row 3 is blue with the arrow, and rows 4 and 5 are black.
                            if (m_currentJobIndex >= i)
                                machiningInfo.isJobDone = true;

                            // find the job in the file system
                            String currentMachiningDirectory = UtilityFunctions.GetMachiningDirectoryFromJobName(stJobName);
                            // The directory is kept on the entry. DeleteJobs_button_Click later
                            // passes its last path segment to cancelRequested.AddFolder.
                            machiningInfo.WorkingDirectory = currentMachiningDirectory;
                            // Stock type, thickness and job type are read from that directory on
                            // every tick, one lookup per job per second.
                            machiningInfo.StockType = UtilityFunctions.GetStockTypeInFile(currentMachiningDirectory);
                            machiningInfo.StockThickness = UtilityFunctions.GetStockThicknessInFile(currentMachiningDirectory);
                            machiningInfo.JobType = UtilityFunctions.GetJobTypeInFileFromJobName(currentMachiningDirectory, machiningInfo.JobName);

                            // find the picture
                            String bitmapInFolder = currentMachiningDirectory + "\\" + UtilityFunctions.GetPictureNameInFile(currentMachiningDirectory);
                            // Only a picture path that exists on disk is recorded; otherwise
                            // BitmapFileName keeps its initial value.
                            if (File.Exists(bitmapInFolder))
                            {
                                machiningInfo.BitmapFileName = bitmapInFolder;
                            }

                            // Only jobs whose info was read reach the list, so its count can be
                            // lower than jobCount.
                            UtilityFunctions.machList.Add(machiningInfo);
                        }
                        else
                        {
                            if (UtilityFunctions.logToFile)
                                UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Unsuccessfully got processing job info: index- {1}", m_currentMachineController._machineName, i));
                        }
                    }
                }

                // These are the six text columns in the same order as textStrings below. The arrow
                // column is set separately, and the hidden stock name and pallet columns are never
                // written by the tick.
                int[] columnIndexes = { nOrder_machiningQueueColumn.Index, jobName_machiningQueueColumn.Index, jobType_machiningQueueColumn.Index, stockType_machiningQueueColumn.Index, stockThickness_machiningQueueColumn.Index, estimatedTime_machiningQueueColumn.Index };
                // Counts machList entries, not machine queue indexes, so skipped jobs leave no gap
                // in the numbering.
                int rowIndex = 0;
                foreach (MachiningInformation element in UtilityFunctions.machList)
                {
                    // ++rowIndex runs before the strings are built, so the first job is numbered 1
                    // and is written to grid row 0 as rowIndex - 1.
                    string[] textStrings = { Convert.ToString(++rowIndex), element.JobName, element.JobType, element.StockType, element.StockThickness, UtilityFunctions.GetTimeFromSeconds(element.EstimatedTime) };
                    // The current job fills the detail boxes and gets blue text and the arrow.
                    // Other rows are black while still waiting and grey once done.
                    if (element.isCurrentJob)
                    {
                        // update the job name TextBox
                        SetText(element.JobName, jobName_TextBox);

                        //update the job name TextBox with the new color
                        SetTextColor(Color.FromArgb(0, 125, 250), jobName_TextBox);

                        // update the job Type TextBox
                        SetText(element.JobType, jobType_Textbox);

                        // update the "Pallet" TextBox
                        SetText(element.PalletName, jobPallet_textBox);

                        // update the stock Type TextBox
                        SetText(element.StockType, jobStockType_textBox);

                        // update the stock thickness TextBox
                        SetText(element.StockThickness, jobStockThickness_textBox);

                        // update the tool TextBox
                        SetText(element.ToolName, jobTool_TextBox);

                        // update the remaining time TextBox
                        SetText(UtilityFunctions.GetTimeFromSeconds(element.RemainingTime), jobRemainingTime_textBox);

                        // update the image
                        if (File.Exists(element.BitmapFileName))
                        {
                            // The picture is reloaded from disk on every tick while the job is
                            // current. When the path is null or no longer exists, File.Exists
                            // returns false and the placeholder is shown.
                            SetBitmapInPictureBox(UtilityFunctions.getBitmapImageFromFilename(element.BitmapFileName), stockPreview_PictureBox);
                        }
                        else
                        {
                            SetBitmapInPictureBox(Properties.Resources.CurrentMachining_NoPreviewAvailable, stockPreview_PictureBox);
                        }

                        // Job in progress in the DataGridView table
                        AddDataToDataGridView(columnIndexes, rowIndex - 1, textStrings, textStrings.Count(), machiningQueue_DataGridViewTable);
                        // The arrow marks the current row; every other row gets a blank bitmap, so
                        // the image column shows nothing there.
                        EnableCurrentMachiningInDataGridView(currentJobCursor_machiningQueueColumn.Index, rowIndex - 1, true, machiningQueue_DataGridViewTable);
                        // Only the six listed columns are recoloured here, while SetUI recolours
                        // every column of a row.
                        ChangeFontColorDataGridView(columnIndexes, rowIndex - 1, Color.FromArgb(0, 125, 250), machiningQueue_DataGridViewTable);
                    }
                    else
                    {
                        // job not done
                        if (!element.isJobDone)
                        {
                            // Job in waiting task list in the DataGridView table
                            AddDataToDataGridView(columnIndexes, rowIndex - 1, textStrings, textStrings.Count(), machiningQueue_DataGridViewTable);
                            // A blank cursor and black text mark a job still waiting after the
                            // current one.
                            EnableCurrentMachiningInDataGridView(currentJobCursor_machiningQueueColumn.Index, rowIndex - 1, false, machiningQueue_DataGridViewTable);
                            ChangeFontColorDataGridView(columnIndexes, rowIndex - 1, Color.Black, machiningQueue_DataGridViewTable);
                        }
                        else
                        {
                            // Job already done in the DataGridView table
                            AddDataToDataGridView(columnIndexes, rowIndex - 1, textStrings, textStrings.Count(), machiningQueue_DataGridViewTable);
                            // Grey text marks a job before the current one, or every job when the
                            // index is int.MaxValue.
                            EnableCurrentMachiningInDataGridView(currentJobCursor_machiningQueueColumn.Index, rowIndex - 1, false, machiningQueue_DataGridViewTable);
                            ChangeFontColorDataGridView(columnIndexes, rowIndex - 1, Color.Gray, machiningQueue_DataGridViewTable);
                        }
                    }
                }

                // update the elapsed time
                if (UtilityFunctions.machList.Count != 0)
                {
                    // See how much time has elapsed while machining
                    UInt32 ulJobElapsedTime = 0;
                    // The elapsed time comes from the controller and the total from
                    // GetTotalEstimatedTime on machList. Both are written only when at least one
                    // job was listed; otherwise the boxes keep their last values.
                    UInt32 totalEstimatedTime = 0;

                    m_currentMachineController.GetJobElapsedTime(ref ulJobElapsedTime);
                    totalEstimatedTime = UtilityFunctions.machList.GetTotalEstimatedTime();

                    SetText(UtilityFunctions.GetTimeFromSeconds(ulJobElapsedTime), jobElapsedTime_textBox);
                    SetText(UtilityFunctions.GetTimeFromSeconds(totalEstimatedTime), jobEstimatedTime_textBox);
                }
            }//end of else
            }
            catch (Exception ex)
            {
                // Any exception ends the tick early, with the view possibly only partly updated.
                // It is only printed to the console, and the timer fires again a second later.
                Console.WriteLine(ex.ToString());
            }
            finally
            {
                // Runs on every exit path, including the early return while cancelling, so the
                // next tick and the delete button can acquire the mutex.
                UpdateDataMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Each delegate type mirrors its helper's signature so that the helper can pass itself to
        /// Control.Invoke.
        /// </summary>
        private delegate void SetTextColorCallback(Color whichColor, object whichObject);
        /// <summary>
        /// All the helpers below follow this pattern. If the target control belongs to another
        /// thread, the helper wraps itself in a delegate and calls this.Invoke, which runs it again
        /// on the UI thread; there InvokeRequired is false and the property is set. Invoke is
        /// synchronous, so the timer thread waits, still holding UpdateDataMutex, until the UI
        /// thread has run the delegate.
        /// </summary>
        private void SetTextColor(Color whichColor, object whichObject)
        {
            // The object is cast with as, so it must be a TextBox; any other type yields null and
            // the property access throws.
            if ((whichObject as TextBox).InvokeRequired)
            {
                SetTextColorCallback d = new SetTextColorCallback(SetTextColor);
                if (this != null && d != null) this.Invoke(d, new object[] { whichColor, whichObject });
            }
            else
            {
                (whichObject as TextBox).ForeColor = whichColor;
            }
        }

        private delegate void SetTextAndColorCallback(string text, Color whichColor, object whichObject);
        /// <summary>
        /// Sets the text and colour in a single UI-thread call, so a status label never shows new
        /// text in the old colour.
        /// </summary>
        private void SetLabelTextAndColor(string text, Color whichColor, object whichObject)
        {
            if ((whichObject as Label).InvokeRequired)
            {
                SetTextAndColorCallback d = new SetTextAndColorCallback(SetLabelTextAndColor);
                if (this != null && d != null) this.Invoke(d, new object[] { text, whichColor, whichObject });
            }
            else
            {
                (whichObject as Label).Text = text;
                (whichObject as Label).ForeColor = whichColor;
            }
        }


        private delegate void SetTextCallback(string text, object whichObject);
        /// <summary>
        /// Called both from the tick thread and from DeleteGUI on the UI thread; on the UI thread
        /// it writes directly without invoking.
        /// </summary>
        private void SetText(string text, object whichObject)
        {
            if ((whichObject as TextBox).InvokeRequired)
            {
                SetTextCallback d = new SetTextCallback(SetText);
                if (this != null && d != null) this.Invoke(d, new object[] { text, whichObject });
            }
            else
            {
                (whichObject as TextBox).Text = text;
            }
        }

        private delegate void EnableCurrentMachiningInDataGridViewCallback(int columnIndex, int rowIndex, bool enable, object whichObject);
        /// <summary>
        /// The row at rowIndex must already exist, which is why callers run AddDataToDataGridView
        /// first for the same row.
        /// </summary>
        private void EnableCurrentMachiningInDataGridView(int columnIndex, int rowIndex, bool enable, object whichObject)
        {
            if ((whichObject as DataGridView).InvokeRequired)
            {
                EnableCurrentMachiningInDataGridViewCallback d = new EnableCurrentMachiningInDataGridViewCallback(EnableCurrentMachiningInDataGridView);
                if (this != null && d != null) this.Invoke(d, new object[] { columnIndex, rowIndex, enable, whichObject });
            }
            else
            {
                // True puts the arrow resource in the cell; false creates a new empty 5x5 bitmap
                // on each call, once per non-current row per tick.
                if (enable)
                    ((DataGridViewImageCell)(whichObject as DataGridView)[columnIndex, rowIndex]).Value = Properties.Resources.Arrow;
                else
                    ((DataGridViewImageCell)(whichObject as DataGridView)[columnIndex, rowIndex]).Value = new Bitmap(5, 5);
            }
        }

        private delegate void ChangeFontColorDataGridViewCallback(int[] columnIndexes, int rowIndex, Color whichColor, object whichObject);
        /// <summary>
        /// Recolours only the cells named in columnIndexes for one row; columns not listed keep
        /// their earlier colour.
        /// </summary>
        private void ChangeFontColorDataGridView(int[] columnIndexes, int rowIndex, Color whichColor, object whichObject)
        {
            if ((whichObject as DataGridView).InvokeRequired)
            {

                ChangeFontColorDataGridViewCallback d = new ChangeFontColorDataGridViewCallback(ChangeFontColorDataGridView);
                if (this != null && d != null) this.Invoke(d, new object[] { columnIndexes, rowIndex, whichColor, whichObject });
            }
            else
            {
                for (int i = 0; i < columnIndexes.Count(); i++)
                {
                    (whichObject as DataGridView)[columnIndexes[i], rowIndex].Style.ForeColor = whichColor;
                }
            }
        }

        private delegate void AddDataToDataGridViewCallback(int[] columnIndexes, int rowIndex, string[] textStrings, int numOfElements, object whichObject);
        /// <summary>
        /// Writes one row of text cells. A row is appended when rowIndex is past the end; otherwise
        /// the existing row is overwritten, so the grid is reused between ticks instead of being
        /// rebuilt. Callers write rows in order 0, 1, 2 and so on, so an appended row's index
        /// equals rowIndex.
        /// </summary>
        private void AddDataToDataGridView(int[] columnIndexes, int rowIndex, string[] textStrings, int numOfElements, object whichObject)
        {
            if ((whichObject as DataGridView).InvokeRequired)
            {
                AddDataToDataGridViewCallback d = new AddDataToDataGridViewCallback(AddDataToDataGridView);
                if (this != null && d != null) this.Invoke(d, new object[] { columnIndexes, rowIndex, textStrings, numOfElements, whichObject });
            }
            else
            {
                // With 3 rows and rowIndex 3, no such row exists, so Rows.Add returns 3 and the
                // values go there. With rowIndex 1, row 1 is overwritten in place.
                if (!((whichObject as DataGridView).Rows.Count > rowIndex))
                {
                    int index = (whichObject as DataGridView).Rows.Add();
                    for (int i = 0; i < numOfElements; i++)
                    {
                        (whichObject as DataGridView)[columnIndexes[i], index].Value = textStrings[i];

                        // Job name and job type cells also get a tooltip holding the same text,
                        // since these Fill columns do not wrap and can cut long values.
                        if (columnIndexes[i] == jobType_machiningQueueColumn.Index || columnIndexes[i] == jobName_machiningQueueColumn.Index)
                        {
                            (whichObject as DataGridView)[columnIndexes[i], index].ToolTipText = textStrings[i];
                        }
                    }
                }
                else
                {
                    if (rowIndex < (whichObject as DataGridView).Rows.Count)
                    {
                        for (int i = 0; i < numOfElements; i++)
                        {
                            (whichObject as DataGridView)[columnIndexes[i], rowIndex].Value = textStrings[i];
                            if (columnIndexes[i] == jobType_machiningQueueColumn.Index || columnIndexes[i] == jobName_machiningQueueColumn.Index)
                            {
                                (whichObject as DataGridView)[columnIndexes[i], rowIndex].ToolTipText = textStrings[i];
                            }
                        }
                    }
                }
            }
        }

        private delegate void RemoveExceedDataGridViewRowsCallback(UInt32 jobCount, object whichObject);
        /// <summary>
        /// Removes grid rows from position jobCount onward, marshalled like the other helpers.
        /// </summary>
        private void RemoveExceedDataGridViewRows(UInt32 jobCount, object whichObject)
        {
            if ((whichObject as DataGridView).InvokeRequired)
            {
                RemoveExceedDataGridViewRowsCallback d = new RemoveExceedDataGridViewRowsCallback(RemoveExceedDataGridViewRows);
                if (this != null && d != null) this.Invoke(d, new object[] { jobCount, whichObject });
            }
            else
            {
                for (UInt32 i = jobCount; i < (whichObject as DataGridView).Rows.Count; i++)
                {
                    (whichObject as DataGridView).Rows.RemoveAt((int)i);
                }
            }
        }

        private delegate void RemoveAllDataGridViewRowsCallback(object whichObject);
        /// <summary>
        /// Clears every row. The tick calls it when the machine reports an empty queue, and
        /// DeleteGUI calls it on a cancel or a machine switch.
        /// </summary>
        private void RemoveAllDataGridViewRows(object whichObject)
        {
            if ((whichObject as DataGridView).InvokeRequired)
            {
                RemoveAllDataGridViewRowsCallback d = new RemoveAllDataGridViewRowsCallback(RemoveAllDataGridViewRows);
                if (this != null && d != null) this.Invoke(d, new object[] { whichObject });
            }
            else
            {
                (whichObject as DataGridView).Rows.Clear();
            }
        }

        private delegate void SetBitmapInPictureBoxCallback(Bitmap bitmap, object whichObject);
        /// <summary>
        /// The bitmap is assigned as given; the designer's StretchImage mode scales it to the 321
        /// by 297 box.
        /// </summary>
        private void SetBitmapInPictureBox(Bitmap bitmap, object whichObject)
        {

            if ((whichObject as PictureBox).InvokeRequired)
            {
                SetBitmapInPictureBoxCallback d = new SetBitmapInPictureBoxCallback(SetBitmapInPictureBox);
                if (this != null && d != null) this.Invoke(d, new object[] { bitmap, whichObject });
            }
            else
            {
                (whichObject as PictureBox).Image = bitmap;
            }
        }
        /// <summary>
        /// Initialize the current machining dialog
        /// </summary>
        private void InitializeDialog()
        {
            // Sizes the columns once from their current contents, before any rows exist. After
            // that, users cannot resize columns or rows.
            machiningQueue_DataGridViewTable.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
            machiningQueue_DataGridViewTable.AllowUserToResizeColumns = false;
            machiningQueue_DataGridViewTable.AllowUserToResizeRows = false;
            //disable sorting by clicking the column header in order to implement an automatic sorting by demand
            foreach (DataGridViewColumn column in machiningQueue_DataGridViewTable.Columns)
            {
                // Replaces the designer's Programmatic sort mode, so clicking a header never
                // sorts. The tick writes rows by position, so the row order must stay equal to the
                // queue order.
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
                // Centres the content of every column, overriding the left alignment of the grid's
                // default cell style.
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }
            (machiningQueue_DataGridViewTable.Columns[currentJobCursor_machiningQueueColumn.Index] as DataGridViewImageColumn).DefaultCellStyle.NullValue = null;
        }

        /// <summary>
        /// Set the User Interface according to data on the current machine and on status changed
        /// </summary>
        private void SetUI()
        {
            // Makes the same queries as UpdateDataEvent, but runs once on the UI thread from the
            // constructor, so it writes controls directly without the helpers and without taking
            // UpdateDataMutex.
            try
            {
                // local variables
                UInt32 jobCount = 0;
                UInt32 jobNameMaxLength = (UInt32)m_currentMachineController.GetGenericEnum(MachineController.MachineGenericEnum.JOB_NAME_MAX_LENGTH);

                // Fills the shared index field that the first tick overwrites a second later.
                m_currentMachineController.GetCurrentJobIndex(ref m_currentJobIndex);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting current job index: {1}", m_currentMachineController._machineName, m_currentJobIndex));

                UtilityFunctions.machList.Clear();

                int currentSimpleStatus = (int)m_currentMachineController.GetSimpleStatus();
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting simple status: {1}", m_currentMachineController._machineName, currentSimpleStatus));

                int currentOperationStatus = (int)m_currentMachineController.GetOperationStatus();
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting operation status: {1}", m_currentMachineController._machineName, currentOperationStatus));

                string stString = "";
                Color statusColor = Color.Red;
                // stString and statusColor are reset before each status call, so each label starts
                // from empty text and red.
                m_currentMachineController.GetMachineStatusString(currentSimpleStatus, ref stString, ref statusColor);
                MachineStatusInfo.Text = stString;
                MachineStatusInfo.ForeColor = statusColor;

                stString = "";
                statusColor = Color.Red;
                m_currentMachineController.GetOperationStatusString(currentOperationStatus, ref stString, ref statusColor);
                OperationStatusInfo.Text = stString;
                OperationStatusInfo.ForeColor = statusColor;

                // Besides the cases UpdateDataEvent checks, a finished operation status also
                // blanks the detail fields here. Only cancelling returns early, so a finished
                // machine still lists its queue below.
                if (m_currentJobIndex == -1 || m_currentJobIndex == int.MaxValue || currentOperationStatus == m_currentMachineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_CANCELING) || currentOperationStatus == m_currentMachineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_FINISH))
                {
                    jobName_TextBox.Text = "";
                    jobType_Textbox.Text = "";
                    jobPallet_textBox.Text = "";
                    jobStockType_textBox.Text = "";
                    jobStockThickness_textBox.Text = "";
                    jobTool_TextBox.Text = "";
                    jobRemainingTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(0);
                    jobEstimatedTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(0);
                    jobElapsedTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(0);
                    stockPreview_PictureBox.Image = Properties.Resources.CurrentMachining_NoPreviewAvailable;
                    m_currentMachineController.GetProcessingJobCount(ref jobCount);
                    if (UtilityFunctions.logToFile)
                        UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting processing job count: {1}", m_currentMachineController._machineName, jobCount));
                    if (jobCount == 0)
                        machiningQueue_DataGridViewTable.Rows.Clear();

                    if (currentOperationStatus == m_currentMachineController.GetOperationStatusEnum(MachineController.MachineOperationStatusEnum.OPERATIONSTATUS_CANCELING))
                        return;
                }

                string theMagazineState = m_currentMachineController.GetMagazineStatusString();
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting magazine status: {1}", m_currentMachineController._machineName, theMagazineState));

                m_currentMachineController.GetProcessingJobCount(ref jobCount);
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting processing job count: {1}", m_currentMachineController._machineName, jobCount));

                for (UInt32 i = 0; i < jobCount; i++)
                {
                    string stJobName = "";
                    UInt32 ulEstimatedTime = 0;
                    UInt32 ulRemaingTime = 0;

                    // An entry is created for every index and added whenever a current job exists,
                    // even when GetProcessingJobInfo fails; in that case it carries only its
                    // initial values.
                    MachiningInformation machiningInfo = new MachiningInformation();
                    // When the index is -1, the else branch below writes the info-failure log line
                    // for every queue index, and nothing is listed.
                    if (m_currentJobIndex != -1)
                    {
                        if (m_currentMachineController.GetProcessingJobInfo(i, out stJobName, ref ulEstimatedTime, ref ulRemaingTime))
                        {
                            if (UtilityFunctions.logToFile)
                                UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Succesfully got processing job info: index: {1} | name: {2} | estimatedTime: {3} | remaininingTime: {4}",
                                    m_currentMachineController._machineName, i, stJobName, ulEstimatedTime, ulRemaingTime));

                            // The remaining-time variable is zeroed and then refilled from
                            // GetJobElapsedTime, so in this first pass RemainingTime holds the
                            // elapsed time until the first tick replaces it.
                            ulRemaingTime = 0;

                            machiningInfo.isCurrentJob = false;

                            machiningInfo.JobName = UtilityFunctions.GetJobNameWithoutFolderSpecification(stJobName);
                            m_currentMachineController.GetJobElapsedTime(ref ulRemaingTime);

                            machiningInfo.RemainingTime = ulRemaingTime;
                            machiningInfo.EstimatedTime = ulEstimatedTime;

                            if (i == m_currentJobIndex)
                                machiningInfo.isCurrentJob = true;

                            // Here the test is strictly greater, so the current job is not marked
                            // done; only jobs before it are.
                            if (m_currentJobIndex > i)
                                machiningInfo.isJobDone = true;

                            UInt32 ulToolNumber = 0;
                            UInt32 ulToolTypeNumber = 0;
                            UInt32 ulToolSubIndex = 0;
                            // Unlike the tick, the tool is looked up for every listed job, so
                            // every entry carries the tool of the job now running.
                            m_currentMachineController.GetCurrentToolNumber(ref ulToolNumber);
                            if (UtilityFunctions.logToFile)
                                UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting current tool number: {1}", m_currentMachineController._machineName, ulToolNumber));

                            if (m_currentMachineController.GetInsertedTool(ulToolNumber, ref ulToolTypeNumber, ref ulToolSubIndex))
                            {
                                if (UtilityFunctions.logToFile)
                                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Successfully got inserted tool: typeNumber: {1} | subIndex: {2}", m_currentMachineController._machineName, ulToolTypeNumber, ulToolSubIndex));
                                machiningInfo.ToolName = m_currentMachineController.GetToolName(ulToolTypeNumber);
                                if (UtilityFunctions.logToFile)
                                    UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Getting tool name: {1}", m_currentMachineController._machineName, machiningInfo.ToolName));
                            }
                            else
                            {
                                if (UtilityFunctions.logToFile)
                                    UtilityFunctions.WriteLogFileSync(String.Format("Unsuccessfully got inserted tool"));
                            }

                            // The pallet text is always the first character of the magazine state,
                            // including for UNKNOWN. An empty state string throws and ends SetUI
                            // through the catch below.
                            machiningInfo.PalletName = String.Format("{0}", theMagazineState[0]);

                            // find the job in the file system
                            String currentMachiningDirectory = UtilityFunctions.GetMachiningDirectoryFromJobName(stJobName);
                            machiningInfo.WorkingDirectory = currentMachiningDirectory;
                            machiningInfo.StockType = UtilityFunctions.GetStockTypeInFile(currentMachiningDirectory);
                            machiningInfo.StockThickness = UtilityFunctions.GetStockThicknessInFile(currentMachiningDirectory);
                            machiningInfo.JobType = UtilityFunctions.GetJobTypeInFileFromJobName(currentMachiningDirectory, machiningInfo.JobName);

                            // find the picture
                            String bitmapInFolder = currentMachiningDirectory + "\\" + UtilityFunctions.GetPictureNameInFile(currentMachiningDirectory);
                            if (File.Exists(bitmapInFolder))
                            {
                                machiningInfo.BitmapFileName = bitmapInFolder;
                            }
                        }

                        UtilityFunctions.machList.Add(machiningInfo);
                    }
                    else
                    {
                        if (UtilityFunctions.logToFile)
                            UtilityFunctions.WriteLogFileSync(String.Format("MACHINE NAME: {0} - Unsuccessfully got processing job info: index- {1}", m_currentMachineController._machineName, i));
                    }
                }

                // Called from the constructor on a fresh grid, so every entry is appended with
                // Rows.Add; later ticks overwrite these rows by position.
                for (int i = 0; i < UtilityFunctions.machList.Count; i++)
                {
                    MachiningInformation element = UtilityFunctions.machList.GetAt(i);
                    if (element.isCurrentJob)
                    {
                        // update the job name TextBox
                        jobName_TextBox.Text = element.JobName;
                        jobName_TextBox.ForeColor = Color.FromArgb(0, 125, 250);

                        // update the job Type TextBox
                        jobType_Textbox.Text = element.JobType;

                        // update the "Pallet" TextBox
                        jobPallet_textBox.Text = element.PalletName;

                        // update the stock Type TextBox
                        jobStockType_textBox.Text = element.StockType;

                        // update the stock thickness TextBox
                        jobStockThickness_textBox.Text = element.StockThickness;

                        // update the tool TextBox
                        jobTool_TextBox.Text = element.ToolName;

                        // update the remaining time TextBox
                        jobRemainingTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(element.RemainingTime);

                        // update the image
                        if (File.Exists(element.BitmapFileName))
                        {
                            // Direct assignment is possible because SetUI runs on the UI thread.
                            stockPreview_PictureBox.Image = UtilityFunctions.getBitmapImageFromFilename(element.BitmapFileName);
                        }
                        else
                        {
                            stockPreview_PictureBox.Image = Properties.Resources.CurrentMachining_NoPreviewAvailable;
                        }

                        // Job in progress in the DataGridView table
                        int idx = machiningQueue_DataGridViewTable.Rows.Add();
                        // The order number is stored as an int here, while the tick writes strings
                        // into the same column.
                        machiningQueue_DataGridViewTable[nOrder_machiningQueueColumn.Index, idx].Value = (idx + 1);
                        machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].Value = element.JobName;
                        machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].Value = element.JobType;
                        machiningQueue_DataGridViewTable[stockType_machiningQueueColumn.Index, idx].Value = element.StockType;
                        machiningQueue_DataGridViewTable[stockThickness_machiningQueueColumn.Index, idx].Value = element.StockThickness;
                        machiningQueue_DataGridViewTable[estimatedTime_machiningQueueColumn.Index, idx].Value = UtilityFunctions.GetTimeFromSeconds(element.EstimatedTime);
                        // Only the current row gets the arrow; the other branches put a 1x1 blank
                        // bitmap in this column.
                        machiningQueue_DataGridViewTable[currentJobCursor_machiningQueueColumn.Index, idx].Value = Properties.Resources.Arrow;

                        machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].ToolTipText = element.JobType;
                        machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].ToolTipText = element.JobName;

                        // Colours every column of the row, including the hidden and image columns,
                        // not only the six written by the tick.
                        for (int j = 0; j < machiningQueue_DataGridViewTable.ColumnCount; j++)
                            machiningQueue_DataGridViewTable[j, idx].Style.ForeColor = Color.FromArgb(0, 125, 250);
                    }
                    else
                    {
                        if (!element.isJobDone)
                        {
                            // Job in waiting task list in the DataGridView table
                            int idx = machiningQueue_DataGridViewTable.Rows.Add();
                            machiningQueue_DataGridViewTable[nOrder_machiningQueueColumn.Index, idx].Value = (idx + 1);
                            machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].Value = element.JobName;
                            machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].Value = element.JobType;
                            machiningQueue_DataGridViewTable[stockType_machiningQueueColumn.Index, idx].Value = element.StockType;
                            machiningQueue_DataGridViewTable[stockThickness_machiningQueueColumn.Index, idx].Value = element.StockThickness;
                            machiningQueue_DataGridViewTable[estimatedTime_machiningQueueColumn.Index, idx].Value = UtilityFunctions.GetTimeFromSeconds(element.EstimatedTime);
                            machiningQueue_DataGridViewTable[currentJobCursor_machiningQueueColumn.Index, idx].Value = new Bitmap(1, 1);

                            machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].ToolTipText = element.JobType;
                            machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].ToolTipText = element.JobName;

                            for (int j = 0; j < machiningQueue_DataGridViewTable.ColumnCount; j++)
                                machiningQueue_DataGridViewTable[j, idx].Style.ForeColor = Color.Black;
                        }
                        else
                        {
                            // Job already done in the DataGridView table
                            int idx = machiningQueue_DataGridViewTable.Rows.Add();
                            machiningQueue_DataGridViewTable[nOrder_machiningQueueColumn.Index, idx].Value = (idx + 1);
                            machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].Value = element.JobName;
                            machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].Value = element.JobType;
                            machiningQueue_DataGridViewTable[stockType_machiningQueueColumn.Index, idx].Value = element.StockType;
                            machiningQueue_DataGridViewTable[stockThickness_machiningQueueColumn.Index, idx].Value = element.StockThickness;
                            machiningQueue_DataGridViewTable[estimatedTime_machiningQueueColumn.Index, idx].Value = UtilityFunctions.GetTimeFromSeconds(element.EstimatedTime);
                            machiningQueue_DataGridViewTable[currentJobCursor_machiningQueueColumn.Index, idx].Value = new Bitmap(1, 1);

                            machiningQueue_DataGridViewTable[jobType_machiningQueueColumn.Index, idx].ToolTipText = element.JobType;
                            machiningQueue_DataGridViewTable[jobName_machiningQueueColumn.Index, idx].ToolTipText = element.JobName;

                            for (int j = 0; j < machiningQueue_DataGridViewTable.ColumnCount; j++)
                                machiningQueue_DataGridViewTable[j, idx].Style.ForeColor = Color.Gray;
                        }
                    }
                }

                // See how much time has elapsed while machining
                UInt32 ulJobElapsedTime = 0;

                // Elapsed and total estimated times are written even when no job was listed,
                // replacing the zero values set in the blanking branch.
                m_currentMachineController.GetJobElapsedTime(ref ulJobElapsedTime);

                jobElapsedTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(ulJobElapsedTime);
                jobEstimatedTime_textBox.Text = UtilityFunctions.GetTimeFromSeconds(UtilityFunctions.machList.GetTotalEstimatedTime());
            }
            catch (Exception ex)
            {
                // An exception leaves the dialog partly filled; the timer still starts afterwards
                // and refreshes it.
                Console.WriteLine(ex.ToString());
            }
        }

        /// <summary>
        /// The designer gives this button DialogResult.OK; Close raises FormClosing and then
        /// FormClosed.
        /// </summary>
        private void CloseDialog_Button_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Things to do once the UI is closed
        /// </summary>
        /// <param name="sender">Button sender</param>
        /// <param name="e">FormClosing event args</param>
        private void CurrentMachiningDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            // reset the boolean to know if the current machining dialog is shown to the user
            UtilityFunctions.isCurrentMachiningDialogShown = false;

            // reset the elapsed time threads
            m_currentJobRemainingTimer.Stop();
            // Stop already disables the timer. A tick that had already started still runs to
            // completion.
            m_currentJobRemainingTimer.Enabled = false;

            // Unless a default exit choice is stored, the user is asked through a modal
            // ExitApplication_MessageBox, and the setting is saved with WriteIniFile(false) before
            // exitApplicationChoice is read below.
            if (!UtilityFunctions.isExitApplicationChoiceDefaultSet)
            {
                // ShowDialog with this form as owner keeps the closing dialog as the prompt's
                // parent while the prompt is open.
                ExitApplication_MessageBox exitWindow = new ExitApplication_MessageBox();
                exitWindow.ShowDialog(this);
                // write in the INI file after the user setting
                UtilityFunctions.WriteIniFile(false);
            }

            // The exit is only recorded here; it is carried out in FormClosed, after the form has
            // gone.
            if (UtilityFunctions.exitApplicationChoice == UtilityFunctions.ExitApplicationDefaultChoice.ExitApplication)
                needToExitApplication = true;
        }

        private void CurrentMachiningDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Unhooks, disposes and nulls the static timer. That makes
            // machineName_comboBox_SelectedIndexChanged do nothing from now on, and lets the next
            // dialog instance create its own timer.
            m_currentJobRemainingTimer.Elapsed -= UpdateDataEvent;
            m_currentJobRemainingTimer.Dispose();
            m_currentJobRemainingTimer = null;

            // App.ExitApplication is called with this form as sender and null event args.
            if (needToExitApplication)
                App.ExitApplication(this, null);
            return;
        }

        /// <summary>
        /// Clear the User Interface and the list of machining information
        /// </summary>
        private void DeleteGUI()
        {
            // Works from either thread because every control write goes through the marshalling
            // helpers. The tick calls it while holding the mutex; the combo handler calls it on
            // the UI thread with the timer stopped.
            try
            {
                // empty the list
                UtilityFunctions.machList.Clear();
                // The preview picture is left as it is; only the blanking branch of a later tick
                // restores the placeholder.
                SetText("", jobName_TextBox);
                SetText("", jobType_Textbox);
                SetText("", jobPallet_textBox);
                SetText("", jobStockType_textBox);
                SetText("", jobStockThickness_textBox);
                SetText("", jobTool_TextBox);
                SetText(UtilityFunctions.GetTimeFromSeconds(0), jobRemainingTime_textBox);
                SetText(UtilityFunctions.GetTimeFromSeconds(0), jobEstimatedTime_textBox);
                SetText(UtilityFunctions.GetTimeFromSeconds(0), jobElapsedTime_textBox);
                RemoveAllDataGridViewRows(machiningQueue_DataGridViewTable);

                // Cleared last, so the next tick resumes normal refreshing. If a call above
                // throws, the flag stays set and the next tick runs DeleteGUI again.
                deleteNecessary = false;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        private void DeleteJobs_button_Click(object sender, EventArgs e)
        {
            try
            {
                // Ask if the user is sure of what he is doing
                if (MessageBox.Show(Properties.Resources.CurrentMachiningDialog_CancelJobsConfirmation, Properties.Resources.Generics_ApplicationName, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // The cancel is sent to the selected machine only. On failure an error box is
                    // shown and the view is left unchanged.
                    if (!m_currentMachineController.CancelJob())
                    {
                        MessageBox.Show(Properties.Resources.CurrentMachiningDialog_ErrorOnDeletingJobs);
                        deleteNecessary = false;
                    }
                    else
                    {
                        // Marked before the folder list is built.
                        UtilityFunctions.cancelRequested.isRequired = true;
                        // Wait for any running tick, pumping messages so its Invoke calls can run.
                        while (!UpdateDataMutex.WaitOne(50))
                            Application.DoEvents();
                        try
                        {
                            // Holding the mutex keeps a tick from clearing and refilling machList
                            // during this loop, so the folders are those of the last refresh.
                            foreach (MachiningInformation element in UtilityFunctions.machList)
                            {
                                // The substring starts at the last backslash and keeps it: a
                                // directory "root\jobA" gives "\jobA". A directory without a
                                // backslash gives -1 and Substring throws; the outer catch prints
                                // the exception, the finally still releases the mutex, and
                                // deleteNecessary is not set.
                                int lastSlashPosition = element.WorkingDirectory.LastIndexOf("\\");
                                UtilityFunctions.cancelRequested.AddFolder(element.WorkingDirectory.Substring(lastSlashPosition, element.WorkingDirectory.Length - lastSlashPosition));
                            }
                        }
                        finally
                        {
                            UpdateDataMutex.ReleaseMutex();
                        }
                        // The next tick reads this flag and clears the view instead of refreshing
                        // it.
                        deleteNecessary = true;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        private void machiningQueue_DataGridViewTable_SelectionChanged(object sender, EventArgs e)
        {
            // Clears any selection as soon as it appears, so the grid only displays data and never
            // shows a highlighted cell.
            machiningQueue_DataGridViewTable.ClearSelection();
        }

        private void machineName_comboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The timer is null until SetTimer has run and again after FormClosed, so those
            // selection changes do nothing here.
            if (m_currentJobRemainingTimer != null)
            {
                // Stopping first keeps new ticks from starting while the controller is swapped.
                // The one-second sleep blocks the UI thread for one timer interval before the view
                // is cleared.
                m_currentJobRemainingTimer.Stop();
                Thread.Sleep(1000);

                DeleteGUI();

                int selectedIndex = machineName_comboBox.SelectedIndex;
                // The cast relies on every combo entry being an Item, as the constructor adds
                // them.
                Item item = ((Item)(machineName_comboBox.Items[selectedIndex]));
                // The tick reads this field without taking the mutex; here it is swapped while the
                // timer is stopped.
                m_currentMachineController = item._value;
                if (UtilityFunctions.logToFile)
                    UtilityFunctions.WriteLogFileSync(String.Format("Current machine: {0}", m_currentMachineController._machineName));

                // Restarting begins a new one-second interval, and the next tick queries the newly
                // selected machine.
                m_currentJobRemainingTimer.Start();
            }
        }

        /// <summary>
        /// Entry of the machine list, shown by its machine name
        /// </summary>
        private class Item
        {
            /// <summary>
            /// The controller this entry stands for; the constructor and the combo handler read it
            /// back as the current machine.
            /// </summary>
            public MachineController _value;

            public Item(MachineController value)
            {
                _value = value;
            }

            /// <summary>
            /// A ComboBox with no DisplayMember shows each item's ToString result, so this supplies
            /// the machine name in the list.
            /// </summary>
            public override string ToString()
            {
                return _value._machineName;
            }
        }
    }
}
