namespace ToolAdministrator
{
    partial class AddToolDialog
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
            System.Windows.Forms.DataGridViewCellStyle headerCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle defaultCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddToolDialog));
            this.AddTool_DataGridView = new System.Windows.Forms.DataGridView();
            this.AddButton = new System.Windows.Forms.Button();
            this.AddTool_IDColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.AddTool_ToolNameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.AddTool_ToolMaterialColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.AddTool_DataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // AddTool_DataGridView
            // 
            this.AddTool_DataGridView.AllowUserToAddRows = false;
            this.AddTool_DataGridView.AllowUserToDeleteRows = false;
            this.AddTool_DataGridView.AllowUserToResizeColumns = false;
            this.AddTool_DataGridView.AllowUserToResizeRows = false;
            this.AddTool_DataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
            headerCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            headerCellStyle.BackColor = System.Drawing.SystemColors.Control;
            headerCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            headerCellStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            headerCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            headerCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            headerCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.AddTool_DataGridView.ColumnHeadersDefaultCellStyle = headerCellStyle;
            this.AddTool_DataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.AddTool_DataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.AddTool_IDColumn,
            this.AddTool_ToolNameColumn,
            this.AddTool_ToolMaterialColumn});
            defaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            defaultCellStyle.BackColor = System.Drawing.SystemColors.Window;
            defaultCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            defaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            defaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            defaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            defaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.AddTool_DataGridView.DefaultCellStyle = defaultCellStyle;
            resources.ApplyResources(this.AddTool_DataGridView, "AddTool_DataGridView");
            this.AddTool_DataGridView.MultiSelect = false;
            this.AddTool_DataGridView.Name = "AddTool_DataGridView";
            this.AddTool_DataGridView.ReadOnly = true;
            this.AddTool_DataGridView.RowHeadersVisible = false;
            this.AddTool_DataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToDisplayedHeaders;
            this.AddTool_DataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            // 
            // AddButton
            // 
            resources.ApplyResources(this.AddButton, "AddButton");
            this.AddButton.Name = "AddButton";
            this.AddButton.UseVisualStyleBackColor = true;
            this.AddButton.Click += new System.EventHandler(this.AddButton_Click);
            // 
            // AddTool_IDColumn
            // 
            resources.ApplyResources(this.AddTool_IDColumn, "AddTool_IDColumn");
            this.AddTool_IDColumn.Name = "AddTool_IDColumn";
            this.AddTool_IDColumn.ReadOnly = true;
            this.AddTool_IDColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.AddTool_IDColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic;
            // 
            // AddTool_ToolNameColumn
            // 
            this.AddTool_ToolNameColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.AddTool_ToolNameColumn, "AddTool_ToolNameColumn");
            this.AddTool_ToolNameColumn.Name = "AddTool_ToolNameColumn";
            this.AddTool_ToolNameColumn.ReadOnly = true;
            this.AddTool_ToolNameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.AddTool_ToolNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // AddTool_ToolMaterialColumn
            // 
            this.AddTool_ToolMaterialColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.AddTool_ToolMaterialColumn, "AddTool_ToolMaterialColumn");
            this.AddTool_ToolMaterialColumn.Name = "AddTool_ToolMaterialColumn";
            this.AddTool_ToolMaterialColumn.ReadOnly = true;
            this.AddTool_ToolMaterialColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.AddTool_ToolMaterialColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // AddToolDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.AddButton);
            this.Controls.Add(this.AddTool_DataGridView);
            this.Cursor = System.Windows.Forms.Cursors.Default;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddToolDialog";
            this.TopMost = true;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.AddToolDialog_FormClosed);
            ((System.ComponentModel.ISupportInitialize)(this.AddTool_DataGridView)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private System.Windows.Forms.DataGridView AddTool_DataGridView;
        private System.Windows.Forms.Button AddButton;
        private System.Windows.Forms.DataGridViewTextBoxColumn AddTool_IDColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn AddTool_ToolNameColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn AddTool_ToolMaterialColumn;
    }
}
