namespace ToolAdministrator
{
    partial class MainForm
    {
        /// <summary>
        /// Variable del diseñador requerida.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Limpiar los recursos que se estén usando.
        /// </summary>
        /// <param name="disposing">true si los recursos administrados se deben eliminar; false en caso contrario, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Código generado por el Diseñador de Windows Forms

        /// <summary>
        /// Método necesario para admitir el Diseñador. No se puede modificar
        /// el contenido de este método con el editor de código.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.toolTable = new System.Windows.Forms.DataGridView();
            this.addNewToolToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.DuplicateToolToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.removeToolToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mainMenuStrip = new System.Windows.Forms.MenuStrip();
            this.FileMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.toolsMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.optionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.selectColumnToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.diameterToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.nameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.buttonPanel = new System.Windows.Forms.Panel();
            this.hostPanel_15 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_15 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_14 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_14 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_15 = new System.Windows.Forms.Label();
            this.hostPanel_13 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_13 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_10 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_10 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_12 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_12 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_14 = new System.Windows.Forms.Label();
            this.hostPanel_11 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_11 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_13 = new System.Windows.Forms.Label();
            this.hostPanel_9 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_9 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_5 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_5 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_12 = new System.Windows.Forms.Label();
            this.labelPosition_5 = new System.Windows.Forms.Label();
            this.hostPanel_8 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_8 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_11 = new System.Windows.Forms.Label();
            this.hostPanel_7 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_7 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_1 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_1 = new ToolAdministrator.wpf_ElementHost();
            this.hostPanel_6 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_6 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_10 = new System.Windows.Forms.Label();
            this.labelPosition_9 = new System.Windows.Forms.Label();
            this.labelPosition_8 = new System.Windows.Forms.Label();
            this.hostPanel_4 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_4 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_7 = new System.Windows.Forms.Label();
            this.labelPosition_6 = new System.Windows.Forms.Label();
            this.hostPanel_3 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_3 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_4 = new System.Windows.Forms.Label();
            this.labelPosition_3 = new System.Windows.Forms.Label();
            this.hostPanel_2 = new System.Windows.Forms.Panel();
            this.wpf_ElementHost_2 = new ToolAdministrator.wpf_ElementHost();
            this.labelPosition_2 = new System.Windows.Forms.Label();
            this.labelPosition_1 = new System.Windows.Forms.Label();
            this.duplicateTool_Button = new System.Windows.Forms.Button();
            this.removeTool_Button = new System.Windows.Forms.Button();
            this.ToolButtonPanel = new System.Windows.Forms.Panel();
            this.StatusPanel = new System.Windows.Forms.Panel();
            this.machineName = new System.Windows.Forms.Label();
            this.MachineNameLabel = new System.Windows.Forms.Label();
            this.MachineStatusLabel = new System.Windows.Forms.Label();
            this.machineStatusInfo = new System.Windows.Forms.Label();
            this.operationStatusLabel = new System.Windows.Forms.Label();
            this.operationStatusInfo = new System.Windows.Forms.Label();
            this.ContinueAndUpdatePanel = new System.Windows.Forms.Panel();
            this.UpdateMachine_Button = new System.Windows.Forms.Button();
            this.ContinueButton = new System.Windows.Forms.Button();
            this.buttonPosition_contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.buttonPosition_ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.dataGridView_contextMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.diameterContextMenuToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.nameContextMenuToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolPosition_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolMaterial_column = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.toolName_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolDiameter_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolType_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolLife_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolWork_column = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.toolTable)).BeginInit();
            this.mainMenuStrip.SuspendLayout();
            this.buttonPanel.SuspendLayout();
            this.hostPanel_15.SuspendLayout();
            this.hostPanel_14.SuspendLayout();
            this.hostPanel_13.SuspendLayout();
            this.hostPanel_10.SuspendLayout();
            this.hostPanel_12.SuspendLayout();
            this.hostPanel_11.SuspendLayout();
            this.hostPanel_9.SuspendLayout();
            this.hostPanel_5.SuspendLayout();
            this.hostPanel_8.SuspendLayout();
            this.hostPanel_7.SuspendLayout();
            this.hostPanel_1.SuspendLayout();
            this.hostPanel_6.SuspendLayout();
            this.hostPanel_4.SuspendLayout();
            this.hostPanel_3.SuspendLayout();
            this.hostPanel_2.SuspendLayout();
            this.ToolButtonPanel.SuspendLayout();
            this.StatusPanel.SuspendLayout();
            this.ContinueAndUpdatePanel.SuspendLayout();
            this.buttonPosition_contextMenuStrip.SuspendLayout();
            this.dataGridView_contextMenuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolTable
            // 
            this.toolTable.BackgroundColor = System.Drawing.SystemColors.Window;
            this.toolTable.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.Raised;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.toolTable.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.toolTable.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.toolTable.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.toolPosition_column,
            this.toolMaterial_column,
            this.toolName_column,
            this.toolDiameter_column,
            this.toolType_column,
            this.toolLife_column,
            this.toolWork_column});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.toolTable.DefaultCellStyle = dataGridViewCellStyle2;
            this.toolTable.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke;
            this.toolTable.GridColor = System.Drawing.SystemColors.ControlDarkDark;
            this.toolTable.Location = new System.Drawing.Point(12, 27);
            this.toolTable.MultiSelect = false;
            this.toolTable.Name = "toolTable";
            this.toolTable.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Sunken;
            this.toolTable.RowHeadersVisible = false;
            this.toolTable.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.toolTable.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.toolTable.Size = new System.Drawing.Size(486, 388);
            this.toolTable.TabIndex = 0;
            this.toolTable.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.toolTable_CellBeginEdit);
            this.toolTable.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.toolTable_CellClick);
            this.toolTable.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.toolTable_CellDoubleClick);
            this.toolTable.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.toolTable_CellEndEdit);
            this.toolTable.CellValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.toolTable_CellValidated);
            this.toolTable.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.toolTable_DataError);
            this.toolTable.Click += new System.EventHandler(this.toolTable_Click);
            this.toolTable.MouseDown += new System.Windows.Forms.MouseEventHandler(this.toolTable_MouseDown);
            // 
            // addNewToolToolStripMenuItem
            // 
            this.addNewToolToolStripMenuItem.Name = "addNewToolToolStripMenuItem";
            this.addNewToolToolStripMenuItem.Size = new System.Drawing.Size(32, 19);
            // 
            // DuplicateToolToolStripMenuItem
            // 
            this.DuplicateToolToolStripMenuItem.Name = "DuplicateToolToolStripMenuItem";
            this.DuplicateToolToolStripMenuItem.Size = new System.Drawing.Size(32, 19);
            // 
            // removeToolToolStripMenuItem
            // 
            this.removeToolToolStripMenuItem.Name = "removeToolToolStripMenuItem";
            this.removeToolToolStripMenuItem.Size = new System.Drawing.Size(32, 19);
            // 
            // mainMenuStrip
            // 
            this.mainMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.FileMenu,
            this.toolsMenu});
            this.mainMenuStrip.Location = new System.Drawing.Point(0, 0);
            this.mainMenuStrip.Name = "mainMenuStrip";
            this.mainMenuStrip.Size = new System.Drawing.Size(747, 24);
            this.mainMenuStrip.TabIndex = 3;
            this.mainMenuStrip.Text = "menuStrip1";
            this.mainMenuStrip.Click += new System.EventHandler(this.mainMenuStrip_Click);
            // 
            // FileMenu
            // 
            this.FileMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.aboutToolStripMenuItem,
            this.exitMenu});
            this.FileMenu.Name = "FileMenu";
            this.FileMenu.Size = new System.Drawing.Size(37, 20);
            this.FileMenu.Text = "File";
            this.FileMenu.Click += new System.EventHandler(this.FileMenu_Click);
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(107, 22);
            this.aboutToolStripMenuItem.Text = "About";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // exitMenu
            // 
            this.exitMenu.Name = "exitMenu";
            this.exitMenu.Size = new System.Drawing.Size(107, 22);
            this.exitMenu.Text = "Exit";
            this.exitMenu.Click += new System.EventHandler(this.exitMenu_Click);
            // 
            // toolsMenu
            // 
            this.toolsMenu.CheckOnClick = true;
            this.toolsMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.optionsToolStripMenuItem,
            this.selectColumnToolStripMenuItem});
            this.toolsMenu.Name = "toolsMenu";
            this.toolsMenu.Size = new System.Drawing.Size(47, 20);
            this.toolsMenu.Text = "Tools";
            // 
            // optionsToolStripMenuItem
            // 
            this.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
            this.optionsToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.optionsToolStripMenuItem.Text = "Options";
            this.optionsToolStripMenuItem.Click += new System.EventHandler(this.optionsMenuItem_Click);
            // 
            // selectColumnToolStripMenuItem
            // 
            this.selectColumnToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.diameterToolStripMenuItem,
            this.nameToolStripMenuItem});
            this.selectColumnToolStripMenuItem.Name = "selectColumnToolStripMenuItem";
            this.selectColumnToolStripMenuItem.Size = new System.Drawing.Size(151, 22);
            this.selectColumnToolStripMenuItem.Text = "Select Column";
            // 
            // diameterToolStripMenuItem
            // 
            this.diameterToolStripMenuItem.CheckOnClick = true;
            this.diameterToolStripMenuItem.Name = "diameterToolStripMenuItem";
            this.diameterToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.diameterToolStripMenuItem.Text = "Diameter";
            this.diameterToolStripMenuItem.Click += new System.EventHandler(this.diameterToolStripMenuItem_Click);
            // 
            // nameToolStripMenuItem
            // 
            this.nameToolStripMenuItem.Checked = true;
            this.nameToolStripMenuItem.CheckOnClick = true;
            this.nameToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.nameToolStripMenuItem.Name = "nameToolStripMenuItem";
            this.nameToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.nameToolStripMenuItem.Text = "Name";
            this.nameToolStripMenuItem.Click += new System.EventHandler(this.nameToolStripMenuItem_Click);
            // 
            // buttonPanel
            // 
            this.buttonPanel.BackColor = System.Drawing.SystemColors.Window;
            this.buttonPanel.Controls.Add(this.hostPanel_15);
            this.buttonPanel.Controls.Add(this.hostPanel_14);
            this.buttonPanel.Controls.Add(this.labelPosition_15);
            this.buttonPanel.Controls.Add(this.hostPanel_13);
            this.buttonPanel.Controls.Add(this.hostPanel_10);
            this.buttonPanel.Controls.Add(this.hostPanel_12);
            this.buttonPanel.Controls.Add(this.labelPosition_14);
            this.buttonPanel.Controls.Add(this.hostPanel_11);
            this.buttonPanel.Controls.Add(this.labelPosition_13);
            this.buttonPanel.Controls.Add(this.hostPanel_9);
            this.buttonPanel.Controls.Add(this.hostPanel_5);
            this.buttonPanel.Controls.Add(this.labelPosition_12);
            this.buttonPanel.Controls.Add(this.labelPosition_5);
            this.buttonPanel.Controls.Add(this.hostPanel_8);
            this.buttonPanel.Controls.Add(this.labelPosition_11);
            this.buttonPanel.Controls.Add(this.hostPanel_7);
            this.buttonPanel.Controls.Add(this.hostPanel_1);
            this.buttonPanel.Controls.Add(this.hostPanel_6);
            this.buttonPanel.Controls.Add(this.labelPosition_10);
            this.buttonPanel.Controls.Add(this.labelPosition_9);
            this.buttonPanel.Controls.Add(this.labelPosition_8);
            this.buttonPanel.Controls.Add(this.hostPanel_4);
            this.buttonPanel.Controls.Add(this.labelPosition_7);
            this.buttonPanel.Controls.Add(this.labelPosition_6);
            this.buttonPanel.Controls.Add(this.hostPanel_3);
            this.buttonPanel.Controls.Add(this.labelPosition_4);
            this.buttonPanel.Controls.Add(this.labelPosition_3);
            this.buttonPanel.Controls.Add(this.hostPanel_2);
            this.buttonPanel.Controls.Add(this.labelPosition_2);
            this.buttonPanel.Controls.Add(this.labelPosition_1);
            this.buttonPanel.Location = new System.Drawing.Point(504, 27);
            this.buttonPanel.Name = "buttonPanel";
            this.buttonPanel.Size = new System.Drawing.Size(230, 354);
            this.buttonPanel.TabIndex = 1;
            this.buttonPanel.Click += new System.EventHandler(this.buttonPanel_Click);
            // 
            // hostPanel_15
            // 
            this.hostPanel_15.Controls.Add(this.wpf_ElementHost_15);
            this.hostPanel_15.Location = new System.Drawing.Point(171, 18);
            this.hostPanel_15.Name = "hostPanel_15";
            this.hostPanel_15.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_15.TabIndex = 35;
            // 
            // wpf_ElementHost_15
            // 
            this.wpf_ElementHost_15.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_15.ID = 15;
            this.wpf_ElementHost_15.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_15.Name = "wpf_ElementHost_15";
            this.wpf_ElementHost_15.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_15.TabIndex = 45;
            this.wpf_ElementHost_15.Text = "wpf_ElementHost_15";
            this.wpf_ElementHost_15.Child = null;
            // 
            // hostPanel_14
            // 
            this.hostPanel_14.Controls.Add(this.wpf_ElementHost_14);
            this.hostPanel_14.Location = new System.Drawing.Point(171, 82);
            this.hostPanel_14.Name = "hostPanel_14";
            this.hostPanel_14.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_14.TabIndex = 34;
            // 
            // wpf_ElementHost_14
            // 
            this.wpf_ElementHost_14.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_14.ID = 14;
            this.wpf_ElementHost_14.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_14.Name = "wpf_ElementHost_14";
            this.wpf_ElementHost_14.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_14.TabIndex = 44;
            this.wpf_ElementHost_14.Text = "wpf_ElementHost9";
            this.wpf_ElementHost_14.Child = null;
            // 
            // labelPosition_15
            // 
            this.labelPosition_15.AutoSize = true;
            this.labelPosition_15.Location = new System.Drawing.Point(168, 61);
            this.labelPosition_15.Name = "labelPosition_15";
            this.labelPosition_15.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_15.TabIndex = 29;
            this.labelPosition_15.Text = "labelPosition_15";
            this.labelPosition_15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_13
            // 
            this.hostPanel_13.Controls.Add(this.wpf_ElementHost_13);
            this.hostPanel_13.Location = new System.Drawing.Point(171, 147);
            this.hostPanel_13.Name = "hostPanel_13";
            this.hostPanel_13.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_13.TabIndex = 33;
            // 
            // wpf_ElementHost_13
            // 
            this.wpf_ElementHost_13.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_13.ID = 13;
            this.wpf_ElementHost_13.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_13.Name = "wpf_ElementHost_13";
            this.wpf_ElementHost_13.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_13.TabIndex = 43;
            this.wpf_ElementHost_13.Text = "wpf_ElementHost8";
            this.wpf_ElementHost_13.Child = null;
            // 
            // hostPanel_10
            // 
            this.hostPanel_10.Controls.Add(this.wpf_ElementHost_10);
            this.hostPanel_10.Location = new System.Drawing.Point(99, 18);
            this.hostPanel_10.Name = "hostPanel_10";
            this.hostPanel_10.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_10.TabIndex = 35;
            // 
            // wpf_ElementHost_10
            // 
            this.wpf_ElementHost_10.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_10.ID = 10;
            this.wpf_ElementHost_10.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_10.Name = "wpf_ElementHost_10";
            this.wpf_ElementHost_10.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_10.TabIndex = 40;
            this.wpf_ElementHost_10.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_10.Child = null;
            // 
            // hostPanel_12
            // 
            this.hostPanel_12.Controls.Add(this.wpf_ElementHost_12);
            this.hostPanel_12.Location = new System.Drawing.Point(171, 216);
            this.hostPanel_12.Name = "hostPanel_12";
            this.hostPanel_12.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_12.TabIndex = 32;
            // 
            // wpf_ElementHost_12
            // 
            this.wpf_ElementHost_12.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_12.ID = 12;
            this.wpf_ElementHost_12.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_12.Name = "wpf_ElementHost_12";
            this.wpf_ElementHost_12.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_12.TabIndex = 42;
            this.wpf_ElementHost_12.Text = "wpf_ElementHost7";
            this.wpf_ElementHost_12.Child = null;
            // 
            // labelPosition_14
            // 
            this.labelPosition_14.AutoSize = true;
            this.labelPosition_14.Location = new System.Drawing.Point(168, 125);
            this.labelPosition_14.Name = "labelPosition_14";
            this.labelPosition_14.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_14.TabIndex = 28;
            this.labelPosition_14.Text = "labelPosition_14";
            this.labelPosition_14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_11
            // 
            this.hostPanel_11.Controls.Add(this.wpf_ElementHost_11);
            this.hostPanel_11.Location = new System.Drawing.Point(171, 281);
            this.hostPanel_11.Name = "hostPanel_11";
            this.hostPanel_11.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_11.TabIndex = 31;
            // 
            // wpf_ElementHost_11
            // 
            this.wpf_ElementHost_11.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_11.ID = 11;
            this.wpf_ElementHost_11.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_11.Name = "wpf_ElementHost_11";
            this.wpf_ElementHost_11.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_11.TabIndex = 41;
            this.wpf_ElementHost_11.Text = "wpf_ElementHost6";
            this.wpf_ElementHost_11.Child = null;
            // 
            // labelPosition_13
            // 
            this.labelPosition_13.AutoSize = true;
            this.labelPosition_13.Location = new System.Drawing.Point(168, 190);
            this.labelPosition_13.Name = "labelPosition_13";
            this.labelPosition_13.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_13.TabIndex = 27;
            this.labelPosition_13.Text = "labelPosition_13";
            this.labelPosition_13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_9
            // 
            this.hostPanel_9.Controls.Add(this.wpf_ElementHost_9);
            this.hostPanel_9.Location = new System.Drawing.Point(99, 82);
            this.hostPanel_9.Name = "hostPanel_9";
            this.hostPanel_9.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_9.TabIndex = 34;
            // 
            // wpf_ElementHost_9
            // 
            this.wpf_ElementHost_9.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_9.ID = 9;
            this.wpf_ElementHost_9.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_9.Name = "wpf_ElementHost_9";
            this.wpf_ElementHost_9.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_9.TabIndex = 39;
            this.wpf_ElementHost_9.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_9.Child = null;
            // 
            // hostPanel_5
            // 
            this.hostPanel_5.Controls.Add(this.wpf_ElementHost_5);
            this.hostPanel_5.Location = new System.Drawing.Point(21, 18);
            this.hostPanel_5.Name = "hostPanel_5";
            this.hostPanel_5.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_5.TabIndex = 34;
            // 
            // wpf_ElementHost_5
            // 
            this.wpf_ElementHost_5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_5.ID = 5;
            this.wpf_ElementHost_5.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_5.Name = "wpf_ElementHost_5";
            this.wpf_ElementHost_5.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_5.TabIndex = 35;
            this.wpf_ElementHost_5.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_5.Child = null;
            // 
            // labelPosition_12
            // 
            this.labelPosition_12.AutoSize = true;
            this.labelPosition_12.Location = new System.Drawing.Point(168, 259);
            this.labelPosition_12.Name = "labelPosition_12";
            this.labelPosition_12.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_12.TabIndex = 26;
            this.labelPosition_12.Text = "labelPosition_12";
            this.labelPosition_12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_5
            // 
            this.labelPosition_5.AutoSize = true;
            this.labelPosition_5.Location = new System.Drawing.Point(9, 61);
            this.labelPosition_5.Name = "labelPosition_5";
            this.labelPosition_5.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_5.TabIndex = 19;
            this.labelPosition_5.Text = "labelPosition_5";
            this.labelPosition_5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_8
            // 
            this.hostPanel_8.Controls.Add(this.wpf_ElementHost_8);
            this.hostPanel_8.Location = new System.Drawing.Point(99, 147);
            this.hostPanel_8.Name = "hostPanel_8";
            this.hostPanel_8.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_8.TabIndex = 33;
            // 
            // wpf_ElementHost_8
            // 
            this.wpf_ElementHost_8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_8.ID = 8;
            this.wpf_ElementHost_8.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_8.Name = "wpf_ElementHost_8";
            this.wpf_ElementHost_8.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_8.TabIndex = 38;
            this.wpf_ElementHost_8.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_8.Child = null;
            // 
            // labelPosition_11
            // 
            this.labelPosition_11.AutoSize = true;
            this.labelPosition_11.Location = new System.Drawing.Point(168, 324);
            this.labelPosition_11.Name = "labelPosition_11";
            this.labelPosition_11.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_11.TabIndex = 25;
            this.labelPosition_11.Text = "labelPosition_11";
            this.labelPosition_11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_7
            // 
            this.hostPanel_7.Controls.Add(this.wpf_ElementHost_7);
            this.hostPanel_7.Location = new System.Drawing.Point(99, 216);
            this.hostPanel_7.Name = "hostPanel_7";
            this.hostPanel_7.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_7.TabIndex = 32;
            // 
            // wpf_ElementHost_7
            // 
            this.wpf_ElementHost_7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_7.ID = 7;
            this.wpf_ElementHost_7.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_7.Name = "wpf_ElementHost_7";
            this.wpf_ElementHost_7.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_7.TabIndex = 37;
            this.wpf_ElementHost_7.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_7.Child = null;
            // 
            // hostPanel_1
            // 
            this.hostPanel_1.Controls.Add(this.wpf_ElementHost_1);
            this.hostPanel_1.Location = new System.Drawing.Point(21, 281);
            this.hostPanel_1.Name = "hostPanel_1";
            this.hostPanel_1.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_1.TabIndex = 45;
            // 
            // wpf_ElementHost_1
            // 
            this.wpf_ElementHost_1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_1.ID = 1;
            this.wpf_ElementHost_1.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_1.Name = "wpf_ElementHost_1";
            this.wpf_ElementHost_1.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_1.TabIndex = 31;
            this.wpf_ElementHost_1.Text = "wpf_ElementHost1";
            this.wpf_ElementHost_1.Child = null;
            // 
            // hostPanel_6
            // 
            this.hostPanel_6.Controls.Add(this.wpf_ElementHost_6);
            this.hostPanel_6.Location = new System.Drawing.Point(99, 281);
            this.hostPanel_6.Name = "hostPanel_6";
            this.hostPanel_6.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_6.TabIndex = 31;
            // 
            // wpf_ElementHost_6
            // 
            this.wpf_ElementHost_6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_6.ID = 6;
            this.wpf_ElementHost_6.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_6.Name = "wpf_ElementHost_6";
            this.wpf_ElementHost_6.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_6.TabIndex = 36;
            this.wpf_ElementHost_6.Text = "wpf_ElementHost5";
            this.wpf_ElementHost_6.Child = null;
            // 
            // labelPosition_10
            // 
            this.labelPosition_10.AutoSize = true;
            this.labelPosition_10.Location = new System.Drawing.Point(84, 61);
            this.labelPosition_10.Name = "labelPosition_10";
            this.labelPosition_10.Size = new System.Drawing.Size(84, 13);
            this.labelPosition_10.TabIndex = 24;
            this.labelPosition_10.Text = "labelPosition_10";
            this.labelPosition_10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_9
            // 
            this.labelPosition_9.AutoSize = true;
            this.labelPosition_9.Location = new System.Drawing.Point(84, 125);
            this.labelPosition_9.Name = "labelPosition_9";
            this.labelPosition_9.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_9.TabIndex = 23;
            this.labelPosition_9.Text = "labelPosition_9";
            this.labelPosition_9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_8
            // 
            this.labelPosition_8.AutoSize = true;
            this.labelPosition_8.Location = new System.Drawing.Point(84, 190);
            this.labelPosition_8.Name = "labelPosition_8";
            this.labelPosition_8.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_8.TabIndex = 22;
            this.labelPosition_8.Text = "labelPosition_8";
            this.labelPosition_8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_4
            // 
            this.hostPanel_4.Controls.Add(this.wpf_ElementHost_4);
            this.hostPanel_4.Location = new System.Drawing.Point(21, 82);
            this.hostPanel_4.Name = "hostPanel_4";
            this.hostPanel_4.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_4.TabIndex = 33;
            // 
            // wpf_ElementHost_4
            // 
            this.wpf_ElementHost_4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_4.ID = 4;
            this.wpf_ElementHost_4.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_4.Name = "wpf_ElementHost_4";
            this.wpf_ElementHost_4.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_4.TabIndex = 34;
            this.wpf_ElementHost_4.Text = "wpf_ElementHost4";
            this.wpf_ElementHost_4.Child = null;
            // 
            // labelPosition_7
            // 
            this.labelPosition_7.AutoSize = true;
            this.labelPosition_7.Location = new System.Drawing.Point(84, 259);
            this.labelPosition_7.Name = "labelPosition_7";
            this.labelPosition_7.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_7.TabIndex = 21;
            this.labelPosition_7.Text = "labelPosition_7";
            this.labelPosition_7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_6
            // 
            this.labelPosition_6.AutoSize = true;
            this.labelPosition_6.Location = new System.Drawing.Point(84, 324);
            this.labelPosition_6.Name = "labelPosition_6";
            this.labelPosition_6.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_6.TabIndex = 20;
            this.labelPosition_6.Text = "labelPosition_6";
            this.labelPosition_6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_3
            // 
            this.hostPanel_3.Controls.Add(this.wpf_ElementHost_3);
            this.hostPanel_3.Location = new System.Drawing.Point(21, 147);
            this.hostPanel_3.Name = "hostPanel_3";
            this.hostPanel_3.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_3.TabIndex = 32;
            // 
            // wpf_ElementHost_3
            // 
            this.wpf_ElementHost_3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_3.ID = 3;
            this.wpf_ElementHost_3.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_3.Name = "wpf_ElementHost_3";
            this.wpf_ElementHost_3.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_3.TabIndex = 33;
            this.wpf_ElementHost_3.Text = "wpf_ElementHost3";
            this.wpf_ElementHost_3.Child = null;
            // 
            // labelPosition_4
            // 
            this.labelPosition_4.AutoSize = true;
            this.labelPosition_4.Location = new System.Drawing.Point(9, 125);
            this.labelPosition_4.Name = "labelPosition_4";
            this.labelPosition_4.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_4.TabIndex = 18;
            this.labelPosition_4.Text = "labelPosition_4";
            this.labelPosition_4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_3
            // 
            this.labelPosition_3.AutoSize = true;
            this.labelPosition_3.Location = new System.Drawing.Point(9, 190);
            this.labelPosition_3.Name = "labelPosition_3";
            this.labelPosition_3.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_3.TabIndex = 17;
            this.labelPosition_3.Text = "labelPosition_3";
            this.labelPosition_3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // hostPanel_2
            // 
            this.hostPanel_2.Controls.Add(this.wpf_ElementHost_2);
            this.hostPanel_2.Location = new System.Drawing.Point(21, 216);
            this.hostPanel_2.Name = "hostPanel_2";
            this.hostPanel_2.Size = new System.Drawing.Size(40, 40);
            this.hostPanel_2.TabIndex = 31;
            // 
            // wpf_ElementHost_2
            // 
            this.wpf_ElementHost_2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wpf_ElementHost_2.ID = 2;
            this.wpf_ElementHost_2.Location = new System.Drawing.Point(0, 0);
            this.wpf_ElementHost_2.Name = "wpf_ElementHost_2";
            this.wpf_ElementHost_2.Size = new System.Drawing.Size(40, 40);
            this.wpf_ElementHost_2.TabIndex = 32;
            this.wpf_ElementHost_2.Text = "wpf_ElementHost2";
            this.wpf_ElementHost_2.Child = null;
            // 
            // labelPosition_2
            // 
            this.labelPosition_2.AutoSize = true;
            this.labelPosition_2.Location = new System.Drawing.Point(9, 259);
            this.labelPosition_2.Name = "labelPosition_2";
            this.labelPosition_2.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_2.TabIndex = 16;
            this.labelPosition_2.Text = "labelPosition_2";
            this.labelPosition_2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // labelPosition_1
            // 
            this.labelPosition_1.AutoSize = true;
            this.labelPosition_1.Location = new System.Drawing.Point(9, 324);
            this.labelPosition_1.Name = "labelPosition_1";
            this.labelPosition_1.Size = new System.Drawing.Size(78, 13);
            this.labelPosition_1.TabIndex = 15;
            this.labelPosition_1.Text = "labelPosition_1";
            this.labelPosition_1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // duplicateTool_Button
            // 
            this.duplicateTool_Button.AutoSize = true;
            this.duplicateTool_Button.Dock = System.Windows.Forms.DockStyle.Left;
            this.duplicateTool_Button.Location = new System.Drawing.Point(0, 0);
            this.duplicateTool_Button.Margin = new System.Windows.Forms.Padding(5);
            this.duplicateTool_Button.Name = "duplicateTool_Button";
            this.duplicateTool_Button.Size = new System.Drawing.Size(82, 23);
            this.duplicateTool_Button.TabIndex = 11;
            this.duplicateTool_Button.Text = "Duplicate tool";
            this.duplicateTool_Button.UseVisualStyleBackColor = true;
            this.duplicateTool_Button.Click += new System.EventHandler(this.duplicateTool_Button_Click);
            // 
            // removeTool_Button
            // 
            this.removeTool_Button.AutoSize = true;
            this.removeTool_Button.Dock = System.Windows.Forms.DockStyle.Right;
            this.removeTool_Button.Location = new System.Drawing.Point(82, 0);
            this.removeTool_Button.Margin = new System.Windows.Forms.Padding(5);
            this.removeTool_Button.Name = "removeTool_Button";
            this.removeTool_Button.Size = new System.Drawing.Size(77, 23);
            this.removeTool_Button.TabIndex = 13;
            this.removeTool_Button.Text = "Remove tool";
            this.removeTool_Button.UseVisualStyleBackColor = true;
            this.removeTool_Button.Click += new System.EventHandler(this.removeTool_Button_Click);
            // 
            // ToolButtonPanel
            // 
            this.ToolButtonPanel.AutoSize = true;
            this.ToolButtonPanel.Controls.Add(this.duplicateTool_Button);
            this.ToolButtonPanel.Controls.Add(this.removeTool_Button);
            this.ToolButtonPanel.Location = new System.Drawing.Point(12, 423);
            this.ToolButtonPanel.Margin = new System.Windows.Forms.Padding(5);
            this.ToolButtonPanel.Name = "ToolButtonPanel";
            this.ToolButtonPanel.Size = new System.Drawing.Size(159, 23);
            this.ToolButtonPanel.TabIndex = 17;
            // 
            // StatusPanel
            // 
            this.StatusPanel.AutoSize = true;
            this.StatusPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.StatusPanel.Controls.Add(this.machineName);
            this.StatusPanel.Controls.Add(this.MachineNameLabel);
            this.StatusPanel.Controls.Add(this.MachineStatusLabel);
            this.StatusPanel.Controls.Add(this.machineStatusInfo);
            this.StatusPanel.Controls.Add(this.operationStatusLabel);
            this.StatusPanel.Controls.Add(this.operationStatusInfo);
            this.StatusPanel.Location = new System.Drawing.Point(504, 394);
            this.StatusPanel.Margin = new System.Windows.Forms.Padding(10);
            this.StatusPanel.Name = "StatusPanel";
            this.StatusPanel.Size = new System.Drawing.Size(230, 77);
            this.StatusPanel.TabIndex = 14;
            this.StatusPanel.Click += new System.EventHandler(this.StatusPanel_Click);
            // 
            // machineName
            // 
            this.machineName.AutoSize = true;
            this.machineName.CausesValidation = false;
            this.machineName.ForeColor = System.Drawing.Color.Black;
            this.machineName.Location = new System.Drawing.Point(96, 10);
            this.machineName.Name = "machineName";
            this.machineName.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.machineName.Size = new System.Drawing.Size(5, 13);
            this.machineName.TabIndex = 11;
            this.machineName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // MachineNameLabel
            // 
            this.MachineNameLabel.AutoSize = true;
            this.MachineNameLabel.Location = new System.Drawing.Point(9, 10);
            this.MachineNameLabel.Name = "MachineNameLabel";
            this.MachineNameLabel.Size = new System.Drawing.Size(80, 13);
            this.MachineNameLabel.TabIndex = 10;
            this.MachineNameLabel.Text = "Machine name:";
            // 
            // MachineStatusLabel
            // 
            this.MachineStatusLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MachineStatusLabel.AutoSize = true;
            this.MachineStatusLabel.Location = new System.Drawing.Point(9, 31);
            this.MachineStatusLabel.Name = "MachineStatusLabel";
            this.MachineStatusLabel.Size = new System.Drawing.Size(82, 13);
            this.MachineStatusLabel.TabIndex = 6;
            this.MachineStatusLabel.Text = "Machine status:";
            this.MachineStatusLabel.Click += new System.EventHandler(this.MachineStatusLabel_Click);
            // 
            // machineStatusInfo
            // 
            this.machineStatusInfo.AutoSize = true;
            this.machineStatusInfo.CausesValidation = false;
            this.machineStatusInfo.ForeColor = System.Drawing.Color.Red;
            this.machineStatusInfo.Location = new System.Drawing.Point(96, 31);
            this.machineStatusInfo.Name = "machineStatusInfo";
            this.machineStatusInfo.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.machineStatusInfo.Size = new System.Drawing.Size(42, 13);
            this.machineStatusInfo.TabIndex = 7;
            this.machineStatusInfo.Text = "Offline";
            this.machineStatusInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.machineStatusInfo.Click += new System.EventHandler(this.machineStatusInfo_Click);
            // 
            // operationStatusLabel
            // 
            this.operationStatusLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.operationStatusLabel.AutoSize = true;
            this.operationStatusLabel.Location = new System.Drawing.Point(9, 54);
            this.operationStatusLabel.Name = "operationStatusLabel";
            this.operationStatusLabel.Size = new System.Drawing.Size(87, 13);
            this.operationStatusLabel.TabIndex = 8;
            this.operationStatusLabel.Text = "Operation status:";
            this.operationStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.operationStatusLabel.Click += new System.EventHandler(this.operationStatusLabel_Click);
            // 
            // operationStatusInfo
            // 
            this.operationStatusInfo.AutoSize = true;
            this.operationStatusInfo.ForeColor = System.Drawing.Color.Red;
            this.operationStatusInfo.Location = new System.Drawing.Point(96, 55);
            this.operationStatusInfo.Name = "operationStatusInfo";
            this.operationStatusInfo.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.operationStatusInfo.Size = new System.Drawing.Size(42, 13);
            this.operationStatusInfo.TabIndex = 9;
            this.operationStatusInfo.Text = "Offline";
            this.operationStatusInfo.Click += new System.EventHandler(this.operationStatusInfo_Click);
            // 
            // ContinueAndUpdatePanel
            // 
            this.ContinueAndUpdatePanel.AutoSize = true;
            this.ContinueAndUpdatePanel.Controls.Add(this.UpdateMachine_Button);
            this.ContinueAndUpdatePanel.Controls.Add(this.ContinueButton);
            this.ContinueAndUpdatePanel.Location = new System.Drawing.Point(399, 423);
            this.ContinueAndUpdatePanel.Margin = new System.Windows.Forms.Padding(5);
            this.ContinueAndUpdatePanel.Name = "ContinueAndUpdatePanel";
            this.ContinueAndUpdatePanel.Size = new System.Drawing.Size(99, 46);
            this.ContinueAndUpdatePanel.TabIndex = 15;
            // 
            // UpdateMachine_Button
            // 
            this.UpdateMachine_Button.AutoSize = true;
            this.UpdateMachine_Button.Dock = System.Windows.Forms.DockStyle.Left;
            this.UpdateMachine_Button.Enabled = false;
            this.UpdateMachine_Button.Location = new System.Drawing.Point(0, 0);
            this.UpdateMachine_Button.Margin = new System.Windows.Forms.Padding(5);
            this.UpdateMachine_Button.Name = "UpdateMachine_Button";
            this.UpdateMachine_Button.Size = new System.Drawing.Size(99, 23);
            this.UpdateMachine_Button.TabIndex = 5;
            this.UpdateMachine_Button.Text = "Update machine";
            this.UpdateMachine_Button.UseVisualStyleBackColor = true;
            this.UpdateMachine_Button.Click += new System.EventHandler(this.UpdateMachine_Button_Click);
            // 
            // ContinueButton
            // 
            this.ContinueButton.AutoSize = true;
            this.ContinueButton.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.ContinueButton.Location = new System.Drawing.Point(0, 23);
            this.ContinueButton.Margin = new System.Windows.Forms.Padding(5);
            this.ContinueButton.Name = "ContinueButton";
            this.ContinueButton.Size = new System.Drawing.Size(99, 23);
            this.ContinueButton.TabIndex = 10;
            this.ContinueButton.Text = "Continue";
            this.ContinueButton.UseVisualStyleBackColor = true;
            this.ContinueButton.Click += new System.EventHandler(this.ContinueButton_Click);
            // 
            // buttonPosition_contextMenuStrip
            // 
            this.buttonPosition_contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.buttonPosition_ToolStripMenuItem});
            this.buttonPosition_contextMenuStrip.Name = "contextMenuStrip1";
            this.buttonPosition_contextMenuStrip.Size = new System.Drawing.Size(246, 26);
            // 
            // buttonPosition_ToolStripMenuItem
            // 
            this.buttonPosition_ToolStripMenuItem.Name = "buttonPosition_ToolStripMenuItem";
            this.buttonPosition_ToolStripMenuItem.Size = new System.Drawing.Size(245, 22);
            this.buttonPosition_ToolStripMenuItem.Text = "Remove tools set in this position";
            // 
            // dataGridView_contextMenuStrip
            // 
            this.dataGridView_contextMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.diameterContextMenuToolStripMenuItem,
            this.nameContextMenuToolStripMenuItem});
            this.dataGridView_contextMenuStrip.Name = "contextMenuStrip1";
            this.dataGridView_contextMenuStrip.Size = new System.Drawing.Size(123, 48);
            // 
            // diameterContextMenuToolStripMenuItem
            // 
            this.diameterContextMenuToolStripMenuItem.CheckOnClick = true;
            this.diameterContextMenuToolStripMenuItem.Name = "diameterContextMenuToolStripMenuItem";
            this.diameterContextMenuToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.diameterContextMenuToolStripMenuItem.Text = "Diameter";
            this.diameterContextMenuToolStripMenuItem.Click += new System.EventHandler(this.diameterContextMenuToolStripMenuItem_Click);
            // 
            // nameContextMenuToolStripMenuItem
            // 
            this.nameContextMenuToolStripMenuItem.Checked = true;
            this.nameContextMenuToolStripMenuItem.CheckOnClick = true;
            this.nameContextMenuToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked;
            this.nameContextMenuToolStripMenuItem.Name = "nameContextMenuToolStripMenuItem";
            this.nameContextMenuToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.nameContextMenuToolStripMenuItem.Text = "Name";
            this.nameContextMenuToolStripMenuItem.Click += new System.EventHandler(this.nameContextMenuToolStripMenuItem_Click);
            // 
            // toolPosition_column
            // 
            this.toolPosition_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.toolPosition_column.HeaderText = "#";
            this.toolPosition_column.Name = "toolPosition_column";
            this.toolPosition_column.ReadOnly = true;
            this.toolPosition_column.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.toolPosition_column.Width = 39;
            // 
            // toolMaterial_column
            // 
            this.toolMaterial_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.toolMaterial_column.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.toolMaterial_column.HeaderText = "Material";
            this.toolMaterial_column.Name = "toolMaterial_column";
            this.toolMaterial_column.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.toolMaterial_column.Sorted = true;
            this.toolMaterial_column.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // toolName_column
            // 
            this.toolName_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.toolName_column.HeaderText = "Name";
            this.toolName_column.Name = "toolName_column";
            this.toolName_column.Width = 60;
            // 
            // toolDiameter_column
            // 
            this.toolDiameter_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.toolDiameter_column.HeaderText = "Diameter";
            this.toolDiameter_column.Name = "toolDiameter_column";
            this.toolDiameter_column.Width = 74;
            // 
            // toolType_column
            // 
            this.toolType_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.toolType_column.HeaderText = "Tool Type";
            this.toolType_column.Name = "toolType_column";
            this.toolType_column.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            this.toolType_column.Width = 80;
            // 
            // toolLife_column
            // 
            this.toolLife_column.HeaderText = "Life (h)";
            this.toolLife_column.Name = "toolLife_column";
            this.toolLife_column.Width = 50;
            // 
            // toolWork_column
            // 
            this.toolWork_column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.toolWork_column.HeaderText = "Work (%)";
            this.toolWork_column.Name = "toolWork_column";
            this.toolWork_column.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.toolWork_column.Width = 69;
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(747, 478);
            this.Controls.Add(this.ContinueAndUpdatePanel);
            this.Controls.Add(this.StatusPanel);
            this.Controls.Add(this.ToolButtonPanel);
            this.Controls.Add(this.buttonPanel);
            this.Controls.Add(this.toolTable);
            this.Controls.Add(this.mainMenuStrip);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MainMenuStrip = this.mainMenuStrip;
            this.MaximizeBox = false;
            this.Name = "MainForm";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Tool Administrator";
            this.TopMost = true;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.Click += new System.EventHandler(this.MainForm_Click);
            ((System.ComponentModel.ISupportInitialize)(this.toolTable)).EndInit();
            this.mainMenuStrip.ResumeLayout(false);
            this.mainMenuStrip.PerformLayout();
            this.buttonPanel.ResumeLayout(false);
            this.buttonPanel.PerformLayout();
            this.hostPanel_15.ResumeLayout(false);
            this.hostPanel_14.ResumeLayout(false);
            this.hostPanel_13.ResumeLayout(false);
            this.hostPanel_10.ResumeLayout(false);
            this.hostPanel_12.ResumeLayout(false);
            this.hostPanel_11.ResumeLayout(false);
            this.hostPanel_9.ResumeLayout(false);
            this.hostPanel_5.ResumeLayout(false);
            this.hostPanel_8.ResumeLayout(false);
            this.hostPanel_7.ResumeLayout(false);
            this.hostPanel_1.ResumeLayout(false);
            this.hostPanel_6.ResumeLayout(false);
            this.hostPanel_4.ResumeLayout(false);
            this.hostPanel_3.ResumeLayout(false);
            this.hostPanel_2.ResumeLayout(false);
            this.ToolButtonPanel.ResumeLayout(false);
            this.ToolButtonPanel.PerformLayout();
            this.StatusPanel.ResumeLayout(false);
            this.StatusPanel.PerformLayout();
            this.ContinueAndUpdatePanel.ResumeLayout(false);
            this.ContinueAndUpdatePanel.PerformLayout();
            this.buttonPosition_contextMenuStrip.ResumeLayout(false);
            this.dataGridView_contextMenuStrip.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.DataGridView toolTable;
        private System.Windows.Forms.MenuStrip mainMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem FileMenu;
        private System.Windows.Forms.ToolStripMenuItem exitMenu;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.Panel buttonPanel;
        private System.Windows.Forms.Label labelPosition_15;
        private System.Windows.Forms.Label labelPosition_14;
        private System.Windows.Forms.Label labelPosition_13;
        private System.Windows.Forms.Label labelPosition_12;
        private System.Windows.Forms.Label labelPosition_11;
        private System.Windows.Forms.Label labelPosition_10;
        private System.Windows.Forms.Label labelPosition_9;
        private System.Windows.Forms.Label labelPosition_8;
        private System.Windows.Forms.Label labelPosition_7;
        private System.Windows.Forms.Label labelPosition_6;
        private System.Windows.Forms.Label labelPosition_5;
        private System.Windows.Forms.Label labelPosition_4;
        private System.Windows.Forms.Label labelPosition_3;
        private System.Windows.Forms.Label labelPosition_2;
        private System.Windows.Forms.Label labelPosition_1;
        private System.Windows.Forms.ToolStripMenuItem addNewToolToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem removeToolToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem DuplicateToolToolStripMenuItem;
        private System.Windows.Forms.Button duplicateTool_Button;
        private System.Windows.Forms.Button removeTool_Button;
        private System.Windows.Forms.Panel ToolButtonPanel;
        private System.Windows.Forms.Panel StatusPanel;
        private System.Windows.Forms.Label MachineStatusLabel;
        public System.Windows.Forms.Label machineStatusInfo;
        private System.Windows.Forms.Label operationStatusLabel;
        private System.Windows.Forms.Label operationStatusInfo;
        private System.Windows.Forms.Panel ContinueAndUpdatePanel;
        private System.Windows.Forms.Button UpdateMachine_Button;
        private System.Windows.Forms.Button ContinueButton;
        private System.Windows.Forms.ToolStripMenuItem toolsMenu;
        private System.Windows.Forms.ContextMenuStrip buttonPosition_contextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem buttonPosition_ToolStripMenuItem;
        public System.Windows.Forms.Label machineName;
        private System.Windows.Forms.Label MachineNameLabel;
        private System.Windows.Forms.ToolStripMenuItem optionsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem selectColumnToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem diameterToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem nameToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolPosition_column;
        private System.Windows.Forms.DataGridViewComboBoxColumn toolMaterial_column;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolName_column;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolDiameter_column;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolType_column;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolLife_column;
        private System.Windows.Forms.DataGridViewTextBoxColumn toolWork_column;
        private System.Windows.Forms.Panel hostPanel_15;
        private wpf_ElementHost wpf_ElementHost_15;
        private System.Windows.Forms.Panel hostPanel_14;
        private wpf_ElementHost wpf_ElementHost_14;
        private System.Windows.Forms.Panel hostPanel_13;
        private wpf_ElementHost wpf_ElementHost_13;
        private System.Windows.Forms.Panel hostPanel_10;
        private wpf_ElementHost wpf_ElementHost_10;
        private System.Windows.Forms.Panel hostPanel_12;
        private wpf_ElementHost wpf_ElementHost_12;
        private System.Windows.Forms.Panel hostPanel_11;
        private wpf_ElementHost wpf_ElementHost_11;
        private System.Windows.Forms.Panel hostPanel_9;
        private wpf_ElementHost wpf_ElementHost_9;
        private System.Windows.Forms.Panel hostPanel_5;
        private wpf_ElementHost wpf_ElementHost_5;
        private System.Windows.Forms.Panel hostPanel_8;
        private wpf_ElementHost wpf_ElementHost_8;
        private System.Windows.Forms.Panel hostPanel_7;
        private wpf_ElementHost wpf_ElementHost_7;
        private System.Windows.Forms.Panel hostPanel_1;
        private wpf_ElementHost wpf_ElementHost_1;
        private System.Windows.Forms.Panel hostPanel_6;
        private wpf_ElementHost wpf_ElementHost_6;
        private System.Windows.Forms.Panel hostPanel_4;
        private wpf_ElementHost wpf_ElementHost_4;
        private System.Windows.Forms.Panel hostPanel_3;
        private wpf_ElementHost wpf_ElementHost_3;
        private System.Windows.Forms.Panel hostPanel_2;
        private wpf_ElementHost wpf_ElementHost_2;
        private System.Windows.Forms.ContextMenuStrip dataGridView_contextMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem diameterContextMenuToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem nameContextMenuToolStripMenuItem;
    }
}
