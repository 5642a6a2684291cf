/*
 * Provides a test window whose tabs each drive one area of the machine controller: tools,
 * sequences with automatic correction and spindle run-in, jobs, the disc adapter stocker, and a
 * colour scheme. Most buttons make one call through UtilityFunctions or its m_machineController
 * and show the outcome in a text box, often as "true" or "false". On the Tool tab, the Leave and
 * TextChanged handlers parse the text boxes into fields, and the Get and Set buttons or Ctrl+G and
 * Ctrl+S send those fields to the controller. A short-lived thread creates a one-second
 * System.Timers.Timer. While Auto Update is checked, each tick refreshes many read-only boxes
 * through SetText, which moves the write onto the UI thread, and a static mutex lets only one tick
 * run at a time. FormClosing stops the timer and clears UtilityFunctions.isTestDialogShown, which
 * the constructor set.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace ToolAdministrator
{
    public class TestDialog : System.Windows.Forms.Form
    {
        /// <summary>
        /// Holds the height of dataGridView1 as read in the constructor. button1_Click divides it
        /// into 50 integer steps, so with the designer height of 105 each step is 2 pixels and one
        /// toggle moves 100 pixels in total.
        /// </summary>
        private int m_dataGridViewHeigth;
        /// <summary>
        /// Its CheckedChanged handler copies the checked state into m_bAutoUpdate, which is the
        /// only switch the timer handler looks at.
        /// </summary>
        private System.Windows.Forms.CheckBox AutoUpdate_checkBox;
        /// <summary>
        /// Each auto-update tick writes the value of UtilityFunctions.GetUpdateCount here.
        /// </summary>
        private System.Windows.Forms.TextBox AutoUpdateCount_textBox;
        /// <summary>
        /// Two paths write to this box: the GetError button and every auto-update tick, so a manual
        /// read is overwritten within a second while Auto Update is checked.
        /// </summary>
        private System.Windows.Forms.TextBox Error_textBox;
        private System.Windows.Forms.Button getError_button;

        // machine setting
        private uint m_stockerIndex;
        /// <summary>
        /// Like m_stockerIndex, this holds the last value parsed from its Tool tab box and falls
        /// back to 0 when the text is not a valid unsigned 32-bit number.
        /// </summary>
        private uint m_subIndex;
        /// <summary>
        /// Acts as the key for the name and work-time calls in Get and Set.
        /// GetInsertTool_Button_Click also overwrites it by ref with what the controller reports.
        /// </summary>
        private uint m_toolType;
        /// <summary>
        /// Starts empty, so before any Get or Leave the Set button sends an empty name.
        /// Get_Button_Click treats an empty result as failure.
        /// </summary>
        private string m_toolName = "";
        /// <summary>
        /// Filled by ref from GetToolWorkTime, or parsed from Life_TextBox as a signed value, so
        /// negative numbers are kept.
        /// </summary>
        private int m_toolLife;
        /// <summary>
        /// Sized by the controller's SAME_TOOL_TYPE_SIZE value. Field initializers run before the
        /// constructor body, so UtilityFunctions.m_machineController must already exist when the
        /// dialog is created. The constructor and the three WorkTime boxes use indices 0 to 2, so
        /// the size must be at least three.
        /// </summary>
        private int[] m_workTime = new int[UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE)];

        /// <summary>
        /// Variables to finish update
        /// </summary>
        private bool m_bAutoUpdate;
        /// <summary>
        /// AutoUpdate Thread
        /// </summary>
        private System.Threading.Thread AutoUpdateThread;
        /// <summary>
        /// Timer
        /// </summary>
        private static System.Timers.Timer m_autoUpdateTimer;

        /// <summary>
        /// Timer 이벤트 처리 mutex
        /// </summary>
        private static Mutex AutoUpadteMutex = new Mutex();

        /// <summary>
        /// 필요한 디자이너 변수입니다.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 사용 중인 모든 리소스를 정리합니다.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components is disposed only on an explicit Dispose. InitializeComponent shown here
            // never assigns it, so the branch is skipped and only the base form cleanup runs.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// 디자이너 지원에 필요한 메서드입니다. 
        /// 이 메서드의 내용을 코드 편집기로 수정하지 마십시오.
        /// </summary>
        private void InitializeComponent()
        {
            this.Error_textBox = new System.Windows.Forms.TextBox();
            this.getError_button = new System.Windows.Forms.Button();
            this.AutoUpdateCount_textBox = new System.Windows.Forms.TextBox();
            this.AutoUpdate_checkBox = new System.Windows.Forms.CheckBox();
            generalTabPage = new System.Windows.Forms.TabPage();
            colorScheme_groupBox = new System.Windows.Forms.GroupBox();
            colorButton_15 = new System.Windows.Forms.Button();
            colorButton_14 = new System.Windows.Forms.Button();
            colorButton_13 = new System.Windows.Forms.Button();
            colorButton_12 = new System.Windows.Forms.Button();
            colorButton_11 = new System.Windows.Forms.Button();
            colorButton_10 = new System.Windows.Forms.Button();
            colorButton_9 = new System.Windows.Forms.Button();
            colorButton_8 = new System.Windows.Forms.Button();
            colorButton_7 = new System.Windows.Forms.Button();
            colorButton_6 = new System.Windows.Forms.Button();
            colorButton_5 = new System.Windows.Forms.Button();
            colorButton_4 = new System.Windows.Forms.Button();
            colorButton_3 = new System.Windows.Forms.Button();
            colorButton_2 = new System.Windows.Forms.Button();
            colorButton_1 = new System.Windows.Forms.Button();
            diskPage = new System.Windows.Forms.TabPage();
            Disk_StockerEnabled_checkBox = new System.Windows.Forms.CheckBox();
            Disk_SetStockerEnabled_button = new System.Windows.Forms.Button();
            Disk_GetStockerEnable_button = new System.Windows.Forms.Button();
            Disk_SetStockerName_button = new System.Windows.Forms.Button();
            Disk_GetStockerName_button = new System.Windows.Forms.Button();
            Disk_StockerName_textBox = new System.Windows.Forms.TextBox();
            Disk_StockerID_textBox = new System.Windows.Forms.TextBox();
            Disk_AdapterJobStatus_textBox = new System.Windows.Forms.TextBox();
            Disk_MagazineStatus_textBox = new System.Windows.Forms.TextBox();
            Disk_CurrentStocker_textBox = new System.Windows.Forms.TextBox();
            Disk_stockName_label = new System.Windows.Forms.Label();
            Disk_stockID_label = new System.Windows.Forms.Label();
            Disk_AdapterJobStatus_button = new System.Windows.Forms.Button();
            Disk_MagazineStatus_button = new System.Windows.Forms.Button();
            Disk_CurrentStocker_button = new System.Windows.Forms.Button();
            JobTestPage = new System.Windows.Forms.TabPage();
            JobCurrentIndex_button = new System.Windows.Forms.Button();
            JobCurrentIndex_textBox = new System.Windows.Forms.TextBox();
            PreprocessorStatus_textBox = new System.Windows.Forms.TextBox();
            PreprocessorError_textBox = new System.Windows.Forms.TextBox();
            EstimatedTime_textBox = new System.Windows.Forms.TextBox();
            RemainingTime_textBox = new System.Windows.Forms.TextBox();
            ElapsedTime_textBox = new System.Windows.Forms.TextBox();
            DeleteJob_textBox = new System.Windows.Forms.TextBox();
            JobCount_textBox = new System.Windows.Forms.TextBox();
            PreprocessError_button = new System.Windows.Forms.Button();
            PreprocessStatus_button = new System.Windows.Forms.Button();
            EstimatedTime_button = new System.Windows.Forms.Button();
            RemainingTime_button = new System.Windows.Forms.Button();
            ElapsedTime_button = new System.Windows.Forms.Button();
            GetJobInfo_button = new System.Windows.Forms.Button();
            ProcessingJob_DataGridView = new System.Windows.Forms.DataGridView();
            ProcessingJob_FileNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ProcessingJobEstimated_Column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ProcessingJobRemaining_Column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DeleteJob_button = new System.Windows.Forms.Button();
            JobCount_button = new System.Windows.Forms.Button();
            JobResume_button = new System.Windows.Forms.Button();
            JobPause_button = new System.Windows.Forms.Button();
            JobCancel_button = new System.Windows.Forms.Button();
            jobOutputFile_button = new System.Windows.Forms.Button();
            MachineTestPage = new System.Windows.Forms.TabPage();
            SpindleRunIn_groupBox = new System.Windows.Forms.GroupBox();
            SpindleRunInStep_textBox = new System.Windows.Forms.TextBox();
            SpindleRunInRemain_textBox = new System.Windows.Forms.TextBox();
            SpindleRunInResult_textBox = new System.Windows.Forms.TextBox();
            SpindleRunInStep_button = new System.Windows.Forms.Button();
            SpindleRunInRemain_button = new System.Windows.Forms.Button();
            SpindleRunInResult_button = new System.Windows.Forms.Button();
            SpindleRunInBegin_button = new System.Windows.Forms.Button();
            Sequence_groupBox = new System.Windows.Forms.GroupBox();
            currentSequenceState_textBox = new System.Windows.Forms.TextBox();
            currentSeqID_textBox = new System.Windows.Forms.TextBox();
            AbortSeq_button = new System.Windows.Forms.Button();
            CancelSeq_button = new System.Windows.Forms.Button();
            currentSeq_button = new System.Windows.Forms.Button();
            AutomaticCorrection_groupBox = new System.Windows.Forms.GroupBox();
            AutomaticCorrectionProcessLog_checkBox = new System.Windows.Forms.CheckBox();
            AutomaticCorrectionClearManualCorrection_checkBox = new System.Windows.Forms.CheckBox();
            AutomaticCorrectionClearFirst_checkBox = new System.Windows.Forms.CheckBox();
            AutomaticCorrectionRemain_textBox = new System.Windows.Forms.TextBox();
            AutomaticCorrectionResult_textBox = new System.Windows.Forms.TextBox();
            AutomaticCorrectionResult_button = new System.Windows.Forms.Button();
            AutomaticCorrectionRemain_button = new System.Windows.Forms.Button();
            AutomaticCorrectionBegin_Button = new System.Windows.Forms.Button();
            toolTabPage = new System.Windows.Forms.TabPage();
            stockerPosition_Label = new System.Windows.Forms.Label();
            Name_TextBox = new System.Windows.Forms.TextBox();
            stockerPosition_TextBox = new System.Windows.Forms.TextBox();
            subIndex_TextBox = new System.Windows.Forms.TextBox();
            GetToolLife_Textbox = new System.Windows.Forms.TextBox();
            GetToolName_Textbox = new System.Windows.Forms.TextBox();
            toolType_TextBox = new System.Windows.Forms.TextBox();
            GetInsertResult_Textbox = new System.Windows.Forms.TextBox();
            Life_TextBox = new System.Windows.Forms.TextBox();
            WorkTime0_TextBox = new System.Windows.Forms.TextBox();
            WorkTime1_TextBox = new System.Windows.Forms.TextBox();
            SetToolLife_Textbox = new System.Windows.Forms.TextBox();
            WorkTime2_TextBox = new System.Windows.Forms.TextBox();
            SetToolName_Textbox = new System.Windows.Forms.TextBox();
            SetInsertResult_Textbox = new System.Windows.Forms.TextBox();
            GetInsertTool_Button = new System.Windows.Forms.Button();
            SetInsertTool_Button = new System.Windows.Forms.Button();
            SubIndex_Label = new System.Windows.Forms.Label();
            toolType_Label = new System.Windows.Forms.Label();
            GetToolLifeResult_label = new System.Windows.Forms.Label();
            ToolName_label = new System.Windows.Forms.Label();
            GetToolNameResult_label = new System.Windows.Forms.Label();
            ToolLife_label = new System.Windows.Forms.Label();
            GetInsertToolResult_label = new System.Windows.Forms.Label();
            ToolWorkTime_label = new System.Windows.Forms.Label();
            SetToolLifeResult_label = new System.Windows.Forms.Label();
            SetToolNameResult_label = new System.Windows.Forms.Label();
            SetInsertToolResult_label = new System.Windows.Forms.Label();
            Get_Button = new System.Windows.Forms.Button();
            Set_Button = new System.Windows.Forms.Button();
            tabControl = new System.Windows.Forms.TabControl();
            button1 = new System.Windows.Forms.Button();
            dataGridView1 = new System.Windows.Forms.DataGridView();
            generalTabPage.SuspendLayout();
            colorScheme_groupBox.SuspendLayout();
            diskPage.SuspendLayout();
            JobTestPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(ProcessingJob_DataGridView)).BeginInit();
            MachineTestPage.SuspendLayout();
            SpindleRunIn_groupBox.SuspendLayout();
            Sequence_groupBox.SuspendLayout();
            AutomaticCorrection_groupBox.SuspendLayout();
            toolTabPage.SuspendLayout();
            tabControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // Error_textBox
            // 
            this.Error_textBox.Location = new System.Drawing.Point(263, 498);
            this.Error_textBox.Name = "Error_textBox";
            this.Error_textBox.ReadOnly = true;
            this.Error_textBox.Size = new System.Drawing.Size(100, 20);
            this.Error_textBox.TabIndex = 5;
            // 
            // getError_button
            // 
            this.getError_button.Location = new System.Drawing.Point(199, 496);
            this.getError_button.Name = "getError_button";
            this.getError_button.Size = new System.Drawing.Size(58, 23);
            this.getError_button.TabIndex = 4;
            this.getError_button.Text = "GetError";
            this.getError_button.UseVisualStyleBackColor = true;
            this.getError_button.Click += new System.EventHandler(this.getError_button_Click);
            // 
            // AutoUpdateCount_textBox
            // 
            this.AutoUpdateCount_textBox.Location = new System.Drawing.Point(96, 498);
            this.AutoUpdateCount_textBox.Name = "AutoUpdateCount_textBox";
            this.AutoUpdateCount_textBox.ReadOnly = true;
            this.AutoUpdateCount_textBox.Size = new System.Drawing.Size(54, 20);
            this.AutoUpdateCount_textBox.TabIndex = 3;
            // 
            // AutoUpdate_checkBox
            // 
            this.AutoUpdate_checkBox.AutoSize = true;
            this.AutoUpdate_checkBox.Location = new System.Drawing.Point(4, 500);
            this.AutoUpdate_checkBox.Name = "AutoUpdate_checkBox";
            this.AutoUpdate_checkBox.Size = new System.Drawing.Size(86, 17);
            this.AutoUpdate_checkBox.TabIndex = 1;
            this.AutoUpdate_checkBox.Text = "Auto Update";
            this.AutoUpdate_checkBox.UseVisualStyleBackColor = true;
            this.AutoUpdate_checkBox.CheckedChanged += new System.EventHandler(this.AutoUpdate_checkBox_CheckedChanged);
            // 
            // generalTabPage
            // 
            this.generalTabPage.Controls.Add(colorScheme_groupBox);
            this.generalTabPage.Location = new System.Drawing.Point(4, 22);
            this.generalTabPage.Name = "generalTabPage";
            this.generalTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.generalTabPage.Size = new System.Drawing.Size(359, 468);
            this.generalTabPage.TabIndex = 5;
            this.generalTabPage.Text = "General";
            this.generalTabPage.UseVisualStyleBackColor = true;
            // 
            // colorScheme_groupBox
            // 
            this.colorScheme_groupBox.Controls.Add(colorButton_15);
            this.colorScheme_groupBox.Controls.Add(colorButton_14);
            this.colorScheme_groupBox.Controls.Add(colorButton_13);
            this.colorScheme_groupBox.Controls.Add(colorButton_12);
            this.colorScheme_groupBox.Controls.Add(colorButton_11);
            this.colorScheme_groupBox.Controls.Add(colorButton_10);
            this.colorScheme_groupBox.Controls.Add(colorButton_9);
            this.colorScheme_groupBox.Controls.Add(colorButton_8);
            this.colorScheme_groupBox.Controls.Add(colorButton_7);
            this.colorScheme_groupBox.Controls.Add(colorButton_6);
            this.colorScheme_groupBox.Controls.Add(colorButton_5);
            this.colorScheme_groupBox.Controls.Add(colorButton_4);
            this.colorScheme_groupBox.Controls.Add(colorButton_3);
            this.colorScheme_groupBox.Controls.Add(colorButton_2);
            this.colorScheme_groupBox.Controls.Add(colorButton_1);
            this.colorScheme_groupBox.Location = new System.Drawing.Point(7, 7);
            this.colorScheme_groupBox.Name = "colorScheme_groupBox";
            this.colorScheme_groupBox.Size = new System.Drawing.Size(344, 167);
            this.colorScheme_groupBox.TabIndex = 1;
            this.colorScheme_groupBox.TabStop = false;
            this.colorScheme_groupBox.Text = "Color Scheme";
            // 
            // colorButton_15
            // 
            this.colorButton_15.Location = new System.Drawing.Point(256, 115);
            this.colorButton_15.Name = "colorButton_15";
            this.colorButton_15.Size = new System.Drawing.Size(50, 23);
            this.colorButton_15.TabIndex = 15;
            this.colorButton_15.Text = "button11";
            this.colorButton_15.UseVisualStyleBackColor = true;
            this.colorButton_15.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_14
            // 
            this.colorButton_14.Location = new System.Drawing.Point(200, 115);
            this.colorButton_14.Name = "colorButton_14";
            this.colorButton_14.Size = new System.Drawing.Size(50, 23);
            this.colorButton_14.TabIndex = 14;
            this.colorButton_14.Text = "button12";
            this.colorButton_14.UseVisualStyleBackColor = true;
            this.colorButton_14.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_13
            // 
            this.colorButton_13.Location = new System.Drawing.Point(144, 115);
            this.colorButton_13.Name = "colorButton_13";
            this.colorButton_13.Size = new System.Drawing.Size(50, 23);
            this.colorButton_13.TabIndex = 13;
            this.colorButton_13.Text = "button13";
            this.colorButton_13.UseVisualStyleBackColor = true;
            this.colorButton_13.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_12
            // 
            this.colorButton_12.Location = new System.Drawing.Point(88, 115);
            this.colorButton_12.Name = "colorButton_12";
            this.colorButton_12.Size = new System.Drawing.Size(50, 23);
            this.colorButton_12.TabIndex = 12;
            this.colorButton_12.Text = "button14";
            this.colorButton_12.UseVisualStyleBackColor = true;
            this.colorButton_12.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_11
            // 
            this.colorButton_11.Location = new System.Drawing.Point(32, 115);
            this.colorButton_11.Name = "colorButton_11";
            this.colorButton_11.Size = new System.Drawing.Size(50, 23);
            this.colorButton_11.TabIndex = 11;
            this.colorButton_11.Text = "button15";
            this.colorButton_11.UseVisualStyleBackColor = true;
            this.colorButton_11.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_10
            // 
            this.colorButton_10.Location = new System.Drawing.Point(256, 73);
            this.colorButton_10.Name = "colorButton_10";
            this.colorButton_10.Size = new System.Drawing.Size(50, 23);
            this.colorButton_10.TabIndex = 10;
            this.colorButton_10.Text = "button6";
            this.colorButton_10.UseVisualStyleBackColor = true;
            this.colorButton_10.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_9
            // 
            this.colorButton_9.Location = new System.Drawing.Point(200, 73);
            this.colorButton_9.Name = "colorButton_9";
            this.colorButton_9.Size = new System.Drawing.Size(50, 23);
            this.colorButton_9.TabIndex = 9;
            this.colorButton_9.Text = "button7";
            this.colorButton_9.UseVisualStyleBackColor = true;
            this.colorButton_9.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_8
            // 
            this.colorButton_8.Location = new System.Drawing.Point(144, 73);
            this.colorButton_8.Name = "colorButton_8";
            this.colorButton_8.Size = new System.Drawing.Size(50, 23);
            this.colorButton_8.TabIndex = 8;
            this.colorButton_8.Text = "button8";
            this.colorButton_8.UseVisualStyleBackColor = true;
            this.colorButton_8.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_7
            // 
            this.colorButton_7.Location = new System.Drawing.Point(88, 73);
            this.colorButton_7.Name = "colorButton_7";
            this.colorButton_7.Size = new System.Drawing.Size(50, 23);
            this.colorButton_7.TabIndex = 7;
            this.colorButton_7.Text = "button9";
            this.colorButton_7.UseVisualStyleBackColor = true;
            this.colorButton_7.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_6
            // 
            this.colorButton_6.Location = new System.Drawing.Point(32, 73);
            this.colorButton_6.Name = "colorButton_6";
            this.colorButton_6.Size = new System.Drawing.Size(50, 23);
            this.colorButton_6.TabIndex = 6;
            this.colorButton_6.Text = "button10";
            this.colorButton_6.UseVisualStyleBackColor = true;
            this.colorButton_6.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_5
            // 
            this.colorButton_5.Location = new System.Drawing.Point(256, 32);
            this.colorButton_5.Name = "colorButton_5";
            this.colorButton_5.Size = new System.Drawing.Size(50, 23);
            this.colorButton_5.TabIndex = 5;
            this.colorButton_5.Text = "button5";
            this.colorButton_5.UseVisualStyleBackColor = true;
            this.colorButton_5.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_4
            // 
            this.colorButton_4.Location = new System.Drawing.Point(200, 32);
            this.colorButton_4.Name = "colorButton_4";
            this.colorButton_4.Size = new System.Drawing.Size(50, 23);
            this.colorButton_4.TabIndex = 4;
            this.colorButton_4.Text = "button4";
            this.colorButton_4.UseVisualStyleBackColor = true;
            this.colorButton_4.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_3
            // 
            this.colorButton_3.Location = new System.Drawing.Point(144, 32);
            this.colorButton_3.Name = "colorButton_3";
            this.colorButton_3.Size = new System.Drawing.Size(50, 23);
            this.colorButton_3.TabIndex = 3;
            this.colorButton_3.Text = "button3";
            this.colorButton_3.UseVisualStyleBackColor = true;
            this.colorButton_3.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_2
            // 
            this.colorButton_2.Location = new System.Drawing.Point(88, 32);
            this.colorButton_2.Name = "colorButton_2";
            this.colorButton_2.Size = new System.Drawing.Size(50, 23);
            this.colorButton_2.TabIndex = 2;
            this.colorButton_2.Text = "button2";
            this.colorButton_2.UseVisualStyleBackColor = true;
            this.colorButton_2.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // colorButton_1
            // 
            this.colorButton_1.Location = new System.Drawing.Point(32, 32);
            this.colorButton_1.Name = "colorButton_1";
            this.colorButton_1.Size = new System.Drawing.Size(50, 23);
            this.colorButton_1.TabIndex = 1;
            this.colorButton_1.Text = "button1";
            this.colorButton_1.UseVisualStyleBackColor = true;
            this.colorButton_1.Click += new System.EventHandler(this.colorButton_Click);
            // 
            // diskPage
            // 
            this.diskPage.Controls.Add(Disk_StockerEnabled_checkBox);
            this.diskPage.Controls.Add(Disk_SetStockerEnabled_button);
            this.diskPage.Controls.Add(Disk_GetStockerEnable_button);
            this.diskPage.Controls.Add(Disk_SetStockerName_button);
            this.diskPage.Controls.Add(Disk_GetStockerName_button);
            this.diskPage.Controls.Add(Disk_StockerName_textBox);
            this.diskPage.Controls.Add(Disk_StockerID_textBox);
            this.diskPage.Controls.Add(Disk_AdapterJobStatus_textBox);
            this.diskPage.Controls.Add(Disk_MagazineStatus_textBox);
            this.diskPage.Controls.Add(Disk_CurrentStocker_textBox);
            this.diskPage.Controls.Add(Disk_stockName_label);
            this.diskPage.Controls.Add(Disk_stockID_label);
            this.diskPage.Controls.Add(Disk_AdapterJobStatus_button);
            this.diskPage.Controls.Add(Disk_MagazineStatus_button);
            this.diskPage.Controls.Add(Disk_CurrentStocker_button);
            this.diskPage.Location = new System.Drawing.Point(4, 22);
            this.diskPage.Name = "diskPage";
            this.diskPage.Padding = new System.Windows.Forms.Padding(3);
            this.diskPage.Size = new System.Drawing.Size(359, 468);
            this.diskPage.TabIndex = 3;
            this.diskPage.Text = "Disk";
            this.diskPage.UseVisualStyleBackColor = true;
            // 
            // Disk_StockerEnabled_checkBox
            // 
            this.Disk_StockerEnabled_checkBox.AutoSize = true;
            this.Disk_StockerEnabled_checkBox.Location = new System.Drawing.Point(12, 166);
            this.Disk_StockerEnabled_checkBox.Name = "Disk_StockerEnabled_checkBox";
            this.Disk_StockerEnabled_checkBox.Size = new System.Drawing.Size(65, 17);
            this.Disk_StockerEnabled_checkBox.TabIndex = 15;
            this.Disk_StockerEnabled_checkBox.Text = "Enabled";
            this.Disk_StockerEnabled_checkBox.UseVisualStyleBackColor = true;
            // 
            // Disk_SetStockerEnabled_button
            // 
            this.Disk_SetStockerEnabled_button.Location = new System.Drawing.Point(128, 162);
            this.Disk_SetStockerEnabled_button.Name = "Disk_SetStockerEnabled_button";
            this.Disk_SetStockerEnabled_button.Size = new System.Drawing.Size(36, 23);
            this.Disk_SetStockerEnabled_button.TabIndex = 14;
            this.Disk_SetStockerEnabled_button.Text = "Set";
            this.Disk_SetStockerEnabled_button.UseVisualStyleBackColor = true;
            this.Disk_SetStockerEnabled_button.Click += new System.EventHandler(this.SetStockerEnabled_button_Click);
            // 
            // Disk_GetStockerEnable_button
            // 
            this.Disk_GetStockerEnable_button.Location = new System.Drawing.Point(83, 162);
            this.Disk_GetStockerEnable_button.Name = "Disk_GetStockerEnable_button";
            this.Disk_GetStockerEnable_button.Size = new System.Drawing.Size(39, 23);
            this.Disk_GetStockerEnable_button.TabIndex = 13;
            this.Disk_GetStockerEnable_button.Text = "Get";
            this.Disk_GetStockerEnable_button.UseVisualStyleBackColor = true;
            this.Disk_GetStockerEnable_button.Click += new System.EventHandler(this.GetStockerEnable_button_Click);
            // 
            // Disk_SetStockerName_button
            // 
            this.Disk_SetStockerName_button.Location = new System.Drawing.Point(278, 116);
            this.Disk_SetStockerName_button.Name = "Disk_SetStockerName_button";
            this.Disk_SetStockerName_button.Size = new System.Drawing.Size(37, 23);
            this.Disk_SetStockerName_button.TabIndex = 11;
            this.Disk_SetStockerName_button.Text = "Set";
            this.Disk_SetStockerName_button.UseVisualStyleBackColor = true;
            this.Disk_SetStockerName_button.Click += new System.EventHandler(this.SetStockerName_button_Click);
            // 
            // Disk_GetStockerName_button
            // 
            this.Disk_GetStockerName_button.Location = new System.Drawing.Point(239, 116);
            this.Disk_GetStockerName_button.Name = "Disk_GetStockerName_button";
            this.Disk_GetStockerName_button.Size = new System.Drawing.Size(33, 23);
            this.Disk_GetStockerName_button.TabIndex = 10;
            this.Disk_GetStockerName_button.Text = "Get";
            this.Disk_GetStockerName_button.UseVisualStyleBackColor = true;
            this.Disk_GetStockerName_button.Click += new System.EventHandler(this.GetStockerName_button_Click);
            // 
            // Disk_StockerName_textBox
            // 
            this.Disk_StockerName_textBox.Location = new System.Drawing.Point(133, 118);
            this.Disk_StockerName_textBox.Name = "Disk_StockerName_textBox";
            this.Disk_StockerName_textBox.Size = new System.Drawing.Size(100, 20);
            this.Disk_StockerName_textBox.TabIndex = 9;
            // 
            // Disk_StockerID_textBox
            // 
            this.Disk_StockerID_textBox.Location = new System.Drawing.Point(36, 118);
            this.Disk_StockerID_textBox.Name = "Disk_StockerID_textBox";
            this.Disk_StockerID_textBox.Size = new System.Drawing.Size(40, 20);
            this.Disk_StockerID_textBox.TabIndex = 7;
            // 
            // Disk_AdapterJobStatus_textBox
            // 
            this.Disk_AdapterJobStatus_textBox.Location = new System.Drawing.Point(118, 82);
            this.Disk_AdapterJobStatus_textBox.Name = "Disk_AdapterJobStatus_textBox";
            this.Disk_AdapterJobStatus_textBox.ReadOnly = true;
            this.Disk_AdapterJobStatus_textBox.Size = new System.Drawing.Size(165, 20);
            this.Disk_AdapterJobStatus_textBox.TabIndex = 5;
            // 
            // Disk_MagazineStatus_textBox
            // 
            this.Disk_MagazineStatus_textBox.Location = new System.Drawing.Point(118, 53);
            this.Disk_MagazineStatus_textBox.Name = "Disk_MagazineStatus_textBox";
            this.Disk_MagazineStatus_textBox.ReadOnly = true;
            this.Disk_MagazineStatus_textBox.Size = new System.Drawing.Size(165, 20);
            this.Disk_MagazineStatus_textBox.TabIndex = 4;
            // 
            // Disk_CurrentStocker_textBox
            // 
            this.Disk_CurrentStocker_textBox.Location = new System.Drawing.Point(118, 23);
            this.Disk_CurrentStocker_textBox.Name = "Disk_CurrentStocker_textBox";
            this.Disk_CurrentStocker_textBox.ReadOnly = true;
            this.Disk_CurrentStocker_textBox.Size = new System.Drawing.Size(100, 20);
            this.Disk_CurrentStocker_textBox.TabIndex = 3;
            // 
            // Disk_stockName_label
            // 
            this.Disk_stockName_label.AutoSize = true;
            this.Disk_stockName_label.Location = new System.Drawing.Point(89, 121);
            this.Disk_stockName_label.Name = "Disk_stockName_label";
            this.Disk_stockName_label.Size = new System.Drawing.Size(38, 13);
            this.Disk_stockName_label.TabIndex = 8;
            this.Disk_stockName_label.Text = "Name:";
            // 
            // Disk_stockID_label
            // 
            this.Disk_stockID_label.AutoSize = true;
            this.Disk_stockID_label.Location = new System.Drawing.Point(9, 121);
            this.Disk_stockID_label.Name = "Disk_stockID_label";
            this.Disk_stockID_label.Size = new System.Drawing.Size(21, 13);
            this.Disk_stockID_label.TabIndex = 6;
            this.Disk_stockID_label.Text = "ID:";
            // 
            // Disk_AdapterJobStatus_button
            // 
            this.Disk_AdapterJobStatus_button.Location = new System.Drawing.Point(6, 80);
            this.Disk_AdapterJobStatus_button.Name = "Disk_AdapterJobStatus_button";
            this.Disk_AdapterJobStatus_button.Size = new System.Drawing.Size(106, 23);
            this.Disk_AdapterJobStatus_button.TabIndex = 2;
            this.Disk_AdapterJobStatus_button.Text = "AdapterJobStatus";
            this.Disk_AdapterJobStatus_button.UseVisualStyleBackColor = true;
            this.Disk_AdapterJobStatus_button.Click += new System.EventHandler(this.AdapterJobStatus_button_Click);
            // 
            // Disk_MagazineStatus_button
            // 
            this.Disk_MagazineStatus_button.Location = new System.Drawing.Point(7, 51);
            this.Disk_MagazineStatus_button.Name = "Disk_MagazineStatus_button";
            this.Disk_MagazineStatus_button.Size = new System.Drawing.Size(105, 23);
            this.Disk_MagazineStatus_button.TabIndex = 1;
            this.Disk_MagazineStatus_button.Text = "MagazineStatus";
            this.Disk_MagazineStatus_button.UseVisualStyleBackColor = true;
            this.Disk_MagazineStatus_button.Click += new System.EventHandler(this.MagazineStatus_button_Click);
            // 
            // Disk_CurrentStocker_button
            // 
            this.Disk_CurrentStocker_button.Location = new System.Drawing.Point(7, 21);
            this.Disk_CurrentStocker_button.Name = "Disk_CurrentStocker_button";
            this.Disk_CurrentStocker_button.Size = new System.Drawing.Size(105, 23);
            this.Disk_CurrentStocker_button.TabIndex = 0;
            this.Disk_CurrentStocker_button.Text = "CurrentStocker";
            this.Disk_CurrentStocker_button.UseVisualStyleBackColor = true;
            this.Disk_CurrentStocker_button.Click += new System.EventHandler(this.CurrentStocker_button_Click);
            // 
            // JobTestPage
            // 
            this.JobTestPage.Controls.Add(this.JobCurrentIndex_button);
            this.JobTestPage.Controls.Add(this.JobCurrentIndex_textBox);
            this.JobTestPage.Controls.Add(this.PreprocessorStatus_textBox);
            this.JobTestPage.Controls.Add(this.PreprocessorError_textBox);
            this.JobTestPage.Controls.Add(this.EstimatedTime_textBox);
            this.JobTestPage.Controls.Add(this.RemainingTime_textBox);
            this.JobTestPage.Controls.Add(this.ElapsedTime_textBox);
            this.JobTestPage.Controls.Add(this.DeleteJob_textBox);
            this.JobTestPage.Controls.Add(this.JobCount_textBox);
            this.JobTestPage.Controls.Add(this.PreprocessError_button);
            this.JobTestPage.Controls.Add(this.PreprocessStatus_button);
            this.JobTestPage.Controls.Add(this.EstimatedTime_button);
            this.JobTestPage.Controls.Add(this.RemainingTime_button);
            this.JobTestPage.Controls.Add(this.ElapsedTime_button);
            this.JobTestPage.Controls.Add(this.GetJobInfo_button);
            this.JobTestPage.Controls.Add(this.ProcessingJob_DataGridView);
            this.JobTestPage.Controls.Add(this.DeleteJob_button);
            this.JobTestPage.Controls.Add(this.JobCount_button);
            this.JobTestPage.Controls.Add(this.JobResume_button);
            this.JobTestPage.Controls.Add(this.JobPause_button);
            this.JobTestPage.Controls.Add(this.JobCancel_button);
            this.JobTestPage.Controls.Add(this.jobOutputFile_button);
            this.JobTestPage.Location = new System.Drawing.Point(4, 22);
            this.JobTestPage.Name = "JobTestPage";
            this.JobTestPage.Padding = new System.Windows.Forms.Padding(3);
            this.JobTestPage.Size = new System.Drawing.Size(359, 468);
            this.JobTestPage.TabIndex = 2;
            this.JobTestPage.Text = "jobPage";
            this.JobTestPage.UseVisualStyleBackColor = true;
            // 
            // JobCurrentIndex_button
            // 
            this.JobCurrentIndex_button.Location = new System.Drawing.Point(9, 55);
            this.JobCurrentIndex_button.Name = "JobCurrentIndex_button";
            this.JobCurrentIndex_button.Size = new System.Drawing.Size(75, 23);
            this.JobCurrentIndex_button.TabIndex = 23;
            this.JobCurrentIndex_button.Text = "CurrentIndex";
            this.JobCurrentIndex_button.UseVisualStyleBackColor = true;
            this.JobCurrentIndex_button.Click += new System.EventHandler(this.JobCurrentIndex_button_Click);
            // 
            // JobCurrentIndex_textBox
            // 
            this.JobCurrentIndex_textBox.Location = new System.Drawing.Point(92, 57);
            this.JobCurrentIndex_textBox.Name = "JobCurrentIndex_textBox";
            this.JobCurrentIndex_textBox.ReadOnly = true;
            this.JobCurrentIndex_textBox.Size = new System.Drawing.Size(55, 20);
            this.JobCurrentIndex_textBox.TabIndex = 22;
            // 
            // PreprocessorStatus_textBox
            // 
            this.PreprocessorStatus_textBox.Location = new System.Drawing.Point(287, 325);
            this.PreprocessorStatus_textBox.Name = "PreprocessorStatus_textBox";
            this.PreprocessorStatus_textBox.ReadOnly = true;
            this.PreprocessorStatus_textBox.Size = new System.Drawing.Size(64, 20);
            this.PreprocessorStatus_textBox.TabIndex = 20;
            // 
            // PreprocessorError_textBox
            // 
            this.PreprocessorError_textBox.Location = new System.Drawing.Point(183, 381);
            this.PreprocessorError_textBox.Name = "PreprocessorError_textBox";
            this.PreprocessorError_textBox.ReadOnly = true;
            this.PreprocessorError_textBox.Size = new System.Drawing.Size(168, 20);
            this.PreprocessorError_textBox.TabIndex = 19;
            // 
            // EstimatedTime_textBox
            // 
            this.EstimatedTime_textBox.Location = new System.Drawing.Point(111, 383);
            this.EstimatedTime_textBox.Name = "EstimatedTime_textBox";
            this.EstimatedTime_textBox.ReadOnly = true;
            this.EstimatedTime_textBox.Size = new System.Drawing.Size(66, 20);
            this.EstimatedTime_textBox.TabIndex = 18;
            // 
            // RemainingTime_textBox
            // 
            this.RemainingTime_textBox.Location = new System.Drawing.Point(111, 354);
            this.RemainingTime_textBox.Name = "RemainingTime_textBox";
            this.RemainingTime_textBox.ReadOnly = true;
            this.RemainingTime_textBox.Size = new System.Drawing.Size(66, 20);
            this.RemainingTime_textBox.TabIndex = 17;
            // 
            // ElapsedTime_textBox
            // 
            this.ElapsedTime_textBox.Location = new System.Drawing.Point(111, 325);
            this.ElapsedTime_textBox.Name = "ElapsedTime_textBox";
            this.ElapsedTime_textBox.ReadOnly = true;
            this.ElapsedTime_textBox.Size = new System.Drawing.Size(66, 20);
            this.ElapsedTime_textBox.TabIndex = 16;
            // 
            // DeleteJob_textBox
            // 
            this.DeleteJob_textBox.Location = new System.Drawing.Point(173, 28);
            this.DeleteJob_textBox.Name = "DeleteJob_textBox";
            this.DeleteJob_textBox.Size = new System.Drawing.Size(75, 20);
            this.DeleteJob_textBox.TabIndex = 7;
            // 
            // JobCount_textBox
            // 
            this.JobCount_textBox.Location = new System.Drawing.Point(92, 28);
            this.JobCount_textBox.Name = "JobCount_textBox";
            this.JobCount_textBox.ReadOnly = true;
            this.JobCount_textBox.Size = new System.Drawing.Size(55, 20);
            this.JobCount_textBox.TabIndex = 5;
            // 
            // PreprocessError_button
            // 
            this.PreprocessError_button.Location = new System.Drawing.Point(183, 352);
            this.PreprocessError_button.Name = "PreprocessError_button";
            this.PreprocessError_button.Size = new System.Drawing.Size(98, 23);
            this.PreprocessError_button.TabIndex = 15;
            this.PreprocessError_button.Text = "PreprocessError";
            this.PreprocessError_button.UseVisualStyleBackColor = true;
            this.PreprocessError_button.Click += new System.EventHandler(this.PreprocessError_button_Click);
            // 
            // PreprocessStatus_button
            // 
            this.PreprocessStatus_button.Location = new System.Drawing.Point(183, 322);
            this.PreprocessStatus_button.Name = "PreprocessStatus_button";
            this.PreprocessStatus_button.Size = new System.Drawing.Size(98, 23);
            this.PreprocessStatus_button.TabIndex = 14;
            this.PreprocessStatus_button.Text = "PreprocessStatus";
            this.PreprocessStatus_button.UseVisualStyleBackColor = true;
            this.PreprocessStatus_button.Click += new System.EventHandler(this.PreprocessStatus_button_Click);
            // 
            // EstimatedTime_button
            // 
            this.EstimatedTime_button.Location = new System.Drawing.Point(8, 381);
            this.EstimatedTime_button.Name = "EstimatedTime_button";
            this.EstimatedTime_button.Size = new System.Drawing.Size(97, 23);
            this.EstimatedTime_button.TabIndex = 13;
            this.EstimatedTime_button.Text = "EstimatedTime";
            this.EstimatedTime_button.UseVisualStyleBackColor = true;
            this.EstimatedTime_button.Click += new System.EventHandler(this.EstimatedTime_button_Click);
            // 
            // RemainingTime_button
            // 
            this.RemainingTime_button.Location = new System.Drawing.Point(9, 352);
            this.RemainingTime_button.Name = "RemainingTime_button";
            this.RemainingTime_button.Size = new System.Drawing.Size(96, 23);
            this.RemainingTime_button.TabIndex = 12;
            this.RemainingTime_button.Text = "RemainingTime";
            this.RemainingTime_button.UseVisualStyleBackColor = true;
            this.RemainingTime_button.Click += new System.EventHandler(this.RemainingTime_button_Click);
            // 
            // ElapsedTime_button
            // 
            this.ElapsedTime_button.Location = new System.Drawing.Point(9, 323);
            this.ElapsedTime_button.Name = "ElapsedTime_button";
            this.ElapsedTime_button.Size = new System.Drawing.Size(96, 23);
            this.ElapsedTime_button.TabIndex = 11;
            this.ElapsedTime_button.Text = "ElapsedTime";
            this.ElapsedTime_button.UseVisualStyleBackColor = true;
            this.ElapsedTime_button.Click += new System.EventHandler(this.ElapsedTime_button_Click);
            // 
            // GetJobInfo_button
            // 
            this.GetJobInfo_button.Location = new System.Drawing.Point(9, 281);
            this.GetJobInfo_button.Name = "GetJobInfo_button";
            this.GetJobInfo_button.Size = new System.Drawing.Size(75, 23);
            this.GetJobInfo_button.TabIndex = 10;
            this.GetJobInfo_button.Text = "GetJobInfo";
            this.GetJobInfo_button.UseVisualStyleBackColor = true;
            this.GetJobInfo_button.Click += new System.EventHandler(this.GetJobInfo_button_Click);
            // 
            // ProcessingJob_DataGridView
            // 
            this.ProcessingJob_DataGridView.AllowUserToAddRows = false;
            this.ProcessingJob_DataGridView.AllowUserToDeleteRows = false;
            this.ProcessingJob_DataGridView.AllowUserToResizeColumns = false;
            this.ProcessingJob_DataGridView.AllowUserToResizeRows = false;
            this.ProcessingJob_DataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
            this.ProcessingJob_DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.ProcessingJob_DataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ProcessingJob_FileNameColumn,
            this.ProcessingJobEstimated_Column,
            this.ProcessingJobRemaining_Column});
            this.ProcessingJob_DataGridView.Location = new System.Drawing.Point(9, 101);
            this.ProcessingJob_DataGridView.Name = "ProcessingJob_DataGridView";
            this.ProcessingJob_DataGridView.RowHeadersVisible = false;
            this.ProcessingJob_DataGridView.Size = new System.Drawing.Size(342, 173);
            this.ProcessingJob_DataGridView.TabIndex = 9;
            // 
            // ProcessingJob_FileNameColumn
            // 
            this.ProcessingJob_FileNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.ProcessingJob_FileNameColumn.HeaderText = "FileName";
            this.ProcessingJob_FileNameColumn.Name = "ProcessingJob_FileNameColumn";
            // 
            // ProcessingJobEstimated_Column
            // 
            this.ProcessingJobEstimated_Column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.ProcessingJobEstimated_Column.HeaderText = "Estimate[sec]";
            this.ProcessingJobEstimated_Column.Name = "ProcessingJobEstimated_Column";
            this.ProcessingJobEstimated_Column.Width = 95;
            // 
            // ProcessingJobRemaining_Column
            // 
            this.ProcessingJobRemaining_Column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.ProcessingJobRemaining_Column.HeaderText = "Remaining[sec]";
            this.ProcessingJobRemaining_Column.Name = "ProcessingJobRemaining_Column";
            this.ProcessingJobRemaining_Column.Width = 105;
            // 
            // DeleteJob_button
            // 
            this.DeleteJob_button.Location = new System.Drawing.Point(254, 26);
            this.DeleteJob_button.Name = "DeleteJob_button";
            this.DeleteJob_button.Size = new System.Drawing.Size(64, 23);
            this.DeleteJob_button.TabIndex = 8;
            this.DeleteJob_button.Text = "DeleteJob";
            this.DeleteJob_button.UseVisualStyleBackColor = true;
            this.DeleteJob_button.Click += new System.EventHandler(this.DeleteJob_button_Click);
            // 
            // JobCount_button
            // 
            this.JobCount_button.Location = new System.Drawing.Point(9, 26);
            this.JobCount_button.Name = "JobCount_button";
            this.JobCount_button.Size = new System.Drawing.Size(77, 23);
            this.JobCount_button.TabIndex = 4;
            this.JobCount_button.Text = "JobCount";
            this.JobCount_button.UseVisualStyleBackColor = true;
            this.JobCount_button.Click += new System.EventHandler(this.JobCount_button_Click);
            // 
            // JobResume_button
            // 
            this.JobResume_button.Location = new System.Drawing.Point(92, 439);
            this.JobResume_button.Name = "JobResume_button";
            this.JobResume_button.Size = new System.Drawing.Size(75, 23);
            this.JobResume_button.TabIndex = 3;
            this.JobResume_button.Text = "Resume";
            this.JobResume_button.UseVisualStyleBackColor = true;
            this.JobResume_button.Click += new System.EventHandler(this.JobResume_button_Click);
            // 
            // JobPause_button
            // 
            this.JobPause_button.Location = new System.Drawing.Point(183, 439);
            this.JobPause_button.Name = "JobPause_button";
            this.JobPause_button.Size = new System.Drawing.Size(75, 23);
            this.JobPause_button.TabIndex = 2;
            this.JobPause_button.Text = "Pause";
            this.JobPause_button.UseVisualStyleBackColor = true;
            this.JobPause_button.Click += new System.EventHandler(this.JobPause_button_Click);
            // 
            // JobCancel_button
            // 
            this.JobCancel_button.Location = new System.Drawing.Point(276, 439);
            this.JobCancel_button.Name = "JobCancel_button";
            this.JobCancel_button.Size = new System.Drawing.Size(75, 23);
            this.JobCancel_button.TabIndex = 1;
            this.JobCancel_button.Text = "Cancel";
            this.JobCancel_button.UseVisualStyleBackColor = true;
            this.JobCancel_button.Click += new System.EventHandler(this.JobCancel_button_Click);
            // 
            // jobOutputFile_button
            // 
            this.jobOutputFile_button.Location = new System.Drawing.Point(8, 439);
            this.jobOutputFile_button.Name = "jobOutputFile_button";
            this.jobOutputFile_button.Size = new System.Drawing.Size(75, 23);
            this.jobOutputFile_button.TabIndex = 0;
            this.jobOutputFile_button.Text = "Output File";
            this.jobOutputFile_button.UseVisualStyleBackColor = true;
            this.jobOutputFile_button.Click += new System.EventHandler(this.jobOutputFile_button_Click);
            // 
            // MachineTestPage
            // 
            this.MachineTestPage.Controls.Add(this.SpindleRunIn_groupBox);
            this.MachineTestPage.Controls.Add(this.Sequence_groupBox);
            this.MachineTestPage.Controls.Add(this.AutomaticCorrection_groupBox);
            this.MachineTestPage.Location = new System.Drawing.Point(4, 22);
            this.MachineTestPage.Name = "MachineTestPage";
            this.MachineTestPage.Padding = new System.Windows.Forms.Padding(3);
            this.MachineTestPage.Size = new System.Drawing.Size(359, 468);
            this.MachineTestPage.TabIndex = 1;
            this.MachineTestPage.Text = "Machine";
            this.MachineTestPage.UseVisualStyleBackColor = true;
            // 
            // SpindleRunIn_groupBox
            // 
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInStep_textBox);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInRemain_textBox);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInResult_textBox);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInStep_button);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInRemain_button);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInResult_button);
            this.SpindleRunIn_groupBox.Controls.Add(this.SpindleRunInBegin_button);
            this.SpindleRunIn_groupBox.Location = new System.Drawing.Point(6, 192);
            this.SpindleRunIn_groupBox.Name = "SpindleRunIn_groupBox";
            this.SpindleRunIn_groupBox.Size = new System.Drawing.Size(343, 103);
            this.SpindleRunIn_groupBox.TabIndex = 6;
            this.SpindleRunIn_groupBox.TabStop = false;
            this.SpindleRunIn_groupBox.Text = "SpindleRunIn";
            // 
            // SpindleRunInStep_textBox
            // 
            this.SpindleRunInStep_textBox.Location = new System.Drawing.Point(121, 73);
            this.SpindleRunInStep_textBox.Name = "SpindleRunInStep_textBox";
            this.SpindleRunInStep_textBox.ReadOnly = true;
            this.SpindleRunInStep_textBox.Size = new System.Drawing.Size(100, 20);
            this.SpindleRunInStep_textBox.TabIndex = 12;
            // 
            // SpindleRunInRemain_textBox
            // 
            this.SpindleRunInRemain_textBox.Location = new System.Drawing.Point(121, 47);
            this.SpindleRunInRemain_textBox.Name = "SpindleRunInRemain_textBox";
            this.SpindleRunInRemain_textBox.ReadOnly = true;
            this.SpindleRunInRemain_textBox.Size = new System.Drawing.Size(100, 20);
            this.SpindleRunInRemain_textBox.TabIndex = 11;
            // 
            // SpindleRunInResult_textBox
            // 
            this.SpindleRunInResult_textBox.Location = new System.Drawing.Point(121, 20);
            this.SpindleRunInResult_textBox.Name = "SpindleRunInResult_textBox";
            this.SpindleRunInResult_textBox.ReadOnly = true;
            this.SpindleRunInResult_textBox.Size = new System.Drawing.Size(100, 20);
            this.SpindleRunInResult_textBox.TabIndex = 8;
            // 
            // SpindleRunInStep_button
            // 
            this.SpindleRunInStep_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SpindleRunInStep_button.Location = new System.Drawing.Point(58, 73);
            this.SpindleRunInStep_button.Name = "SpindleRunInStep_button";
            this.SpindleRunInStep_button.Size = new System.Drawing.Size(56, 21);
            this.SpindleRunInStep_button.TabIndex = 10;
            this.SpindleRunInStep_button.Text = "Step";
            this.SpindleRunInStep_button.UseVisualStyleBackColor = true;
            this.SpindleRunInStep_button.Click += new System.EventHandler(this.SpindleRunInStep_button_Click);
            // 
            // SpindleRunInRemain_button
            // 
            this.SpindleRunInRemain_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SpindleRunInRemain_button.Location = new System.Drawing.Point(58, 46);
            this.SpindleRunInRemain_button.Name = "SpindleRunInRemain_button";
            this.SpindleRunInRemain_button.Size = new System.Drawing.Size(56, 21);
            this.SpindleRunInRemain_button.TabIndex = 9;
            this.SpindleRunInRemain_button.Text = "Remain";
            this.SpindleRunInRemain_button.UseVisualStyleBackColor = true;
            this.SpindleRunInRemain_button.Click += new System.EventHandler(this.SpindleRunInRemain_button_Click);
            // 
            // SpindleRunInResult_button
            // 
            this.SpindleRunInResult_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SpindleRunInResult_button.Location = new System.Drawing.Point(58, 19);
            this.SpindleRunInResult_button.Name = "SpindleRunInResult_button";
            this.SpindleRunInResult_button.Size = new System.Drawing.Size(56, 21);
            this.SpindleRunInResult_button.TabIndex = 8;
            this.SpindleRunInResult_button.Text = "Result";
            this.SpindleRunInResult_button.UseVisualStyleBackColor = true;
            this.SpindleRunInResult_button.Click += new System.EventHandler(this.SpindleRunInResult_button_Click);
            // 
            // SpindleRunInBegin_button
            // 
            this.SpindleRunInBegin_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.SpindleRunInBegin_button.Location = new System.Drawing.Point(6, 19);
            this.SpindleRunInBegin_button.Name = "SpindleRunInBegin_button";
            this.SpindleRunInBegin_button.Size = new System.Drawing.Size(46, 21);
            this.SpindleRunInBegin_button.TabIndex = 8;
            this.SpindleRunInBegin_button.Text = "Begin";
            this.SpindleRunInBegin_button.UseVisualStyleBackColor = true;
            this.SpindleRunInBegin_button.Click += new System.EventHandler(this.SpindleRunInBegin_button_Click);
            // 
            // Sequence_groupBox
            // 
            this.Sequence_groupBox.Controls.Add(this.currentSequenceState_textBox);
            this.Sequence_groupBox.Controls.Add(this.currentSeqID_textBox);
            this.Sequence_groupBox.Controls.Add(this.AbortSeq_button);
            this.Sequence_groupBox.Controls.Add(this.CancelSeq_button);
            this.Sequence_groupBox.Controls.Add(this.currentSeq_button);
            this.Sequence_groupBox.Location = new System.Drawing.Point(6, 7);
            this.Sequence_groupBox.Name = "Sequence_groupBox";
            this.Sequence_groupBox.Size = new System.Drawing.Size(343, 78);
            this.Sequence_groupBox.TabIndex = 2;
            this.Sequence_groupBox.TabStop = false;
            this.Sequence_groupBox.Text = "Sequence";
            // 
            // currentSequenceState_textBox
            // 
            this.currentSequenceState_textBox.Location = new System.Drawing.Point(144, 45);
            this.currentSequenceState_textBox.Name = "currentSequenceState_textBox";
            this.currentSequenceState_textBox.ReadOnly = true;
            this.currentSequenceState_textBox.Size = new System.Drawing.Size(193, 20);
            this.currentSequenceState_textBox.TabIndex = 4;
            // 
            // currentSeqID_textBox
            // 
            this.currentSeqID_textBox.Location = new System.Drawing.Point(144, 19);
            this.currentSeqID_textBox.Name = "currentSeqID_textBox";
            this.currentSeqID_textBox.ReadOnly = true;
            this.currentSeqID_textBox.Size = new System.Drawing.Size(193, 20);
            this.currentSeqID_textBox.TabIndex = 3;
            // 
            // AbortSeq_button
            // 
            this.AbortSeq_button.Location = new System.Drawing.Point(72, 46);
            this.AbortSeq_button.Name = "AbortSeq_button";
            this.AbortSeq_button.Size = new System.Drawing.Size(55, 21);
            this.AbortSeq_button.TabIndex = 2;
            this.AbortSeq_button.Text = "Abort";
            this.AbortSeq_button.UseVisualStyleBackColor = true;
            this.AbortSeq_button.Click += new System.EventHandler(this.AbortSeq_button_Click);
            // 
            // CancelSeq_button
            // 
            this.CancelSeq_button.Location = new System.Drawing.Point(6, 46);
            this.CancelSeq_button.Name = "CancelSeq_button";
            this.CancelSeq_button.Size = new System.Drawing.Size(60, 21);
            this.CancelSeq_button.TabIndex = 1;
            this.CancelSeq_button.Text = "Cancel";
            this.CancelSeq_button.UseVisualStyleBackColor = true;
            this.CancelSeq_button.Click += new System.EventHandler(this.CancelSeq_button_Click);
            // 
            // currentSeq_button
            // 
            this.currentSeq_button.Location = new System.Drawing.Point(6, 19);
            this.currentSeq_button.Name = "currentSeq_button";
            this.currentSeq_button.Size = new System.Drawing.Size(60, 21);
            this.currentSeq_button.TabIndex = 0;
            this.currentSeq_button.Text = "Current";
            this.currentSeq_button.UseVisualStyleBackColor = true;
            this.currentSeq_button.Click += new System.EventHandler(this.currentSeq_button_Click);
            // 
            // AutomaticCorrection_groupBox
            // 
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionProcessLog_checkBox);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionClearManualCorrection_checkBox);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionClearFirst_checkBox);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionRemain_textBox);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionResult_textBox);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionResult_button);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionRemain_button);
            this.AutomaticCorrection_groupBox.Controls.Add(this.AutomaticCorrectionBegin_Button);
            this.AutomaticCorrection_groupBox.Location = new System.Drawing.Point(6, 91);
            this.AutomaticCorrection_groupBox.Name = "AutomaticCorrection_groupBox";
            this.AutomaticCorrection_groupBox.Size = new System.Drawing.Size(343, 95);
            this.AutomaticCorrection_groupBox.TabIndex = 0;
            this.AutomaticCorrection_groupBox.TabStop = false;
            this.AutomaticCorrection_groupBox.Text = "Automatic Correction";
            // 
            // AutomaticCorrectionProcessLog_checkBox
            // 
            this.AutomaticCorrectionProcessLog_checkBox.AutoSize = true;
            this.AutomaticCorrectionProcessLog_checkBox.Location = new System.Drawing.Point(252, 71);
            this.AutomaticCorrectionProcessLog_checkBox.Name = "AutomaticCorrectionProcessLog_checkBox";
            this.AutomaticCorrectionProcessLog_checkBox.Size = new System.Drawing.Size(85, 17);
            this.AutomaticCorrectionProcessLog_checkBox.TabIndex = 7;
            this.AutomaticCorrectionProcessLog_checkBox.Text = "Process Log";
            this.AutomaticCorrectionProcessLog_checkBox.UseVisualStyleBackColor = true;
            // 
            // AutomaticCorrectionClearManualCorrection_checkBox
            // 
            this.AutomaticCorrectionClearManualCorrection_checkBox.AutoSize = true;
            this.AutomaticCorrectionClearManualCorrection_checkBox.Location = new System.Drawing.Point(97, 71);
            this.AutomaticCorrectionClearManualCorrection_checkBox.Name = "AutomaticCorrectionClearManualCorrection_checkBox";
            this.AutomaticCorrectionClearManualCorrection_checkBox.Size = new System.Drawing.Size(139, 17);
            this.AutomaticCorrectionClearManualCorrection_checkBox.TabIndex = 6;
            this.AutomaticCorrectionClearManualCorrection_checkBox.Text = "Clear Manual Correction";
            this.AutomaticCorrectionClearManualCorrection_checkBox.UseVisualStyleBackColor = true;
            // 
            // AutomaticCorrectionClearFirst_checkBox
            // 
            this.AutomaticCorrectionClearFirst_checkBox.AutoSize = true;
            this.AutomaticCorrectionClearFirst_checkBox.Location = new System.Drawing.Point(6, 71);
            this.AutomaticCorrectionClearFirst_checkBox.Name = "AutomaticCorrectionClearFirst_checkBox";
            this.AutomaticCorrectionClearFirst_checkBox.Size = new System.Drawing.Size(72, 17);
            this.AutomaticCorrectionClearFirst_checkBox.TabIndex = 5;
            this.AutomaticCorrectionClearFirst_checkBox.Text = "Clear First";
            this.AutomaticCorrectionClearFirst_checkBox.UseVisualStyleBackColor = true;
            // 
            // AutomaticCorrectionRemain_textBox
            // 
            this.AutomaticCorrectionRemain_textBox.Location = new System.Drawing.Point(121, 45);
            this.AutomaticCorrectionRemain_textBox.Name = "AutomaticCorrectionRemain_textBox";
            this.AutomaticCorrectionRemain_textBox.ReadOnly = true;
            this.AutomaticCorrectionRemain_textBox.Size = new System.Drawing.Size(100, 20);
            this.AutomaticCorrectionRemain_textBox.TabIndex = 4;
            // 
            // AutomaticCorrectionResult_textBox
            // 
            this.AutomaticCorrectionResult_textBox.Location = new System.Drawing.Point(121, 19);
            this.AutomaticCorrectionResult_textBox.Name = "AutomaticCorrectionResult_textBox";
            this.AutomaticCorrectionResult_textBox.ReadOnly = true;
            this.AutomaticCorrectionResult_textBox.Size = new System.Drawing.Size(100, 20);
            this.AutomaticCorrectionResult_textBox.TabIndex = 3;
            // 
            // AutomaticCorrectionResult_button
            // 
            this.AutomaticCorrectionResult_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AutomaticCorrectionResult_button.Location = new System.Drawing.Point(59, 20);
            this.AutomaticCorrectionResult_button.Name = "AutomaticCorrectionResult_button";
            this.AutomaticCorrectionResult_button.Size = new System.Drawing.Size(56, 21);
            this.AutomaticCorrectionResult_button.TabIndex = 2;
            this.AutomaticCorrectionResult_button.Text = "Result";
            this.AutomaticCorrectionResult_button.UseVisualStyleBackColor = true;
            this.AutomaticCorrectionResult_button.Click += new System.EventHandler(this.AutomaticCorrectionResult_button_Click);
            // 
            // AutomaticCorrectionRemain_button
            // 
            this.AutomaticCorrectionRemain_button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AutomaticCorrectionRemain_button.Location = new System.Drawing.Point(59, 43);
            this.AutomaticCorrectionRemain_button.Name = "AutomaticCorrectionRemain_button";
            this.AutomaticCorrectionRemain_button.Size = new System.Drawing.Size(56, 22);
            this.AutomaticCorrectionRemain_button.TabIndex = 1;
            this.AutomaticCorrectionRemain_button.Text = "Remain";
            this.AutomaticCorrectionRemain_button.UseVisualStyleBackColor = true;
            this.AutomaticCorrectionRemain_button.Click += new System.EventHandler(this.AutomaticCorrectionRemain_button_Click);
            // 
            // AutomaticCorrectionBegin_Button
            // 
            this.AutomaticCorrectionBegin_Button.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AutomaticCorrectionBegin_Button.Location = new System.Drawing.Point(7, 20);
            this.AutomaticCorrectionBegin_Button.Name = "AutomaticCorrectionBegin_Button";
            this.AutomaticCorrectionBegin_Button.Size = new System.Drawing.Size(46, 21);
            this.AutomaticCorrectionBegin_Button.TabIndex = 0;
            this.AutomaticCorrectionBegin_Button.Text = "Begin";
            this.AutomaticCorrectionBegin_Button.UseVisualStyleBackColor = true;
            this.AutomaticCorrectionBegin_Button.Click += new System.EventHandler(this.AutomaticCorrectionBegin_Button_Click);
            // 
            // toolTabPage
            // 
            this.toolTabPage.Controls.Add(stockerPosition_Label);
            this.toolTabPage.Controls.Add(Name_TextBox);
            this.toolTabPage.Controls.Add(stockerPosition_TextBox);
            this.toolTabPage.Controls.Add(subIndex_TextBox);
            this.toolTabPage.Controls.Add(GetToolLife_Textbox);
            this.toolTabPage.Controls.Add(GetToolName_Textbox);
            this.toolTabPage.Controls.Add(toolType_TextBox);
            this.toolTabPage.Controls.Add(GetInsertResult_Textbox);
            this.toolTabPage.Controls.Add(Life_TextBox);
            this.toolTabPage.Controls.Add(WorkTime0_TextBox);
            this.toolTabPage.Controls.Add(WorkTime1_TextBox);
            this.toolTabPage.Controls.Add(SetToolLife_Textbox);
            this.toolTabPage.Controls.Add(WorkTime2_TextBox);
            this.toolTabPage.Controls.Add(SetToolName_Textbox);
            this.toolTabPage.Controls.Add(SetInsertResult_Textbox);
            this.toolTabPage.Controls.Add(GetInsertTool_Button);
            this.toolTabPage.Controls.Add(SetInsertTool_Button);
            this.toolTabPage.Controls.Add(SubIndex_Label);
            this.toolTabPage.Controls.Add(toolType_Label);
            this.toolTabPage.Controls.Add(GetToolLifeResult_label);
            this.toolTabPage.Controls.Add(ToolName_label);
            this.toolTabPage.Controls.Add(GetToolNameResult_label);
            this.toolTabPage.Controls.Add(ToolLife_label);
            this.toolTabPage.Controls.Add(GetInsertToolResult_label);
            this.toolTabPage.Controls.Add(ToolWorkTime_label);
            this.toolTabPage.Controls.Add(SetToolLifeResult_label);
            this.toolTabPage.Controls.Add(SetToolNameResult_label);
            this.toolTabPage.Controls.Add(SetInsertToolResult_label);
            this.toolTabPage.Controls.Add(Get_Button);
            this.toolTabPage.Controls.Add(Set_Button);
            this.toolTabPage.Location = new System.Drawing.Point(4, 22);
            this.toolTabPage.Name = "toolTabPage";
            this.toolTabPage.Padding = new System.Windows.Forms.Padding(3);
            this.toolTabPage.Size = new System.Drawing.Size(359, 468);
            this.toolTabPage.TabIndex = 0;
            this.toolTabPage.Text = "Tool";
            this.toolTabPage.UseVisualStyleBackColor = true;
            // 
            // stockerPosition_Label
            // 
            this.stockerPosition_Label.AutoSize = true;
            this.stockerPosition_Label.Location = new System.Drawing.Point(10, 13);
            this.stockerPosition_Label.Name = "stockerPosition_Label";
            this.stockerPosition_Label.Size = new System.Drawing.Size(84, 13);
            this.stockerPosition_Label.TabIndex = 0;
            this.stockerPosition_Label.Text = "Stocker Position";
            // 
            // Name_TextBox
            // 
            this.Name_TextBox.Location = new System.Drawing.Point(114, 217);
            this.Name_TextBox.Name = "Name_TextBox";
            this.Name_TextBox.Size = new System.Drawing.Size(112, 20);
            this.Name_TextBox.TabIndex = 9;
            this.Name_TextBox.Leave += new System.EventHandler(this.Name_TextBox_Leave);
            // 
            // stockerPosition_TextBox
            // 
            this.stockerPosition_TextBox.Location = new System.Drawing.Point(119, 10);
            this.stockerPosition_TextBox.Name = "stockerPosition_TextBox";
            this.stockerPosition_TextBox.Size = new System.Drawing.Size(53, 20);
            this.stockerPosition_TextBox.TabIndex = 1;
            this.stockerPosition_TextBox.Text = "0";
            this.stockerPosition_TextBox.TextChanged += new System.EventHandler(this.stockerPosition_TextBox_TextChanged);
            this.stockerPosition_TextBox.Leave += new System.EventHandler(this.stockerPosition_TextBox_Leave);
            // 
            // subIndex_TextBox
            // 
            this.subIndex_TextBox.Location = new System.Drawing.Point(119, 34);
            this.subIndex_TextBox.Name = "subIndex_TextBox";
            this.subIndex_TextBox.Size = new System.Drawing.Size(53, 20);
            this.subIndex_TextBox.TabIndex = 2;
            this.subIndex_TextBox.Text = "0";
            this.subIndex_TextBox.Leave += new System.EventHandler(this.subIndex_TextBox_Leave);
            // 
            // GetToolLife_Textbox
            // 
            this.GetToolLife_Textbox.Location = new System.Drawing.Point(134, 401);
            this.GetToolLife_Textbox.Name = "GetToolLife_Textbox";
            this.GetToolLife_Textbox.ReadOnly = true;
            this.GetToolLife_Textbox.Size = new System.Drawing.Size(70, 20);
            this.GetToolLife_Textbox.TabIndex = 27;
            // 
            // GetToolName_Textbox
            // 
            this.GetToolName_Textbox.Location = new System.Drawing.Point(134, 375);
            this.GetToolName_Textbox.Name = "GetToolName_Textbox";
            this.GetToolName_Textbox.ReadOnly = true;
            this.GetToolName_Textbox.Size = new System.Drawing.Size(70, 20);
            this.GetToolName_Textbox.TabIndex = 26;
            // 
            // toolType_TextBox
            // 
            this.toolType_TextBox.Location = new System.Drawing.Point(119, 64);
            this.toolType_TextBox.Name = "toolType_TextBox";
            this.toolType_TextBox.Size = new System.Drawing.Size(53, 20);
            this.toolType_TextBox.TabIndex = 4;
            this.toolType_TextBox.Text = "0";
            this.toolType_TextBox.Leave += new System.EventHandler(this.toolType_TextBox_Leave);
            // 
            // GetInsertResult_Textbox
            // 
            this.GetInsertResult_Textbox.Location = new System.Drawing.Point(245, 132);
            this.GetInsertResult_Textbox.Name = "GetInsertResult_Textbox";
            this.GetInsertResult_Textbox.ReadOnly = true;
            this.GetInsertResult_Textbox.Size = new System.Drawing.Size(70, 20);
            this.GetInsertResult_Textbox.TabIndex = 25;
            // 
            // Life_TextBox
            // 
            this.Life_TextBox.Location = new System.Drawing.Point(114, 252);
            this.Life_TextBox.Name = "Life_TextBox";
            this.Life_TextBox.Size = new System.Drawing.Size(53, 20);
            this.Life_TextBox.TabIndex = 10;
            this.Life_TextBox.Text = "0";
            this.Life_TextBox.Leave += new System.EventHandler(this.Life_TextBox_Leave);
            // 
            // WorkTime0_TextBox
            // 
            this.WorkTime0_TextBox.Location = new System.Drawing.Point(114, 282);
            this.WorkTime0_TextBox.Name = "WorkTime0_TextBox";
            this.WorkTime0_TextBox.Size = new System.Drawing.Size(53, 20);
            this.WorkTime0_TextBox.TabIndex = 11;
            this.WorkTime0_TextBox.Text = "0";
            this.WorkTime0_TextBox.Leave += new System.EventHandler(this.WorkTime0_TextBox_Leave);
            // 
            // WorkTime1_TextBox
            // 
            this.WorkTime1_TextBox.Location = new System.Drawing.Point(173, 282);
            this.WorkTime1_TextBox.Name = "WorkTime1_TextBox";
            this.WorkTime1_TextBox.Size = new System.Drawing.Size(53, 20);
            this.WorkTime1_TextBox.TabIndex = 12;
            this.WorkTime1_TextBox.Text = "0";
            this.WorkTime1_TextBox.Leave += new System.EventHandler(this.WorkTime1_TextBox_Leave);
            // 
            // SetToolLife_Textbox
            // 
            this.SetToolLife_Textbox.Location = new System.Drawing.Point(133, 341);
            this.SetToolLife_Textbox.Name = "SetToolLife_Textbox";
            this.SetToolLife_Textbox.ReadOnly = true;
            this.SetToolLife_Textbox.Size = new System.Drawing.Size(70, 20);
            this.SetToolLife_Textbox.TabIndex = 18;
            // 
            // WorkTime2_TextBox
            // 
            this.WorkTime2_TextBox.Location = new System.Drawing.Point(232, 282);
            this.WorkTime2_TextBox.Name = "WorkTime2_TextBox";
            this.WorkTime2_TextBox.Size = new System.Drawing.Size(53, 20);
            this.WorkTime2_TextBox.TabIndex = 13;
            this.WorkTime2_TextBox.Text = "0";
            this.WorkTime2_TextBox.Leave += new System.EventHandler(this.WorkTime2_TextBox_Leave);
            // 
            // SetToolName_Textbox
            // 
            this.SetToolName_Textbox.Location = new System.Drawing.Point(133, 315);
            this.SetToolName_Textbox.Name = "SetToolName_Textbox";
            this.SetToolName_Textbox.ReadOnly = true;
            this.SetToolName_Textbox.Size = new System.Drawing.Size(70, 20);
            this.SetToolName_Textbox.TabIndex = 17;
            // 
            // SetInsertResult_Textbox
            // 
            this.SetInsertResult_Textbox.Location = new System.Drawing.Point(245, 99);
            this.SetInsertResult_Textbox.Name = "SetInsertResult_Textbox";
            this.SetInsertResult_Textbox.ReadOnly = true;
            this.SetInsertResult_Textbox.Size = new System.Drawing.Size(70, 20);
            this.SetInsertResult_Textbox.TabIndex = 16;
            // 
            // GetInsertTool_Button
            // 
            this.GetInsertTool_Button.Location = new System.Drawing.Point(8, 127);
            this.GetInsertTool_Button.Name = "GetInsertTool_Button";
            this.GetInsertTool_Button.Size = new System.Drawing.Size(51, 23);
            this.GetInsertTool_Button.TabIndex = 29;
            this.GetInsertTool_Button.Text = "Get";
            this.GetInsertTool_Button.UseVisualStyleBackColor = true;
            this.GetInsertTool_Button.Click += new System.EventHandler(this.GetInsertTool_Button_Click);
            // 
            // SetInsertTool_Button
            // 
            this.SetInsertTool_Button.Location = new System.Drawing.Point(8, 97);
            this.SetInsertTool_Button.Name = "SetInsertTool_Button";
            this.SetInsertTool_Button.Size = new System.Drawing.Size(51, 23);
            this.SetInsertTool_Button.TabIndex = 28;
            this.SetInsertTool_Button.Text = "Set";
            this.SetInsertTool_Button.UseVisualStyleBackColor = true;
            this.SetInsertTool_Button.Click += new System.EventHandler(this.SetInsertTool_Button_Click);
            // 
            // SubIndex_Label
            // 
            this.SubIndex_Label.AutoSize = true;
            this.SubIndex_Label.Location = new System.Drawing.Point(10, 37);
            this.SubIndex_Label.Name = "SubIndex_Label";
            this.SubIndex_Label.Size = new System.Drawing.Size(52, 13);
            this.SubIndex_Label.TabIndex = 3;
            this.SubIndex_Label.Text = "SubIndex";
            // 
            // toolType_Label
            // 
            this.toolType_Label.AutoSize = true;
            this.toolType_Label.Location = new System.Drawing.Point(10, 67);
            this.toolType_Label.Name = "toolType_Label";
            this.toolType_Label.Size = new System.Drawing.Size(52, 13);
            this.toolType_Label.TabIndex = 5;
            this.toolType_Label.Text = "ToolType";
            // 
            // GetToolLifeResult_label
            // 
            this.GetToolLifeResult_label.AutoSize = true;
            this.GetToolLifeResult_label.Location = new System.Drawing.Point(6, 404);
            this.GetToolLifeResult_label.Name = "GetToolLifeResult_label";
            this.GetToolLifeResult_label.Size = new System.Drawing.Size(95, 13);
            this.GetToolLifeResult_label.TabIndex = 24;
            this.GetToolLifeResult_label.Text = "GetToolLife Result";
            // 
            // ToolName_label
            // 
            this.ToolName_label.AutoSize = true;
            this.ToolName_label.Location = new System.Drawing.Point(6, 220);
            this.ToolName_label.Name = "ToolName_label";
            this.ToolName_label.Size = new System.Drawing.Size(35, 13);
            this.ToolName_label.TabIndex = 6;
            this.ToolName_label.Text = "Name";
            // 
            // GetToolNameResult_label
            // 
            this.GetToolNameResult_label.AutoSize = true;
            this.GetToolNameResult_label.Location = new System.Drawing.Point(6, 378);
            this.GetToolNameResult_label.Name = "GetToolNameResult_label";
            this.GetToolNameResult_label.Size = new System.Drawing.Size(106, 13);
            this.GetToolNameResult_label.TabIndex = 23;
            this.GetToolNameResult_label.Text = "GetToolName Result";
            // 
            // ToolLife_label
            // 
            this.ToolLife_label.AutoSize = true;
            this.ToolLife_label.Location = new System.Drawing.Point(6, 255);
            this.ToolLife_label.Name = "ToolLife_label";
            this.ToolLife_label.Size = new System.Drawing.Size(24, 13);
            this.ToolLife_label.TabIndex = 7;
            this.ToolLife_label.Text = "Life";
            // 
            // GetInsertToolResult_label
            // 
            this.GetInsertToolResult_label.AutoSize = true;
            this.GetInsertToolResult_label.Location = new System.Drawing.Point(116, 132);
            this.GetInsertToolResult_label.Name = "GetInsertToolResult_label";
            this.GetInsertToolResult_label.Size = new System.Drawing.Size(104, 13);
            this.GetInsertToolResult_label.TabIndex = 22;
            this.GetInsertToolResult_label.Text = "GetInsertTool Result";
            // 
            // ToolWorkTime_label
            // 
            this.ToolWorkTime_label.AutoSize = true;
            this.ToolWorkTime_label.Location = new System.Drawing.Point(6, 285);
            this.ToolWorkTime_label.Name = "ToolWorkTime_label";
            this.ToolWorkTime_label.Size = new System.Drawing.Size(56, 13);
            this.ToolWorkTime_label.TabIndex = 8;
            this.ToolWorkTime_label.Text = "WorkTime";
            // 
            // SetToolLifeResult_label
            // 
            this.SetToolLifeResult_label.AutoSize = true;
            this.SetToolLifeResult_label.Location = new System.Drawing.Point(5, 344);
            this.SetToolLifeResult_label.Name = "SetToolLifeResult_label";
            this.SetToolLifeResult_label.Size = new System.Drawing.Size(94, 13);
            this.SetToolLifeResult_label.TabIndex = 21;
            this.SetToolLifeResult_label.Text = "SetToolLife Result";
            // 
            // SetToolNameResult_label
            // 
            this.SetToolNameResult_label.AutoSize = true;
            this.SetToolNameResult_label.Location = new System.Drawing.Point(5, 318);
            this.SetToolNameResult_label.Name = "SetToolNameResult_label";
            this.SetToolNameResult_label.Size = new System.Drawing.Size(105, 13);
            this.SetToolNameResult_label.TabIndex = 20;
            this.SetToolNameResult_label.Text = "SetToolName Result";
            // 
            // SetInsertToolResult_label
            // 
            this.SetInsertToolResult_label.AutoSize = true;
            this.SetInsertToolResult_label.Location = new System.Drawing.Point(116, 102);
            this.SetInsertToolResult_label.Name = "SetInsertToolResult_label";
            this.SetInsertToolResult_label.Size = new System.Drawing.Size(103, 13);
            this.SetInsertToolResult_label.TabIndex = 19;
            this.SetInsertToolResult_label.Text = "SetInsertTool Result";
            // 
            // Get_Button
            // 
            this.Get_Button.Location = new System.Drawing.Point(8, 439);
            this.Get_Button.Name = "Get_Button";
            this.Get_Button.Size = new System.Drawing.Size(51, 23);
            this.Get_Button.TabIndex = 14;
            this.Get_Button.Text = "Get";
            this.Get_Button.UseVisualStyleBackColor = true;
            this.Get_Button.Click += new System.EventHandler(this.Get_Button_Click);
            // 
            // Set_Button
            // 
            this.Set_Button.Location = new System.Drawing.Point(65, 439);
            this.Set_Button.Name = "Set_Button";
            this.Set_Button.Size = new System.Drawing.Size(51, 23);
            this.Set_Button.TabIndex = 15;
            this.Set_Button.Text = "Set";
            this.Set_Button.UseVisualStyleBackColor = true;
            this.Set_Button.Click += new System.EventHandler(this.Set_Button_Click);
            // 
            // tabControl
            // 
            this.tabControl.Controls.Add(this.toolTabPage);
            this.tabControl.Controls.Add(this.MachineTestPage);
            this.tabControl.Controls.Add(this.JobTestPage);
            this.tabControl.Controls.Add(this.diskPage);
            this.tabControl.Controls.Add(this.generalTabPage);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Top;
            this.tabControl.Location = new System.Drawing.Point(0, 0);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(367, 494);
            this.tabControl.TabIndex = 30;
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(4, 524);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 31;
            this.button1.Text = "button1";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // dataGridView1
            // 
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Location = new System.Drawing.Point(4, 554);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.Size = new System.Drawing.Size(351, 105);
            this.dataGridView1.TabIndex = 32;
            // 
            // TestDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(367, 671);
            this.Controls.Add(this.dataGridView1);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.Error_textBox);
            this.Controls.Add(this.AutoUpdate_checkBox);
            this.Controls.Add(this.getError_button);
            this.Controls.Add(this.AutoUpdateCount_textBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.Name = "TestDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "TEST";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.TestDialog_FormClosing);
            this.generalTabPage.ResumeLayout(false);
            this.colorScheme_groupBox.ResumeLayout(false);
            this.diskPage.ResumeLayout(false);
            this.diskPage.PerformLayout();
            this.JobTestPage.ResumeLayout(false);
            this.JobTestPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ProcessingJob_DataGridView)).EndInit();
            this.MachineTestPage.ResumeLayout(false);
            this.SpindleRunIn_groupBox.ResumeLayout(false);
            this.SpindleRunIn_groupBox.PerformLayout();
            this.Sequence_groupBox.ResumeLayout(false);
            this.Sequence_groupBox.PerformLayout();
            this.AutomaticCorrection_groupBox.ResumeLayout(false);
            this.AutomaticCorrection_groupBox.PerformLayout();
            this.toolTabPage.ResumeLayout(false);
            this.toolTabPage.PerformLayout();
            this.tabControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Order matters here: controls must exist before anything touches them, the colour button
        /// list must be filled before the scheme indexes it, and the grid height is read after
        /// layout is set up.
        /// </summary>
        public TestDialog()
        {
            InitializeComponent();

            // These three entries match the initial "0" text of the three WorkTime boxes.
            m_workTime[0] = 0;
            m_workTime[1] = 0;
            m_workTime[2] = 0;

            // Raises the shared shown flag for other code to check. TestDialog_FormClosing lowers
            // it again.
            UtilityFunctions.isTestDialogShown = true;

            // The thread only runs SetTimer, which creates and enables the timer and returns, so
            // the thread ends at once. Timer ticks are then raised on thread-pool threads, not on
            // this thread or the UI thread.
            AutoUpdateThread = new Thread(new ThreadStart(SetTimer));
            AutoUpdateThread.Start();
 
            // Must come before InitializeColorScheme, which indexes m_ColorButtonList by position.
            InitializeColorButtonList();
            InitializeColorScheme();

            // Read here, after InitializeComponent has applied the designer size, so the collapse
            // and expand animation in button1_Click has a full height to divide.
            m_dataGridViewHeigth = dataGridView1.Height;
        }

        private System.Windows.Forms.Button SetInsertTool_Button;
        /// <summary>
        /// Sends the stocker index, tool type and sub index from the fields, not from the boxes.
        /// The stocker field follows every keystroke through TextChanged, while tool type and sub
        /// index change only when their boxes lose focus.
        /// </summary>
        private void SetInsertTool_Button_Click(object sender, System.EventArgs e)
        {
            SetInsertResult_Textbox.Text = UtilityFunctions.m_machineController.SetInsertedTool(m_stockerIndex, m_toolType, m_subIndex) ? "true" : "false";
        }

        private System.Windows.Forms.Button GetInsertTool_Button;
        /// <summary>
        /// The stocker index goes in by value and the tool type and sub index by ref. All three
        /// boxes are then rewritten from the fields, even when the call returns false. Writing
        /// stockerPosition_TextBox fires its TextChanged handler, which parses the same number back
        /// into m_stockerIndex.
        /// </summary>
        private void GetInsertTool_Button_Click(object sender, System.EventArgs e)
        {
            GetInsertResult_Textbox.Text = UtilityFunctions.m_machineController.GetInsertedTool(m_stockerIndex, ref m_toolType, ref m_subIndex) ? "true" : "false";
            stockerPosition_TextBox.Text = m_stockerIndex.ToString();
            subIndex_TextBox.Text = m_subIndex.ToString();
            toolType_TextBox.Text = m_toolType.ToString();
        }

        private System.Windows.Forms.Button Get_Button;
        /// <summary>
        /// Reads the name and the work times for m_toolType. Name success is judged only by a
        /// non-empty string. Every box is rewritten whether or not the calls succeed, so a failed
        /// read still shows the values now in the fields.
        /// </summary>
        private void Get_Button_Click(object sender, System.EventArgs e)
        {
            m_toolName = UtilityFunctions.m_machineController.GetToolName(m_toolType);
            GetToolName_Textbox.Text = m_toolName.Length == 0 ? "false" : "true";
            // The array count passed here is the same SAME_TOOL_TYPE_SIZE value used to allocate
            // m_workTime. GetToolWorkTime fills m_toolLife by ref and writes into the m_workTime
            // array.
            bool result = UtilityFunctions.m_machineController.GetToolWorkTime(m_toolType, ref m_toolLife, m_workTime, (uint)UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE));
            GetToolLife_Textbox.Text = result ? "true" : "false";
            Name_TextBox.Text = m_toolName;
            Life_TextBox.Text = m_toolLife.ToString();
            WorkTime0_TextBox.Text = m_workTime[0].ToString();
            WorkTime1_TextBox.Text = m_workTime[1].ToString();
            WorkTime2_TextBox.Text = m_workTime[2].ToString();
        }

        private System.Windows.Forms.Button Set_Button;
        private void Set_Button_Click(object sender, System.EventArgs e)
        {
            // The name, life and work-time boxes are parsed again here, so a box that still has
            // focus when Set is triggered by Ctrl+S is also included.
            Name_TextBox_Leave(this, e);
            Life_TextBox_Leave(this, e);
            WorkTime0_TextBox_Leave(this, e);
            WorkTime1_TextBox_Leave(this, e);
            WorkTime2_TextBox_Leave(this, e);
            // The name and the work times are sent as two separate calls. The second runs even
            // when the first fails, and each result is shown in its own box.
            bool result = UtilityFunctions.m_machineController.SetToolName(m_toolType, m_toolName);
            SetToolName_Textbox.Text = result ? "true" : "false";
            result = UtilityFunctions.m_machineController.SetToolWorkTime(m_toolType, m_toolLife, m_workTime);
            SetToolLife_Textbox.Text = result ? "true" : "false";
        }

        /// <summary>
        /// UInt32.TryParse already writes 0 to its out argument on failure, so the explicit reset
        /// keeps the fallback visible. For example, "abc", "-1" and "4294967296" (one past the
        /// maximum) all give 0.
        /// </summary>
        private void stockerPosition_TextBox_TextChanged(object sender, System.EventArgs e)
        {
            if( false == UInt32.TryParse(stockerPosition_TextBox.Text, out m_stockerIndex))
            {
                m_stockerIndex = 0;
            }
        }
        
        /// <summary>
        /// This is the same parse as the TextChanged handler, run again when focus leaves the box.
        /// </summary>
        private void stockerPosition_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == UInt32.TryParse(stockerPosition_TextBox.Text, out m_stockerIndex))
            {
                m_stockerIndex = 0;
            }
        }
		
        /// <summary>
        /// The unsigned parse rejects negative text. Any failure stores 0, so an empty box
        /// addresses sub index 0.
        /// </summary>
        private void subIndex_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == UInt32.TryParse(subIndex_TextBox.Text, out m_subIndex))
            {
                m_subIndex = 0;
            }
        }
            
        /// <summary>
        /// The tool type follows the same parse rule. Its new value is used only after focus leaves
        /// the box, or when Set_Button_Click is not involved, since that method does not parse this
        /// box.
        /// </summary>
        private void toolType_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == UInt32.TryParse(toolType_TextBox.Text, out m_toolType))
            {
                m_toolType = 0;
            }
        }
        
        /// <summary>
        /// The text is copied as is, with no trimming. An empty box makes the next Set send an
        /// empty name.
        /// </summary>
        private void Name_TextBox_Leave(object sender, System.EventArgs e)
        {
            m_toolName = Name_TextBox.Text;
        }
        
        /// <summary>
        /// Int32 parsing keeps a negative life. Any text that does not parse, including an empty
        /// box, becomes 0.
        /// </summary>
        private void Life_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == Int32.TryParse(Life_TextBox.Text, out m_toolLife))
            {
                m_toolLife = 0;
            }
        }
        
        /// <summary>
        /// Writes straight into the shared m_workTime array, which SetToolWorkTime sends in full.
        /// Entries beyond index 2 keep whatever the last Get stored.
        /// </summary>
        private void WorkTime0_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == Int32.TryParse(WorkTime0_TextBox.Text, out m_workTime[0]))
            {
                m_workTime[0] = 0;
            }
        }
        
        private void WorkTime1_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == Int32.TryParse(WorkTime1_TextBox.Text, out m_workTime[1]))
            {
                m_workTime[1] = 0;
            }
        }
        
        private void WorkTime2_TextBox_Leave(object sender, System.EventArgs e)
        {
            if (false == Int32.TryParse(WorkTime2_TextBox.Text, out m_workTime[2]))
            {
                m_workTime[2] = 0;
            }
        }

        /// <summary>
        /// Runs before the focused control sees the key. Ctrl+G first runs GetInsertTool, which may
        /// overwrite m_toolType by ref, then runs Get, so the name and work times read are those of
        /// the tool type just reported. Ctrl+S pairs the two Set handlers the same way. Returning
        /// true consumes the key, and every other key goes to the base handler.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == (Keys.Control | Keys.G))
            {
                GetInsertTool_Button_Click(this, new EventArgs());
                Get_Button_Click(this, new EventArgs());
                return true;
            }
            if (keyData == (Keys.Control | Keys.S))
            {
                SetInsertTool_Button_Click(this, new EventArgs());
                Set_Button_Click(this, new EventArgs());
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Controls of the Disk tab. Only the first character of the stocker ID box is used, as a
        /// byte, by the name Get and Set handlers.
        /// </summary>
        private System.Windows.Forms.TabPage diskPage;
        private System.Windows.Forms.CheckBox Disk_StockerEnabled_checkBox;
        private System.Windows.Forms.Button Disk_SetStockerEnabled_button;
        private System.Windows.Forms.Button Disk_GetStockerEnable_button;
        private System.Windows.Forms.Button Disk_SetStockerName_button;
        private System.Windows.Forms.Button Disk_GetStockerName_button;
        private System.Windows.Forms.TextBox Disk_StockerName_textBox;
        private System.Windows.Forms.TextBox Disk_StockerID_textBox;
        private System.Windows.Forms.TextBox Disk_AdapterJobStatus_textBox;
        private System.Windows.Forms.TextBox Disk_MagazineStatus_textBox;
        private System.Windows.Forms.TextBox Disk_CurrentStocker_textBox;
        private System.Windows.Forms.Label Disk_stockName_label;
        private System.Windows.Forms.Label Disk_stockID_label;
        private System.Windows.Forms.Button Disk_AdapterJobStatus_button;
        private System.Windows.Forms.Button Disk_MagazineStatus_button;
        private System.Windows.Forms.Button Disk_CurrentStocker_button;

        /// <summary>
        /// Controls of the job tab. Several of its read-only boxes are also refreshed by the
        /// auto-update timer, but ProcessingJob_DataGridView is filled only by
        /// GetJobInfo_button_Click.
        /// </summary>
        private System.Windows.Forms.TabPage JobTestPage;
        private System.Windows.Forms.Button JobCurrentIndex_button;
        private System.Windows.Forms.TextBox JobCurrentIndex_textBox;
        private System.Windows.Forms.TextBox PreprocessorStatus_textBox;
        private System.Windows.Forms.TextBox PreprocessorError_textBox;
        private System.Windows.Forms.TextBox EstimatedTime_textBox;
        private System.Windows.Forms.TextBox RemainingTime_textBox;
        private System.Windows.Forms.TextBox ElapsedTime_textBox;
        private System.Windows.Forms.TextBox DeleteJob_textBox;
        private System.Windows.Forms.TextBox JobCount_textBox;
        private System.Windows.Forms.Button PreprocessError_button;
        private System.Windows.Forms.Button PreprocessStatus_button;
        private System.Windows.Forms.Button EstimatedTime_button;
        private System.Windows.Forms.Button RemainingTime_button;
        private System.Windows.Forms.Button ElapsedTime_button;
        private System.Windows.Forms.Button GetJobInfo_button;
        private System.Windows.Forms.DataGridView ProcessingJob_DataGridView;
        private System.Windows.Forms.DataGridViewTextBoxColumn ProcessingJob_FileNameColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn ProcessingJobEstimated_Column;
        private System.Windows.Forms.DataGridViewTextBoxColumn ProcessingJobRemaining_Column;
        private System.Windows.Forms.Button DeleteJob_button;
        private System.Windows.Forms.Button JobCount_button;
        private System.Windows.Forms.Button JobResume_button;
        private System.Windows.Forms.Button JobPause_button;
        private System.Windows.Forms.Button JobCancel_button;
        private System.Windows.Forms.Button jobOutputFile_button;

        /// <summary>
        /// Controls of the Machine tab. The sequence, automatic-correction and spindle run-in
        /// result boxes are all also written by the auto-update timer.
        /// </summary>
        private System.Windows.Forms.TabPage MachineTestPage;
        private System.Windows.Forms.GroupBox SpindleRunIn_groupBox;
        private System.Windows.Forms.TextBox SpindleRunInStep_textBox;
        private System.Windows.Forms.TextBox SpindleRunInRemain_textBox;
        private System.Windows.Forms.TextBox SpindleRunInResult_textBox;
        private System.Windows.Forms.Button SpindleRunInStep_button;
        private System.Windows.Forms.Button SpindleRunInRemain_button;
        private System.Windows.Forms.Button SpindleRunInResult_button;
        private System.Windows.Forms.Button SpindleRunInBegin_button;
        private System.Windows.Forms.GroupBox Sequence_groupBox;
        private System.Windows.Forms.TextBox currentSequenceState_textBox;
        private System.Windows.Forms.TextBox currentSeqID_textBox;
        private System.Windows.Forms.Button AbortSeq_button;
        private System.Windows.Forms.Button CancelSeq_button;
        private System.Windows.Forms.Button currentSeq_button;
        private System.Windows.Forms.GroupBox AutomaticCorrection_groupBox;
        private System.Windows.Forms.CheckBox AutomaticCorrectionProcessLog_checkBox;
        private System.Windows.Forms.CheckBox AutomaticCorrectionClearManualCorrection_checkBox;
        private System.Windows.Forms.CheckBox AutomaticCorrectionClearFirst_checkBox;
        private System.Windows.Forms.TextBox AutomaticCorrectionRemain_textBox;
        private System.Windows.Forms.TextBox AutomaticCorrectionResult_textBox;
        private System.Windows.Forms.Button AutomaticCorrectionResult_button;
        private System.Windows.Forms.Button AutomaticCorrectionRemain_button;
        private System.Windows.Forms.Button AutomaticCorrectionBegin_Button;

        /// <summary>
        /// Controls of the Tool tab. The editable boxes feed the m_ fields through their Leave or
        /// TextChanged handlers, and the ReadOnly boxes show "true" or "false" results.
        /// </summary>
        private System.Windows.Forms.TabPage toolTabPage;
        private System.Windows.Forms.Label stockerPosition_Label;
        private System.Windows.Forms.TextBox Name_TextBox;
        private System.Windows.Forms.TextBox stockerPosition_TextBox;
        private System.Windows.Forms.TextBox subIndex_TextBox;
        private System.Windows.Forms.TextBox GetToolLife_Textbox;
        private System.Windows.Forms.TextBox GetToolName_Textbox;
        private System.Windows.Forms.TextBox toolType_TextBox;
        private System.Windows.Forms.TextBox GetInsertResult_Textbox;
        private System.Windows.Forms.TextBox Life_TextBox;
        private System.Windows.Forms.TextBox WorkTime0_TextBox;
        private System.Windows.Forms.TextBox WorkTime1_TextBox;
        private System.Windows.Forms.TextBox SetToolLife_Textbox;
        private System.Windows.Forms.TextBox WorkTime2_TextBox;
        private System.Windows.Forms.TextBox SetToolName_Textbox;
        private System.Windows.Forms.TextBox SetInsertResult_Textbox;
        private System.Windows.Forms.Label SubIndex_Label;
        private System.Windows.Forms.Label toolType_Label;
        private System.Windows.Forms.Label GetToolLifeResult_label;
        private System.Windows.Forms.Label ToolName_label;
        private System.Windows.Forms.Label GetToolNameResult_label;
        private System.Windows.Forms.Label ToolLife_label;
        private System.Windows.Forms.Label GetInsertToolResult_label;
        private System.Windows.Forms.Label ToolWorkTime_label;
        private System.Windows.Forms.Label SetToolLifeResult_label;
        private System.Windows.Forms.Label SetToolNameResult_label;
        private System.Windows.Forms.Label SetInsertToolResult_label;

        /// <summary>
        /// Maps each checkbox to its controller option value, or to the NONE value when unchecked.
        /// The three values are then combined into one option word.
        /// </summary>
        private void AutomaticCorrectionBegin_Button_Click(object sender, EventArgs e)
        {
            bool bClearFirst = AutomaticCorrectionClearFirst_checkBox.Checked;
            bool bClearManual = AutomaticCorrectionClearManualCorrection_checkBox.Checked;
            bool bProcessingLog = AutomaticCorrectionProcessLog_checkBox.Checked;

            uint clearManualOption = (uint)(bClearManual ? UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL) : UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE));
            uint clearFirstOption = (uint)(bClearFirst ? UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST) : UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE));
            uint processingLogOption = (uint)(bProcessingLog ? UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG) : UtilityFunctions.m_machineController.getAutomaticCorrectionOptionEnum(machineController.machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE));

            // The values are combined with bitwise OR, so the controller's option values are
            // treated as flags. Checking all three boxes sends CLEAR_MANUAL | CLEAR_FIRST |
            // DETAIL_PROCESS_LOG.
            uint option = clearManualOption | clearFirstOption | processingLogOption;

            // Only a failure to start is written here. Progress and the final result come from the
            // Result and Remain buttons or from the auto-update tick.
            if (false == UtilityFunctions.m_machineController.BeginAutomaticCorrection(option))
            {
                AutomaticCorrectionResult_textBox.Text = "0: Error";
            }
        }
        
        /// <summary>
        /// Shows the result text as UtilityFunctions reports it. The auto-update tick writes the
        /// same box.
        /// </summary>
        private void AutomaticCorrectionResult_button_Click(object sender, EventArgs e)
        {
            AutomaticCorrectionResult_textBox.Text = UtilityFunctions.getAutomaticCorrectionResult();
        }
        
        /// <summary>
        /// The remaining time is reported in seconds and shown as a plain number.
        /// </summary>
        private void AutomaticCorrectionRemain_button_Click(object sender, EventArgs e)
        {
            AutomaticCorrectionRemain_textBox.Text = UtilityFunctions.getAutomaticCorrectionRemainSeconds().ToString();
        }
        
        /// <summary>
        /// The timer handler reads this field on each tick, so a change takes effect on the next
        /// tick, within about one second.
        /// </summary>
        private void AutoUpdate_checkBox_CheckedChanged(object sender, System.EventArgs e)
        {
            m_bAutoUpdate = AutoUpdate_checkBox.Checked;
        }

        /// <summary>
        /// Start auto update timer
        /// </summary>
        private void SetTimer()
        {
            // Create a timer with a one second interval.
            m_autoUpdateTimer = new System.Timers.Timer(1000);
            // Hook up the Elapsed event for the timer. 
            m_autoUpdateTimer.Elapsed += AutoUpdateEvent;
            // Enabled starts the timer. It is kept in a static field so that
            // TestDialog_FormClosing can reach it and stop it.
            m_autoUpdateTimer.Enabled = true;
            m_autoUpdateTimer.AutoReset = true;
        }

        /// <summary>
        /// Runs about once a second on a thread-pool thread. The static mutex makes a tick that
        /// takes longer than a second finish before the next one proceeds. When Auto Update is
        /// unchecked, the tick takes and releases the mutex and does nothing else.
        /// </summary>
        private void AutoUpdateEvent(Object source, System.Timers.ElapsedEventArgs e)
        {
            // Releasing in finally means an exception from any UtilityFunctions call does not
            // leave the mutex held. A Mutex must be released by the thread that acquired it, and
            // both calls happen on this same thread.
            AutoUpadteMutex.WaitOne();
            try
            {
            if (m_bAutoUpdate)
            {
                SetText(UtilityFunctions.GetUpdateCount().ToString(), AutoUpdateCount_textBox);

                // The sequence ID and state are shown as "number: text". For example, an ID of 3
                // is shown as "3: " followed by the text from GetSequenceStringByID(3).
                uint eID, state;
                UtilityFunctions.getCurrentSequence(out eID, out state);

                SetText(string.Format("{0}: {1}",eID,UtilityFunctions.GetSequenceStringByID(eID)), currentSeqID_textBox);
                SetText(string.Format("{0}: {1}", state, UtilityFunctions.GetSequenceStateString(state)), currentSequenceState_textBox);

                SetText(UtilityFunctions.getAutomaticCorrectionResult(), AutomaticCorrectionResult_textBox);
                SetText(UtilityFunctions.getAutomaticCorrectionRemainSeconds().ToString(), AutomaticCorrectionRemain_textBox);

                SetText(UtilityFunctions.getSpindleRunInResult(), SpindleRunInResult_textBox);
                SetText(UtilityFunctions.getSpindleRunInRemainSeconds().ToString(), SpindleRunInRemain_textBox);
                SetText(UtilityFunctions.getSpindleRunInStepString(), SpindleRunInStep_textBox);

                // The Disk tab refreshes only the adapter job status on ticks. The current
                // stocker, magazine status and enable state are read only by their buttons.
                SetText(UtilityFunctions.GetAdapterJobStatus(), Disk_AdapterJobStatus_textBox);
                 
                // These are the same values the job tab buttons read, written through SetText so
                // the timer thread never touches the text boxes directly.
                SetText(UtilityFunctions.GetJobCount().ToString(), JobCount_textBox);
                SetText(UtilityFunctions.GetJobCurrentIndex().ToString(), JobCurrentIndex_textBox);
                SetText(UtilityFunctions.GetElapsedTime().ToString(), ElapsedTime_textBox);
                SetText(UtilityFunctions.GetRemainingTime().ToString(), RemainingTime_textBox);
                SetText(UtilityFunctions.GetEstimatedTime().ToString(), EstimatedTime_textBox);
                SetText(UtilityFunctions.GetPreprocessStatus(), PreprocessorStatus_textBox);
                SetText(UtilityFunctions.GetPreprocessError(), PreprocessorError_textBox);

                SetText(UtilityFunctions.GetErrorString(), Error_textBox);
            }
            }
            finally
            {
                AutoUpadteMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Called from the timer thread, InvokeRequired is true and the method marshals itself to
        /// the UI thread with a synchronous Invoke. The timer thread, still holding the mutex, then
        /// waits until the UI thread has set the text. On the UI thread it assigns Text directly.
        /// whichObject must be a TextBox, or the cast throws.
        /// </summary>
        delegate void SetTextCallback(string text, object whichObject);
        private void SetText(string text, object whichObject)
        {
            if (((TextBox)whichObject).InvokeRequired)
            {
                SetTextCallback d = new SetTextCallback(SetText);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { text, whichObject });
                }
            }
            else
            {
                ((TextBox)whichObject).Text = text;
            }
        }

        /// <summary>
        /// Writes one cell through the same marshalling pattern. On the marshalled path, a column
        /// or row index outside the grid is dropped without any call. On the UI-thread path, the
        /// indexer is used with no check.
        /// </summary>
        delegate void SetDataGridViewTextCallback(string columnText, int columnIndex, int rowIndex, object whichObject);
        private void SetDataGridViewText(string columnText, int columnIndex, int rowIndex, object whichObject)
        {
            if (((DataGridView)whichObject).InvokeRequired)
            {
                SetDataGridViewTextCallback d = new SetDataGridViewTextCallback(SetDataGridViewText);
                if (this != null && d != null && columnIndex > -1 && rowIndex > -1 && ((DataGridView)whichObject).RowCount > rowIndex && ((DataGridView)whichObject).ColumnCount > columnIndex)
                {
                    this.Invoke(d, new object[] { columnText, columnIndex, rowIndex, whichObject });
                }
            }
            else
            {
                ((DataGridView)whichObject)[columnIndex, rowIndex].Value = columnText;
            }
        }

        /// <summary>
        /// Appends a prepared row, using the same marshal-or-run pattern as SetText.
        /// </summary>
        delegate void AddDataGridViewRowCallback(DataGridViewRow row, object whichObject);
        private void AddDataGridViewRow(DataGridViewRow row, object whichObject)
        {
            if (((DataGridView)whichObject).InvokeRequired)
            {
                AddDataGridViewRowCallback d = new AddDataGridViewRowCallback(AddDataGridViewRow);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { row, whichObject });
                }
            }
            else
            {
                ((DataGridView)whichObject).Rows.Add(row);
            }
        }

        /// <summary>
        /// Appends an empty row. When run on the UI thread, it returns the index that Rows.Add
        /// gives the new row.
        /// </summary>
        delegate int AddNewDataGridViewRowCallback(object whichObject);
        private int AddNewDataGridViewRow(object whichObject)
        {
            int returnValue = -1;
            if (((DataGridView)whichObject).InvokeRequired)
            {
                AddNewDataGridViewRowCallback d = new AddNewDataGridViewRowCallback(AddNewDataGridViewRow);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { whichObject });
                }
            }
            else
            {
                returnValue = ((DataGridView)whichObject).Rows.Add();
            }

            return returnValue;
        }

        /// <summary>
        /// To add contents to dataGriedView
        /// You can add all contents during one UI-Thread
        /// </summary>
        /// <param name="columnIndexes">It is from zero to dataGridView-ColumnCount</param>
        delegate void AddDataToDataGridViewCallback(int[] columnIndexes, string[] textStrings, int numOfElements, object whichObject);
        /// <summary>
        /// Adds one row and fills its cells in a single UI-thread call. columnIndexes and
        /// textStrings are paired by position, and each must hold at least numOfElements entries.
        /// For example, {0, 2} with {"a", "b"} and a count of 2 gives a new row with "a" in column
        /// 0, "b" in column 2, and column 1 empty.
        /// </summary>
        private void AddDataToDataGridView(int[] columnIndexes, string[] textStrings, int numOfElements, object whichObject)
        {
            if (((DataGridView)whichObject).InvokeRequired)
            {
                AddDataToDataGridViewCallback d = new AddDataToDataGridViewCallback(AddDataToDataGridView);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { columnIndexes, textStrings, numOfElements, whichObject });
                }
            }
            else
            {
                int newRow = ((DataGridView)whichObject).Rows.Add();
                for (int i = 0; i < numOfElements; i++)
                {
                    ((DataGridView)whichObject)[columnIndexes[i], newRow].Value = textStrings[i];
                }
            }
        }

        delegate void RemoveDataGridViewRowCallback(int rowIndex, object whichObject);
        /// <summary>
        /// On the marshalled path, a row index below 0 or at or past RowCount is dropped before
        /// invoking. On the UI thread, RemoveAt is called directly.
        /// </summary>
        private void RemoveDataGridViewRow(int rowIndex, object whichObject)
        {
            if (((DataGridView)whichObject).InvokeRequired)
            {
                RemoveDataGridViewRowCallback d = new RemoveDataGridViewRowCallback(RemoveDataGridViewRow);
                if (this != null && d != null && rowIndex > -1 && ((DataGridView)whichObject).RowCount > rowIndex)
                {
                    this.Invoke(d, new object[] { rowIndex, whichObject });
                }
            }
            else
            {
                ((DataGridView)whichObject).Rows.RemoveAt(rowIndex);
            }
        }

        delegate void RemoveAllDataGridViewRowsCallback(object whichObject);
        /// <summary>
        /// Clears every row of the given grid, marshalled to the UI thread when needed.
        /// </summary>
        private void RemoveAllDataGridViewRows(object whichObject)
        {
            if (((DataGridView)whichObject).InvokeRequired)
            {
                RemoveAllDataGridViewRowsCallback d = new RemoveAllDataGridViewRowsCallback(RemoveAllDataGridViewRows);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { whichObject });
                }
            }
            else
            {
                ((DataGridView)whichObject).Rows.Clear();
            }
        }

        delegate void SetBitmapInPictureBoxCallback(Bitmap bitmap, object whichObject);
        /// <summary>
        /// Sets the image of a PictureBox through the same marshal-or-run pattern. whichObject must
        /// be a PictureBox, or the cast throws.
        /// </summary>
        private void SetBitmapInPictureBox(Bitmap bitmap, object whichObject)
        {
            if (((PictureBox)whichObject).InvokeRequired)
            {
                SetBitmapInPictureBoxCallback d = new SetBitmapInPictureBoxCallback(SetBitmapInPictureBox);
                if (this != null && d != null)
                {
                    this.Invoke(d, new object[] { bitmap, whichObject });
                }
            }
            else
            {
                ((PictureBox)whichObject).Image = bitmap;
            }
        }
        

        /// <summary>
        /// m_bAutoUpdate is cleared first, so a tick that enters afterwards skips all its UI
        /// writes. The timer is then stopped, and the shown flag is lowered last.
        /// </summary>
        private void TestDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            m_bAutoUpdate = false;
            m_autoUpdateTimer.Stop();
            m_autoUpdateTimer.Enabled = false;
            UtilityFunctions.isTestDialogShown = false;
        }

        /// <summary>
        /// Builds the same "number: text" strings as the auto-update tick, but reads and writes
        /// directly on the UI thread.
        /// </summary>
        private void currentSeq_button_Click(object sender, EventArgs e)
        {
            uint eID, state;
            UtilityFunctions.getCurrentSequence(out eID, out state);
            currentSeqID_textBox.Text = string.Format("{0}: {1}", eID, UtilityFunctions.GetSequenceStringByID(eID));
            currentSequenceState_textBox.Text = string.Format("{0}: {1}", state, UtilityFunctions.GetSequenceStateString(state));
        }

        /// <summary>
        /// A false return from the controller is reported only through a message box. No state in
        /// the dialog changes.
        /// </summary>
        private void CancelSeq_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.CancelCurrentSequence())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }

        /// <summary>
        /// This handler differs from Cancel only in the controller call it makes.
        /// </summary>
        private void AbortSeq_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.AbortCurrentSequence())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }

        /// <summary>
        /// Reads the error string on demand. The auto-update tick writes the same box.
        /// </summary>
        private void getError_button_Click(object sender, EventArgs e)
        {
            Error_textBox.Text = UtilityFunctions.GetErrorString();
        }

        /// <summary>
        /// Only the start is checked here. Result, remaining seconds and step are read by the
        /// buttons below or by the tick.
        /// </summary>
        private void SpindleRunInBegin_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.BeginSpindleRunIn())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }
        
        /// <summary>
        /// Shows the run-in result text as reported by UtilityFunctions.
        /// </summary>
        private void SpindleRunInResult_button_Click(object sender, EventArgs e)
        {
            SpindleRunInResult_textBox.Text = UtilityFunctions.getSpindleRunInResult();
        }
        
        /// <summary>
        /// The remaining time is in seconds, as a plain number.
        /// </summary>
        private void SpindleRunInRemain_button_Click(object sender, EventArgs e)
        {
            SpindleRunInRemain_textBox.Text = UtilityFunctions.getSpindleRunInRemainSeconds().ToString();
        }
        
        /// <summary>
        /// Shows the current run-in step as text.
        /// </summary>
        private void SpindleRunInStep_button_Click(object sender, EventArgs e)
        {
            SpindleRunInStep_textBox.Text = UtilityFunctions.getSpindleRunInStepString();
        }

        /// <summary>
        /// Lets the user pick one or more .prn files and sends all their paths in one call. Each
        /// path is followed by ";", so a.prn and b.prn become "a.prn;b.prn;" with a trailing
        /// separator. If the dialog is cancelled, nothing is sent.
        /// </summary>
        private void jobOutputFile_button_Click(object sender, EventArgs e)
        {
            string filename = "";
            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.Filter = "PRN Files (*.prn)|*.prn";
            openFileDialog.Multiselect = true;

            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                foreach( string file in openFileDialog.FileNames)
                {
                    filename += file + ";";
                }

                if(false == UtilityFunctions.m_machineController.OutputFile(filename))
                {
                    System.Windows.Forms.MessageBox.Show("Error");
                }
            }
        }

        /// <summary>
        /// Cancel, Pause and Resume each make one controller call and show "Error" only when it
        /// returns false.
        /// </summary>
        private void JobCancel_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.CancelJob())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }

        private void JobPause_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.PauseJob())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }
        
        private void JobResume_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.ResumeJob())
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }

        /// <summary>
        /// The box is written even after a failure, with whatever value the call left in the out
        /// parameter.
        /// </summary>
        private void CurrentStocker_button_Click(object sender, EventArgs e)
        {
            uint current = 0;
            if (false == UtilityFunctions.GetCurrentDiscAdapterStockerNumber(out current))
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
            Disk_CurrentStocker_textBox.Text = Convert.ToString(current);
        }
        
        /// <summary>
        /// On a non-empty status, one character per stock slot is appended, each followed by ", ".
        /// For example, a slot count of 3 and status "ABC" give "A, B, C, ". The status must hold
        /// at least that many characters. An empty status gives "?," for every slot instead.
        /// </summary>
        private void MagazineStatus_button_Click(object sender, EventArgs e)
        {
            Disk_MagazineStatus_textBox.Text = "";
            string status = "";
            if ( (status = UtilityFunctions.GetMagazineStatus()) != "")
            {
                for (int i = 0; i < UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.DISC_ADAPTER_STOCK_SIZE); ++i)
                {
                    Disk_MagazineStatus_textBox.Text += string.Format("{0}, ", status[i]);
                }
            }
            else
            {
                for (int i = 0; i < UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.DISC_ADAPTER_STOCK_SIZE); ++i)
                {
                    Disk_MagazineStatus_textBox.Text += "?,";
                }
            }
        }
        
        /// <summary>
        /// Shows the adapter job status string. The auto-update tick writes the same box.
        /// </summary>
        private void AdapterJobStatus_button_Click(object sender, EventArgs e)
        {
            Disk_AdapterJobStatus_textBox.Text = UtilityFunctions.GetAdapterJobStatus();
        }

        /// <summary>
        /// An empty ID box stops early with a prompt. Only the first character is used, converted
        /// with Convert.ToByte(char) to its code, so "A" gives 65 and a character above 255 throws.
        /// The name box changes only when a non-empty name comes back.
        /// </summary>
        private void GetStockerName_button_Click(object sender, EventArgs e)
        {
            if (Disk_StockerID_textBox.Text == string.Empty)
            {
                System.Windows.Forms.MessageBox.Show("Insert ID");
                return;
            }
            Disk_StockerID_textBox.Text.ToUpper();
            string name = "";

            if ((name = UtilityFunctions.GetDiscAdapterName(Convert.ToByte(Disk_StockerID_textBox.Text[0]))) != "")
            {
                Disk_StockerName_textBox.Text = name;
            }
        }

        /// <summary>
        /// The ID byte is derived the same way as in GetStockerName_button_Click. The name box text
        /// is sent as is, and an empty name is allowed.
        /// </summary>
        private void SetStockerName_button_Click(object sender, EventArgs e)
        {
            if (Disk_StockerID_textBox.Text == string.Empty)
            {
                System.Windows.Forms.MessageBox.Show("Insert ID");
                return;
            }

            if (false == UtilityFunctions.m_machineController.SetDiscAdapterName(Convert.ToByte(Disk_StockerID_textBox.Text[0]), Disk_StockerName_textBox.Text))
            {
                System.Windows.Forms.MessageBox.Show("Error");
                return;
            }
        }

        /// <summary>
        /// enable starts as false and is passed by ref. The checkbox is set from it even when the
        /// call fails, so it shows false unless the controller wrote a value.
        /// </summary>
        private void GetStockerEnable_button_Click(object sender, EventArgs e)
        {
            bool enable = false;
            if (false == UtilityFunctions.m_machineController.GetEnableDiscChanger(ref enable))
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
            Disk_StockerEnabled_checkBox.Checked = enable;
        }
        
        /// <summary>
        /// Sends the checkbox state as it is now. The box is not read back afterwards.
        /// </summary>
        private void SetStockerEnabled_button_Click(object sender, EventArgs e)
        {
            if (false == UtilityFunctions.m_machineController.SetEnableDiscChanger(Disk_StockerEnabled_checkBox.Checked))
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }

        private void JobCount_button_Click(object sender, EventArgs e)
        {
            JobCount_textBox.Text = UtilityFunctions.GetJobCount().ToString();
        }
        
        private void JobCurrentIndex_button_Click(object sender, EventArgs e)
        {
            JobCurrentIndex_textBox.Text = UtilityFunctions.GetJobCurrentIndex().ToString();
        }
        
        /// <summary>
        /// Text that is not a valid Int32 shows "Error" without calling the controller. A parsed
        /// value is cast to uint, so "-1" passes the parse and becomes 4294967295 in the unchecked
        /// cast.
        /// </summary>
        private void DeleteJob_button_Click(object sender, EventArgs e)
        {
            int deleteIndex = 0;
            if ( int.TryParse(DeleteJob_textBox.Text, out deleteIndex) )
            {
                if (false == UtilityFunctions.m_machineController.DeleteProcessingJob((uint)deleteIndex))
                {
                    System.Windows.Forms.MessageBox.Show("Error");
                }
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("Error");
            }
        }
        
        /// <summary>
        /// The grid is cleared first, then GetJobCount is called again on every loop test. A job
        /// whose GetJobInfo returns false adds no row, so row positions can differ from job
        /// indices. The two times go into the cells as uint values, in the seconds named by the
        /// column headers.
        /// </summary>
        private void GetJobInfo_button_Click(object sender, EventArgs e)
        {
            ProcessingJob_DataGridView.Rows.Clear();

            for(uint i=0;i< UtilityFunctions.GetJobCount(); ++i)
            {
                string fileName;
                uint estimatedTime = 0, remainingTime = 0;
                if(UtilityFunctions.GetJobInfo(i, out fileName, out estimatedTime, out remainingTime))
                {
                    int newRowIndex = ProcessingJob_DataGridView.Rows.Add();
                    ProcessingJob_DataGridView[ProcessingJob_FileNameColumn.Index, newRowIndex].Value = fileName;
                    ProcessingJob_DataGridView[ProcessingJobEstimated_Column.Index, newRowIndex].Value = estimatedTime;
                    ProcessingJob_DataGridView[ProcessingJobRemaining_Column.Index, newRowIndex].Value = remainingTime;
                }
            }
        }
        
        /// <summary>
        /// Shows the elapsed time as a plain number. The auto-update tick writes the same box.
        /// </summary>
        private void ElapsedTime_button_Click(object sender, EventArgs e)
        {
            ElapsedTime_textBox.Text = UtilityFunctions.GetElapsedTime().ToString();
        }
        
        /// <summary>
        /// Shows the remaining time as a plain number. The auto-update tick writes the same box.
        /// </summary>
        private void RemainingTime_button_Click(object sender, EventArgs e)
        {
            RemainingTime_textBox.Text = UtilityFunctions.GetRemainingTime().ToString();
        }
        
        /// <summary>
        /// Shows the estimated time as a plain number. The auto-update tick writes the same box.
        /// </summary>
        private void EstimatedTime_button_Click(object sender, EventArgs e)
        {
            EstimatedTime_textBox.Text = UtilityFunctions.GetEstimatedTime().ToString();
        }
        
        /// <summary>
        /// Shows the preprocess status string. The auto-update tick writes the same box.
        /// </summary>
        private void PreprocessStatus_button_Click(object sender, EventArgs e)
        {
            PreprocessorStatus_textBox.Text = UtilityFunctions.GetPreprocessStatus();
        }
        
        /// <summary>
        /// Shows the preprocess error string. The auto-update tick writes the same box.
        /// </summary>
        private void PreprocessError_button_Click(object sender, EventArgs e)
        {
            PreprocessorError_textBox.Text = UtilityFunctions.GetPreprocessError();
        }

        /// <summary>
        /// Controls of the General tab: fifteen buttons whose back colours show the colour scheme,
        /// laid out in three rows of five.
        /// </summary>
        private System.Windows.Forms.TabPage generalTabPage;
        private System.Windows.Forms.GroupBox colorScheme_groupBox;
        private System.Windows.Forms.Button colorButton_15;
        private System.Windows.Forms.Button colorButton_14;
        private System.Windows.Forms.Button colorButton_13;
        private System.Windows.Forms.Button colorButton_12;
        private System.Windows.Forms.Button colorButton_11;
        private System.Windows.Forms.Button colorButton_10;
        private System.Windows.Forms.Button colorButton_9;
        private System.Windows.Forms.Button colorButton_8;
        private System.Windows.Forms.Button colorButton_7;
        private System.Windows.Forms.Button colorButton_6;
        private System.Windows.Forms.Button colorButton_5;
        private System.Windows.Forms.Button colorButton_4;
        private System.Windows.Forms.Button colorButton_3;
        private System.Windows.Forms.Button colorButton_2;
        private System.Windows.Forms.Button colorButton_1;

        /// <summary>
        /// Position i holds colorButton_(i+1) once InitializeColorButtonList has run.
        /// InitializeColorScheme relies on this order to match colours to buttons.
        /// </summary>
        private System.Collections.Generic.List<Button> m_ColorButtonList = new System.Collections.Generic.List<Button>();

        /// <summary>
        /// Shared click handler for all fifteen colour buttons. The dialog opens with the button's
        /// current colour. A confirmed choice is set only on that button's BackColor, and this
        /// method writes it nowhere else.
        /// </summary>
        private void colorButton_Click(object sender, EventArgs e)
        {
            Button senderButton = sender as Button;
            Color initColor = senderButton.BackColor;

            ColorDialog cd = new ColorDialog();
            cd.Color = initColor;
            cd.FullOpen = true;

            if (cd.ShowDialog() == DialogResult.OK)
            {
                senderButton.BackColor = cd.Color;
            }
        }

        /// <summary>
        /// The list order defines which colour index each button receives, so colorButton_1 must
        /// stay first.
        /// </summary>
        private void InitializeColorButtonList()
        {
            m_ColorButtonList.Add(colorButton_1);
            m_ColorButtonList.Add(colorButton_2);
            m_ColorButtonList.Add(colorButton_3);
            m_ColorButtonList.Add(colorButton_4);
            m_ColorButtonList.Add(colorButton_5);
            m_ColorButtonList.Add(colorButton_6);
            m_ColorButtonList.Add(colorButton_7);
            m_ColorButtonList.Add(colorButton_8);
            m_ColorButtonList.Add(colorButton_9);
            m_ColorButtonList.Add(colorButton_10);
            m_ColorButtonList.Add(colorButton_11);
            m_ColorButtonList.Add(colorButton_12);
            m_ColorButtonList.Add(colorButton_13);
            m_ColorButtonList.Add(colorButton_14);
            m_ColorButtonList.Add(colorButton_15);
        }

        /// <summary>
        /// UtilityFunctions.AddColorToList fills a fresh list by ref, and the loop runs over its
        /// Count. The list must therefore hold at most fifteen colours. With ten colours, buttons 1
        /// to 10 are coloured and 11 to 15 keep their default look.
        /// </summary>
        private void InitializeColorScheme()
        {
            System.Collections.Generic.List<Color> colorList = new System.Collections.Generic.List<Color>();
            UtilityFunctions.AddColorToList(ref colorList);

            for (int i = 0; i < colorList.Count; i++)
            {
                m_ColorButtonList[i].BackColor = colorList[i];
            }
        }

        /// <summary>
        /// Holds the five tab pages and is docked to the top of the form.
        /// </summary>
        private System.Windows.Forms.TabControl tabControl;

        private System.Windows.Forms.Button button1;
        /// <summary>
        /// Toggles dataGridView1 with a 50-step animation that moves the form and the grid by the
        /// same amount each step. Refresh repaints, and DoEvents keeps messages flowing, so other
        /// input can be handled mid-animation. With a height of 105, closing shrinks the grid to 5
        /// and then hides it, and opening shows it and grows it back to 105.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            int divisionNumber = 50;
            int moveHeight = m_dataGridViewHeigth / divisionNumber;
            if (dataGridView1.Visible == true)
            {
                //closing
                for (int i = 0; i < divisionNumber; ++i)
                {
                    Height -= moveHeight;
                    dataGridView1.Height -= moveHeight;
                    Refresh();
                    Application.DoEvents();
                }
                // The grid is hidden only after shrinking, so the collapse stays visible while it
                // runs.
                dataGridView1.Visible = false;
            }
            else
            {
                // The grid is made visible before growing, so the expansion is drawn step by step.
                dataGridView1.Visible = true;
                //opening
                for (int i = 0; i < divisionNumber; ++i)
                {
                    Height += moveHeight;
                    dataGridView1.Height += moveHeight;
                    Refresh();
                    Application.DoEvents();
                }
            }
        }
        /// <summary>
        /// The grid that button1 collapses and expands. Its height when the constructor ran sets
        /// the animation step size.
        /// </summary>
        private System.Windows.Forms.DataGridView dataGridView1;
    }
}
