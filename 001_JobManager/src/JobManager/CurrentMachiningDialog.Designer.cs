namespace JobManager
{
    partial class CurrentMachiningDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CurrentMachiningDialog));
            this.stockPreview_PictureBox = new System.Windows.Forms.PictureBox();
            this.CloseDialog_Button = new System.Windows.Forms.Button();
            this.jobName_Label = new System.Windows.Forms.Label();
            this.jobPallet_Label = new System.Windows.Forms.Label();
            this.jobStockType_Label = new System.Windows.Forms.Label();
            this.jobStockThickness_Label = new System.Windows.Forms.Label();
            this.jobEstimatedTime_Label = new System.Windows.Forms.Label();
            this.jobName_TextBox = new System.Windows.Forms.TextBox();
            this.jobPallet_textBox = new System.Windows.Forms.TextBox();
            this.jobStockType_textBox = new System.Windows.Forms.TextBox();
            this.jobStockThickness_textBox = new System.Windows.Forms.TextBox();
            this.jobEstimatedTime_textBox = new System.Windows.Forms.TextBox();
            this.jobTool_TextBox = new System.Windows.Forms.TextBox();
            this.jobTool_Label = new System.Windows.Forms.Label();
            this.currentMachiningInfo_GroupBox = new System.Windows.Forms.GroupBox();
            this.jobType_Label = new System.Windows.Forms.Label();
            this.jobType_Textbox = new System.Windows.Forms.TextBox();
            this.jobRemainingTime_textBox = new System.Windows.Forms.TextBox();
            this.jobRemainingTime_label = new System.Windows.Forms.Label();
            this.jobElapsedTime_textBox = new System.Windows.Forms.TextBox();
            this.jobElapsedTime_Label = new System.Windows.Forms.Label();
            this.MachiningQueue_GroupBox = new System.Windows.Forms.GroupBox();
            this.machiningQueue_DataGridViewTable = new System.Windows.Forms.DataGridView();
            this.currentJobCursor_machiningQueueColumn = new System.Windows.Forms.DataGridViewImageColumn();
            this.nOrder_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.jobName_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.jobType_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stockName_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Pallet_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stockType_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.stockThickness_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.estimatedTime_machiningQueueColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.JobInfo_GroupBox = new System.Windows.Forms.GroupBox();
            this.DeleteJobs_button = new System.Windows.Forms.Button();
            this.machineName_comboBox = new System.Windows.Forms.ComboBox();
            this.machineName_Label = new System.Windows.Forms.Label();
            this.MachineStatusLabel = new System.Windows.Forms.Label();
            this.MachineStatusInfo = new System.Windows.Forms.Label();
            this.OperationStatusLabel = new System.Windows.Forms.Label();
            this.OperationStatusInfo = new System.Windows.Forms.Label();
            this.MachineNamePanel = new System.Windows.Forms.Panel();
            this.machineStatusInfoPanel = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.stockPreview_PictureBox)).BeginInit();
            this.currentMachiningInfo_GroupBox.SuspendLayout();
            this.MachiningQueue_GroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.machiningQueue_DataGridViewTable)).BeginInit();
            this.JobInfo_GroupBox.SuspendLayout();
            this.MachineNamePanel.SuspendLayout();
            this.machineStatusInfoPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // stockPreview_PictureBox
            // 
            this.stockPreview_PictureBox.Image = global::JobManager.Properties.Resources.CurrentMachining_NoPreviewAvailable;
            this.stockPreview_PictureBox.Location = new System.Drawing.Point(12, 12);
            this.stockPreview_PictureBox.Name = "stockPreview_PictureBox";
            this.stockPreview_PictureBox.Size = new System.Drawing.Size(321, 297);
            this.stockPreview_PictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.stockPreview_PictureBox.TabIndex = 0;
            this.stockPreview_PictureBox.TabStop = false;
            // 
            // CloseDialog_Button
            // 
            this.CloseDialog_Button.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.CloseDialog_Button.Location = new System.Drawing.Point(564, 557);
            this.CloseDialog_Button.Name = "CloseDialog_Button";
            this.CloseDialog_Button.Size = new System.Drawing.Size(75, 23);
            this.CloseDialog_Button.TabIndex = 5;
            this.CloseDialog_Button.Text = "Close";
            this.CloseDialog_Button.UseVisualStyleBackColor = true;
            this.CloseDialog_Button.Click += new System.EventHandler(this.CloseDialog_Button_Click);
            // 
            // jobName_Label
            // 
            this.jobName_Label.AutoSize = true;
            this.jobName_Label.Location = new System.Drawing.Point(6, 24);
            this.jobName_Label.Name = "jobName_Label";
            this.jobName_Label.Size = new System.Drawing.Size(58, 13);
            this.jobName_Label.TabIndex = 0;
            this.jobName_Label.Text = "Job Name:";
            // 
            // jobPallet_Label
            // 
            this.jobPallet_Label.AutoSize = true;
            this.jobPallet_Label.Location = new System.Drawing.Point(6, 76);
            this.jobPallet_Label.Name = "jobPallet_Label";
            this.jobPallet_Label.Size = new System.Drawing.Size(36, 13);
            this.jobPallet_Label.TabIndex = 2;
            this.jobPallet_Label.Text = "Pallet:";
            // 
            // jobStockType_Label
            // 
            this.jobStockType_Label.AutoSize = true;
            this.jobStockType_Label.Location = new System.Drawing.Point(6, 102);
            this.jobStockType_Label.Name = "jobStockType_Label";
            this.jobStockType_Label.Size = new System.Drawing.Size(61, 13);
            this.jobStockType_Label.TabIndex = 3;
            this.jobStockType_Label.Text = "Stock type:";
            // 
            // jobStockThickness_Label
            // 
            this.jobStockThickness_Label.AutoSize = true;
            this.jobStockThickness_Label.Location = new System.Drawing.Point(6, 128);
            this.jobStockThickness_Label.Name = "jobStockThickness_Label";
            this.jobStockThickness_Label.Size = new System.Drawing.Size(86, 13);
            this.jobStockThickness_Label.TabIndex = 4;
            this.jobStockThickness_Label.Text = "Stock thickness:";
            // 
            // jobEstimatedTime_Label
            // 
            this.jobEstimatedTime_Label.AutoSize = true;
            this.jobEstimatedTime_Label.Location = new System.Drawing.Point(6, 53);
            this.jobEstimatedTime_Label.Name = "jobEstimatedTime_Label";
            this.jobEstimatedTime_Label.Size = new System.Drawing.Size(78, 13);
            this.jobEstimatedTime_Label.TabIndex = 5;
            this.jobEstimatedTime_Label.Text = "Estimated time:";
            // 
            // jobName_TextBox
            // 
            this.jobName_TextBox.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.jobName_TextBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobName_TextBox.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.jobName_TextBox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.jobName_TextBox.Location = new System.Drawing.Point(98, 21);
            this.jobName_TextBox.Name = "jobName_TextBox";
            this.jobName_TextBox.ReadOnly = true;
            this.jobName_TextBox.Size = new System.Drawing.Size(204, 20);
            this.jobName_TextBox.TabIndex = 0;
            this.jobName_TextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobPallet_textBox
            // 
            this.jobPallet_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobPallet_textBox.Location = new System.Drawing.Point(98, 73);
            this.jobPallet_textBox.Name = "jobPallet_textBox";
            this.jobPallet_textBox.ReadOnly = true;
            this.jobPallet_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobPallet_textBox.TabIndex = 2;
            this.jobPallet_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobStockType_textBox
            // 
            this.jobStockType_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobStockType_textBox.Location = new System.Drawing.Point(98, 99);
            this.jobStockType_textBox.Name = "jobStockType_textBox";
            this.jobStockType_textBox.ReadOnly = true;
            this.jobStockType_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobStockType_textBox.TabIndex = 3;
            this.jobStockType_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobStockThickness_textBox
            // 
            this.jobStockThickness_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobStockThickness_textBox.Location = new System.Drawing.Point(98, 125);
            this.jobStockThickness_textBox.Name = "jobStockThickness_textBox";
            this.jobStockThickness_textBox.ReadOnly = true;
            this.jobStockThickness_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobStockThickness_textBox.TabIndex = 4;
            this.jobStockThickness_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobEstimatedTime_textBox
            // 
            this.jobEstimatedTime_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobEstimatedTime_textBox.Location = new System.Drawing.Point(98, 50);
            this.jobEstimatedTime_textBox.Name = "jobEstimatedTime_textBox";
            this.jobEstimatedTime_textBox.ReadOnly = true;
            this.jobEstimatedTime_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobEstimatedTime_textBox.TabIndex = 6;
            this.jobEstimatedTime_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobTool_TextBox
            // 
            this.jobTool_TextBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobTool_TextBox.Location = new System.Drawing.Point(98, 151);
            this.jobTool_TextBox.Name = "jobTool_TextBox";
            this.jobTool_TextBox.ReadOnly = true;
            this.jobTool_TextBox.Size = new System.Drawing.Size(204, 20);
            this.jobTool_TextBox.TabIndex = 5;
            this.jobTool_TextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobTool_Label
            // 
            this.jobTool_Label.AutoSize = true;
            this.jobTool_Label.Location = new System.Drawing.Point(6, 154);
            this.jobTool_Label.Name = "jobTool_Label";
            this.jobTool_Label.Size = new System.Drawing.Size(31, 13);
            this.jobTool_Label.TabIndex = 13;
            this.jobTool_Label.Text = "Tool:";
            // 
            // currentMachiningInfo_GroupBox
            // 
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobType_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobType_Textbox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobRemainingTime_textBox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobRemainingTime_label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobTool_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobName_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobTool_TextBox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobPallet_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobStockThickness_textBox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobStockType_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobStockType_textBox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobStockThickness_Label);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobPallet_textBox);
            this.currentMachiningInfo_GroupBox.Controls.Add(this.jobName_TextBox);
            this.currentMachiningInfo_GroupBox.Location = new System.Drawing.Point(340, 12);
            this.currentMachiningInfo_GroupBox.Name = "currentMachiningInfo_GroupBox";
            this.currentMachiningInfo_GroupBox.Size = new System.Drawing.Size(305, 208);
            this.currentMachiningInfo_GroupBox.TabIndex = 7;
            this.currentMachiningInfo_GroupBox.TabStop = false;
            this.currentMachiningInfo_GroupBox.Text = "Current job information:";
            // 
            // jobType_Label
            // 
            this.jobType_Label.AutoSize = true;
            this.jobType_Label.Location = new System.Drawing.Point(6, 50);
            this.jobType_Label.Name = "jobType_Label";
            this.jobType_Label.Size = new System.Drawing.Size(54, 13);
            this.jobType_Label.TabIndex = 17;
            this.jobType_Label.Text = "Job Type:";
            // 
            // jobType_Textbox
            // 
            this.jobType_Textbox.AccessibleRole = System.Windows.Forms.AccessibleRole.None;
            this.jobType_Textbox.BackColor = System.Drawing.SystemColors.Window;
            this.jobType_Textbox.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.jobType_Textbox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.jobType_Textbox.Location = new System.Drawing.Point(98, 47);
            this.jobType_Textbox.Name = "jobType_Textbox";
            this.jobType_Textbox.ReadOnly = true;
            this.jobType_Textbox.Size = new System.Drawing.Size(204, 20);
            this.jobType_Textbox.TabIndex = 16;
            this.jobType_Textbox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobRemainingTime_textBox
            // 
            this.jobRemainingTime_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobRemainingTime_textBox.Location = new System.Drawing.Point(98, 177);
            this.jobRemainingTime_textBox.Name = "jobRemainingTime_textBox";
            this.jobRemainingTime_textBox.ReadOnly = true;
            this.jobRemainingTime_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobRemainingTime_textBox.TabIndex = 15;
            this.jobRemainingTime_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobRemainingTime_label
            // 
            this.jobRemainingTime_label.AutoSize = true;
            this.jobRemainingTime_label.Location = new System.Drawing.Point(6, 180);
            this.jobRemainingTime_label.Name = "jobRemainingTime_label";
            this.jobRemainingTime_label.Size = new System.Drawing.Size(82, 13);
            this.jobRemainingTime_label.TabIndex = 14;
            this.jobRemainingTime_label.Text = "Remaining time:";
            // 
            // jobElapsedTime_textBox
            // 
            this.jobElapsedTime_textBox.BackColor = System.Drawing.SystemColors.Window;
            this.jobElapsedTime_textBox.Location = new System.Drawing.Point(98, 24);
            this.jobElapsedTime_textBox.Name = "jobElapsedTime_textBox";
            this.jobElapsedTime_textBox.ReadOnly = true;
            this.jobElapsedTime_textBox.Size = new System.Drawing.Size(204, 20);
            this.jobElapsedTime_textBox.TabIndex = 15;
            this.jobElapsedTime_textBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            // 
            // jobElapsedTime_Label
            // 
            this.jobElapsedTime_Label.AutoSize = true;
            this.jobElapsedTime_Label.Location = new System.Drawing.Point(6, 27);
            this.jobElapsedTime_Label.Name = "jobElapsedTime_Label";
            this.jobElapsedTime_Label.Size = new System.Drawing.Size(70, 13);
            this.jobElapsedTime_Label.TabIndex = 14;
            this.jobElapsedTime_Label.Text = "Elapsed time:";
            // 
            // MachiningQueue_GroupBox
            // 
            this.MachiningQueue_GroupBox.Controls.Add(this.machiningQueue_DataGridViewTable);
            this.MachiningQueue_GroupBox.Location = new System.Drawing.Point(12, 355);
            this.MachiningQueue_GroupBox.Name = "MachiningQueue_GroupBox";
            this.MachiningQueue_GroupBox.Size = new System.Drawing.Size(633, 196);
            this.MachiningQueue_GroupBox.TabIndex = 9;
            this.MachiningQueue_GroupBox.TabStop = false;
            this.MachiningQueue_GroupBox.Text = "Machining queue:";
            // 
            // machiningQueue_DataGridViewTable
            // 
            this.machiningQueue_DataGridViewTable.AllowUserToAddRows = false;
            this.machiningQueue_DataGridViewTable.BackgroundColor = System.Drawing.SystemColors.Window;
            this.machiningQueue_DataGridViewTable.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.machiningQueue_DataGridViewTable.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.machiningQueue_DataGridViewTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.machiningQueue_DataGridViewTable.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.currentJobCursor_machiningQueueColumn,
            this.nOrder_machiningQueueColumn,
            this.jobName_machiningQueueColumn,
            this.jobType_machiningQueueColumn,
            this.stockName_machiningQueueColumn,
            this.Pallet_machiningQueueColumn,
            this.stockType_machiningQueueColumn,
            this.stockThickness_machiningQueueColumn,
            this.estimatedTime_machiningQueueColumn});
            this.machiningQueue_DataGridViewTable.Cursor = System.Windows.Forms.Cursors.Default;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.machiningQueue_DataGridViewTable.DefaultCellStyle = dataGridViewCellStyle2;
            this.machiningQueue_DataGridViewTable.Dock = System.Windows.Forms.DockStyle.Top;
            this.machiningQueue_DataGridViewTable.GridColor = System.Drawing.SystemColors.AppWorkspace;
            this.machiningQueue_DataGridViewTable.Location = new System.Drawing.Point(3, 16);
            this.machiningQueue_DataGridViewTable.MultiSelect = false;
            this.machiningQueue_DataGridViewTable.Name = "machiningQueue_DataGridViewTable";
            this.machiningQueue_DataGridViewTable.ReadOnly = true;
            this.machiningQueue_DataGridViewTable.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            this.machiningQueue_DataGridViewTable.RowHeadersVisible = false;
            this.machiningQueue_DataGridViewTable.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.machiningQueue_DataGridViewTable.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.machiningQueue_DataGridViewTable.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.machiningQueue_DataGridViewTable.ShowCellErrors = false;
            this.machiningQueue_DataGridViewTable.ShowEditingIcon = false;
            this.machiningQueue_DataGridViewTable.ShowRowErrors = false;
            this.machiningQueue_DataGridViewTable.Size = new System.Drawing.Size(627, 174);
            this.machiningQueue_DataGridViewTable.TabIndex = 1;
            this.machiningQueue_DataGridViewTable.SelectionChanged += new System.EventHandler(this.machiningQueue_DataGridViewTable_SelectionChanged);
            // 
            // currentJobCursor_machiningQueueColumn
            // 
            this.currentJobCursor_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.currentJobCursor_machiningQueueColumn.HeaderText = "";
            this.currentJobCursor_machiningQueueColumn.ImageLayout = System.Windows.Forms.DataGridViewImageCellLayout.Zoom;
            this.currentJobCursor_machiningQueueColumn.MinimumWidth = 20;
            this.currentJobCursor_machiningQueueColumn.Name = "currentJobCursor_machiningQueueColumn";
            this.currentJobCursor_machiningQueueColumn.ReadOnly = true;
            this.currentJobCursor_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.currentJobCursor_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.currentJobCursor_machiningQueueColumn.Width = 20;
            // 
            // nOrder_machiningQueueColumn
            // 
            this.nOrder_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.nOrder_machiningQueueColumn.HeaderText = "";
            this.nOrder_machiningQueueColumn.Name = "nOrder_machiningQueueColumn";
            this.nOrder_machiningQueueColumn.ReadOnly = true;
            this.nOrder_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.nOrder_machiningQueueColumn.Width = 5;
            // 
            // jobName_machiningQueueColumn
            // 
            this.jobName_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.jobName_machiningQueueColumn.HeaderText = "Job Name";
            this.jobName_machiningQueueColumn.Name = "jobName_machiningQueueColumn";
            this.jobName_machiningQueueColumn.ReadOnly = true;
            this.jobName_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // jobType_machiningQueueColumn
            // 
            this.jobType_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.jobType_machiningQueueColumn.HeaderText = "Job Type";
            this.jobType_machiningQueueColumn.Name = "jobType_machiningQueueColumn";
            this.jobType_machiningQueueColumn.ReadOnly = true;
            this.jobType_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // stockName_machiningQueueColumn
            // 
            this.stockName_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.stockName_machiningQueueColumn.HeaderText = "Stock Name";
            this.stockName_machiningQueueColumn.Name = "stockName_machiningQueueColumn";
            this.stockName_machiningQueueColumn.ReadOnly = true;
            this.stockName_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.stockName_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.stockName_machiningQueueColumn.Visible = false;
            // 
            // Pallet_machiningQueueColumn
            // 
            this.Pallet_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.Pallet_machiningQueueColumn.HeaderText = "Pallet";
            this.Pallet_machiningQueueColumn.Name = "Pallet_machiningQueueColumn";
            this.Pallet_machiningQueueColumn.ReadOnly = true;
            this.Pallet_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.Pallet_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.Pallet_machiningQueueColumn.Visible = false;
            // 
            // stockType_machiningQueueColumn
            // 
            this.stockType_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.stockType_machiningQueueColumn.HeaderText = "Stock Type";
            this.stockType_machiningQueueColumn.Name = "stockType_machiningQueueColumn";
            this.stockType_machiningQueueColumn.ReadOnly = true;
            this.stockType_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.stockType_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.stockType_machiningQueueColumn.Width = 80;
            // 
            // stockThickness_machiningQueueColumn
            // 
            this.stockThickness_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.stockThickness_machiningQueueColumn.HeaderText = "Stock Thickness";
            this.stockThickness_machiningQueueColumn.Name = "stockThickness_machiningQueueColumn";
            this.stockThickness_machiningQueueColumn.ReadOnly = true;
            this.stockThickness_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.stockThickness_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.stockThickness_machiningQueueColumn.Width = 103;
            // 
            // estimatedTime_machiningQueueColumn
            // 
            this.estimatedTime_machiningQueueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.estimatedTime_machiningQueueColumn.HeaderText = "Estimated Time";
            this.estimatedTime_machiningQueueColumn.Name = "estimatedTime_machiningQueueColumn";
            this.estimatedTime_machiningQueueColumn.ReadOnly = true;
            this.estimatedTime_machiningQueueColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.estimatedTime_machiningQueueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.estimatedTime_machiningQueueColumn.Width = 96;
            // 
            // JobInfo_GroupBox
            // 
            this.JobInfo_GroupBox.Controls.Add(this.jobElapsedTime_textBox);
            this.JobInfo_GroupBox.Controls.Add(this.jobElapsedTime_Label);
            this.JobInfo_GroupBox.Controls.Add(this.jobEstimatedTime_Label);
            this.JobInfo_GroupBox.Controls.Add(this.jobEstimatedTime_textBox);
            this.JobInfo_GroupBox.Location = new System.Drawing.Point(340, 226);
            this.JobInfo_GroupBox.Name = "JobInfo_GroupBox";
            this.JobInfo_GroupBox.Size = new System.Drawing.Size(305, 83);
            this.JobInfo_GroupBox.TabIndex = 10;
            this.JobInfo_GroupBox.TabStop = false;
            this.JobInfo_GroupBox.Text = "Jobs information";
            // 
            // DeleteJobs_button
            // 
            this.DeleteJobs_button.AutoSize = true;
            this.DeleteJobs_button.Location = new System.Drawing.Point(12, 557);
            this.DeleteJobs_button.Name = "DeleteJobs_button";
            this.DeleteJobs_button.Size = new System.Drawing.Size(71, 23);
            this.DeleteJobs_button.TabIndex = 12;
            this.DeleteJobs_button.Text = "Delete jobs";
            this.DeleteJobs_button.UseVisualStyleBackColor = true;
            this.DeleteJobs_button.Click += new System.EventHandler(this.DeleteJobs_button_Click);
            // 
            // machineName_comboBox
            // 
            this.machineName_comboBox.Dock = System.Windows.Forms.DockStyle.Right;
            this.machineName_comboBox.FormattingEnabled = true;
            this.machineName_comboBox.Location = new System.Drawing.Point(86, 0);
            this.machineName_comboBox.Name = "machineName_comboBox";
            this.machineName_comboBox.Size = new System.Drawing.Size(155, 21);
            this.machineName_comboBox.TabIndex = 13;
            this.machineName_comboBox.SelectedIndexChanged += new System.EventHandler(this.machineName_comboBox_SelectedIndexChanged);
            // 
            // machineName_Label
            // 
            this.machineName_Label.AutoSize = true;
            this.machineName_Label.Dock = System.Windows.Forms.DockStyle.Left;
            this.machineName_Label.Location = new System.Drawing.Point(0, 0);
            this.machineName_Label.Name = "machineName_Label";
            this.machineName_Label.Size = new System.Drawing.Size(80, 13);
            this.machineName_Label.TabIndex = 14;
            this.machineName_Label.Text = "Machine name:";
            // 
            // MachineStatusLabel
            // 
            this.MachineStatusLabel.AutoSize = true;
            this.MachineStatusLabel.Dock = System.Windows.Forms.DockStyle.Left;
            this.MachineStatusLabel.Location = new System.Drawing.Point(0, 0);
            this.MachineStatusLabel.Name = "MachineStatusLabel";
            this.MachineStatusLabel.Size = new System.Drawing.Size(82, 13);
            this.MachineStatusLabel.TabIndex = 15;
            this.MachineStatusLabel.Text = "Machine status:";
            // 
            // MachineStatusInfo
            // 
            this.MachineStatusInfo.AutoSize = true;
            this.MachineStatusInfo.Dock = System.Windows.Forms.DockStyle.Right;
            this.MachineStatusInfo.ForeColor = System.Drawing.Color.Red;
            this.MachineStatusInfo.Location = new System.Drawing.Point(144, 0);
            this.MachineStatusInfo.Name = "MachineStatusInfo";
            this.MachineStatusInfo.Size = new System.Drawing.Size(37, 13);
            this.MachineStatusInfo.TabIndex = 16;
            this.MachineStatusInfo.Text = "Offline";
            // 
            // OperationStatusLabel
            // 
            this.OperationStatusLabel.AutoSize = true;
            this.OperationStatusLabel.Dock = System.Windows.Forms.DockStyle.Left;
            this.OperationStatusLabel.Location = new System.Drawing.Point(0, 0);
            this.OperationStatusLabel.Name = "OperationStatusLabel";
            this.OperationStatusLabel.Size = new System.Drawing.Size(90, 13);
            this.OperationStatusLabel.TabIndex = 17;
            this.OperationStatusLabel.Text = "Operation status: ";
            // 
            // OperationStatusInfo
            // 
            this.OperationStatusInfo.AutoSize = true;
            this.OperationStatusInfo.Dock = System.Windows.Forms.DockStyle.Right;
            this.OperationStatusInfo.ForeColor = System.Drawing.Color.Red;
            this.OperationStatusInfo.Location = new System.Drawing.Point(144, 0);
            this.OperationStatusInfo.Name = "OperationStatusInfo";
            this.OperationStatusInfo.Size = new System.Drawing.Size(37, 13);
            this.OperationStatusInfo.TabIndex = 18;
            this.OperationStatusInfo.Text = "Offline";
            // 
            // MachineNamePanel
            // 
            this.MachineNamePanel.AutoSize = true;
            this.MachineNamePanel.Controls.Add(this.machineName_Label);
            this.MachineNamePanel.Controls.Add(this.machineName_comboBox);
            this.MachineNamePanel.Location = new System.Drawing.Point(12, 325);
            this.MachineNamePanel.Name = "MachineNamePanel";
            this.MachineNamePanel.Size = new System.Drawing.Size(241, 24);
            this.MachineNamePanel.TabIndex = 19;
            // 
            // machineStatusInfoPanel
            // 
            this.machineStatusInfoPanel.AutoSize = true;
            this.machineStatusInfoPanel.Controls.Add(this.MachineStatusLabel);
            this.machineStatusInfoPanel.Controls.Add(this.MachineStatusInfo);
            this.machineStatusInfoPanel.Location = new System.Drawing.Point(339, 319);
            this.machineStatusInfoPanel.Name = "machineStatusInfoPanel";
            this.machineStatusInfoPanel.Size = new System.Drawing.Size(181, 15);
            this.machineStatusInfoPanel.TabIndex = 20;
            // 
            // panel1
            // 
            this.panel1.AutoSize = true;
            this.panel1.Controls.Add(this.OperationStatusLabel);
            this.panel1.Controls.Add(this.OperationStatusInfo);
            this.panel1.Location = new System.Drawing.Point(339, 334);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(181, 15);
            this.panel1.TabIndex = 21;
            // 
            // CurrentMachiningDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(657, 592);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.machineStatusInfoPanel);
            this.Controls.Add(this.MachineNamePanel);
            this.Controls.Add(this.DeleteJobs_button);
            this.Controls.Add(this.JobInfo_GroupBox);
            this.Controls.Add(this.MachiningQueue_GroupBox);
            this.Controls.Add(this.currentMachiningInfo_GroupBox);
            this.Controls.Add(this.CloseDialog_Button);
            this.Controls.Add(this.stockPreview_PictureBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "CurrentMachiningDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Current Machining ";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.CurrentMachiningDialog_FormClosing);
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.CurrentMachiningDialog_FormClosed);
            ((System.ComponentModel.ISupportInitialize)(this.stockPreview_PictureBox)).EndInit();
            this.currentMachiningInfo_GroupBox.ResumeLayout(false);
            this.currentMachiningInfo_GroupBox.PerformLayout();
            this.MachiningQueue_GroupBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.machiningQueue_DataGridViewTable)).EndInit();
            this.JobInfo_GroupBox.ResumeLayout(false);
            this.JobInfo_GroupBox.PerformLayout();
            this.MachineNamePanel.ResumeLayout(false);
            this.MachineNamePanel.PerformLayout();
            this.machineStatusInfoPanel.ResumeLayout(false);
            this.machineStatusInfoPanel.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.PictureBox stockPreview_PictureBox;
        private System.Windows.Forms.Button CloseDialog_Button;
        private System.Windows.Forms.Label jobName_Label;
        private System.Windows.Forms.Label jobPallet_Label;
        private System.Windows.Forms.Label jobStockType_Label;
        private System.Windows.Forms.Label jobStockThickness_Label;
        private System.Windows.Forms.Label jobEstimatedTime_Label;
        private System.Windows.Forms.TextBox jobName_TextBox;
        private System.Windows.Forms.TextBox jobPallet_textBox;
        private System.Windows.Forms.TextBox jobStockType_textBox;
        private System.Windows.Forms.TextBox jobStockThickness_textBox;
        private System.Windows.Forms.TextBox jobEstimatedTime_textBox;
        private System.Windows.Forms.TextBox jobTool_TextBox;
        private System.Windows.Forms.Label jobTool_Label;
        private System.Windows.Forms.TextBox jobElapsedTime_textBox;
        private System.Windows.Forms.Label jobElapsedTime_Label;
        private System.Windows.Forms.GroupBox currentMachiningInfo_GroupBox;
        private System.Windows.Forms.GroupBox MachiningQueue_GroupBox;
        private System.Windows.Forms.DataGridView machiningQueue_DataGridViewTable;
        private System.Windows.Forms.TextBox jobRemainingTime_textBox;
        private System.Windows.Forms.Label jobRemainingTime_label;
        private System.Windows.Forms.GroupBox JobInfo_GroupBox;
        private System.Windows.Forms.Button DeleteJobs_button;
        private System.Windows.Forms.Label jobType_Label;
        private System.Windows.Forms.TextBox jobType_Textbox;
        private System.Windows.Forms.ComboBox machineName_comboBox;
        private System.Windows.Forms.Label machineName_Label;
        private System.Windows.Forms.Label MachineStatusLabel;
        private System.Windows.Forms.Label MachineStatusInfo;
        private System.Windows.Forms.Label OperationStatusLabel;
        private System.Windows.Forms.Label OperationStatusInfo;
        private System.Windows.Forms.Panel MachineNamePanel;
        private System.Windows.Forms.Panel machineStatusInfoPanel;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridViewImageColumn currentJobCursor_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn nOrder_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn jobName_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn jobType_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn stockName_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn Pallet_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn stockType_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn stockThickness_machiningQueueColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn estimatedTime_machiningQueueColumn;
    }
}
