namespace ToolAdministrator
{
    partial class ToolLifeDialog
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolLifeDialog));
            this.ProgrammedLife_Hours_label = new System.Windows.Forms.Label();
            this.ProgrammedLife_Minutes_label = new System.Windows.Forms.Label();
            this.ProgrammedLife_Seconds_label = new System.Windows.Forms.Label();
            this.ProgrammedLife_groupBox = new System.Windows.Forms.GroupBox();
            this.WorkTime_groupBox = new System.Windows.Forms.GroupBox();
            this.WorkTime_Reset_Button = new System.Windows.Forms.Button();
            this.WorkTime_Hours_label = new System.Windows.Forms.Label();
            this.WorkTime_Minutes_label = new System.Windows.Forms.Label();
            this.WorkTime_Seconds_label = new System.Windows.Forms.Label();
            this.OkButton = new System.Windows.Forms.Button();
            this.ToolName_label = new System.Windows.Forms.Label();
            this.ToolPosition_label = new System.Windows.Forms.Label();
            this.ToolPositionValue_label = new System.Windows.Forms.Label();
            this.ToolNameValue_label = new System.Windows.Forms.Label();
            this.ToolMaterial_label = new System.Windows.Forms.Label();
            this.ToolMaterialValue_label = new System.Windows.Forms.Label();
            this.ToolName_Panel = new System.Windows.Forms.Panel();
            this.ToolNameValue_Panel = new System.Windows.Forms.Panel();
            this.ToolNameLabel_Panel = new System.Windows.Forms.Panel();
            this.ToolPosition_Panel = new System.Windows.Forms.Panel();
            this.ToolPositionValue_Panel = new System.Windows.Forms.Panel();
            this.ToolPositionLabel_Panel = new System.Windows.Forms.Panel();
            this.ToolMaterial_Panel = new System.Windows.Forms.Panel();
            this.ToolMaterialValue_Panel = new System.Windows.Forms.Panel();
            this.ToolMaterialLabel_Panel = new System.Windows.Forms.Panel();
            this.ProgrammedLife_Hours_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.ProgrammedLife_Minutes_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.ProgrammedLife_Seconds_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.WorkTime_Hours_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.WorkTime_Minutes_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.WorkTime_Seconds_numericUpDown = new System.Windows.Forms.NumericUpDown();
            this.ProgrammedLife_groupBox.SuspendLayout();
            this.WorkTime_groupBox.SuspendLayout();
            this.ToolName_Panel.SuspendLayout();
            this.ToolNameValue_Panel.SuspendLayout();
            this.ToolNameLabel_Panel.SuspendLayout();
            this.ToolPosition_Panel.SuspendLayout();
            this.ToolPositionValue_Panel.SuspendLayout();
            this.ToolPositionLabel_Panel.SuspendLayout();
            this.ToolMaterial_Panel.SuspendLayout();
            this.ToolMaterialValue_Panel.SuspendLayout();
            this.ToolMaterialLabel_Panel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Hours_numericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Minutes_numericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Seconds_numericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Hours_numericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Minutes_numericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Seconds_numericUpDown)).BeginInit();
            this.SuspendLayout();
            // 
            // ProgrammedLife_Hours_label
            // 
            this.ProgrammedLife_Hours_label.AutoSize = true;
            this.ProgrammedLife_Hours_label.Location = new System.Drawing.Point(6, 25);
            this.ProgrammedLife_Hours_label.Name = "ProgrammedLife_Hours_label";
            this.ProgrammedLife_Hours_label.Size = new System.Drawing.Size(38, 13);
            this.ProgrammedLife_Hours_label.TabIndex = 0;
            this.ProgrammedLife_Hours_label.Text = "Hours:";
            // 
            // ProgrammedLife_Minutes_label
            // 
            this.ProgrammedLife_Minutes_label.AutoSize = true;
            this.ProgrammedLife_Minutes_label.Location = new System.Drawing.Point(6, 51);
            this.ProgrammedLife_Minutes_label.Name = "ProgrammedLife_Minutes_label";
            this.ProgrammedLife_Minutes_label.Size = new System.Drawing.Size(47, 13);
            this.ProgrammedLife_Minutes_label.TabIndex = 1;
            this.ProgrammedLife_Minutes_label.Text = "Minutes:";
            // 
            // ProgrammedLife_Seconds_label
            // 
            this.ProgrammedLife_Seconds_label.AutoSize = true;
            this.ProgrammedLife_Seconds_label.Location = new System.Drawing.Point(6, 77);
            this.ProgrammedLife_Seconds_label.Name = "ProgrammedLife_Seconds_label";
            this.ProgrammedLife_Seconds_label.Size = new System.Drawing.Size(52, 13);
            this.ProgrammedLife_Seconds_label.TabIndex = 2;
            this.ProgrammedLife_Seconds_label.Text = "Seconds:";
            // 
            // ProgrammedLife_groupBox
            // 
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Seconds_numericUpDown);
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Minutes_numericUpDown);
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Hours_numericUpDown);
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Hours_label);
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Minutes_label);
            this.ProgrammedLife_groupBox.Controls.Add(this.ProgrammedLife_Seconds_label);
            this.ProgrammedLife_groupBox.Location = new System.Drawing.Point(12, 75);
            this.ProgrammedLife_groupBox.Name = "ProgrammedLife_groupBox";
            this.ProgrammedLife_groupBox.Size = new System.Drawing.Size(189, 112);
            this.ProgrammedLife_groupBox.TabIndex = 4;
            this.ProgrammedLife_groupBox.TabStop = false;
            this.ProgrammedLife_groupBox.Text = "Programmed life";
            // 
            // WorkTime_groupBox
            // 
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Seconds_numericUpDown);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Minutes_numericUpDown);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Reset_Button);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Hours_numericUpDown);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Hours_label);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Minutes_label);
            this.WorkTime_groupBox.Controls.Add(this.WorkTime_Seconds_label);
            this.WorkTime_groupBox.Location = new System.Drawing.Point(12, 193);
            this.WorkTime_groupBox.Name = "WorkTime_groupBox";
            this.WorkTime_groupBox.Size = new System.Drawing.Size(189, 126);
            this.WorkTime_groupBox.TabIndex = 6;
            this.WorkTime_groupBox.TabStop = false;
            this.WorkTime_groupBox.Text = "Work time";
            // 
            // WorkTime_Reset_Button
            // 
            this.WorkTime_Reset_Button.Location = new System.Drawing.Point(6, 97);
            this.WorkTime_Reset_Button.Name = "WorkTime_Reset_Button";
            this.WorkTime_Reset_Button.Size = new System.Drawing.Size(52, 23);
            this.WorkTime_Reset_Button.TabIndex = 6;
            this.WorkTime_Reset_Button.Text = "Reset";
            this.WorkTime_Reset_Button.UseVisualStyleBackColor = true;
            this.WorkTime_Reset_Button.Click += new System.EventHandler(this.WorkTime_Reset_Button_Click);
            // 
            // WorkTime_Hours_label
            // 
            this.WorkTime_Hours_label.AutoSize = true;
            this.WorkTime_Hours_label.Location = new System.Drawing.Point(6, 25);
            this.WorkTime_Hours_label.Name = "WorkTime_Hours_label";
            this.WorkTime_Hours_label.Size = new System.Drawing.Size(38, 13);
            this.WorkTime_Hours_label.TabIndex = 0;
            this.WorkTime_Hours_label.Text = "Hours:";
            // 
            // WorkTime_Minutes_label
            // 
            this.WorkTime_Minutes_label.AutoSize = true;
            this.WorkTime_Minutes_label.Location = new System.Drawing.Point(6, 51);
            this.WorkTime_Minutes_label.Name = "WorkTime_Minutes_label";
            this.WorkTime_Minutes_label.Size = new System.Drawing.Size(47, 13);
            this.WorkTime_Minutes_label.TabIndex = 1;
            this.WorkTime_Minutes_label.Text = "Minutes:";
            // 
            // WorkTime_Seconds_label
            // 
            this.WorkTime_Seconds_label.AutoSize = true;
            this.WorkTime_Seconds_label.Location = new System.Drawing.Point(6, 77);
            this.WorkTime_Seconds_label.Name = "WorkTime_Seconds_label";
            this.WorkTime_Seconds_label.Size = new System.Drawing.Size(52, 13);
            this.WorkTime_Seconds_label.TabIndex = 2;
            this.WorkTime_Seconds_label.Text = "Seconds:";
            // 
            // OkButton
            // 
            this.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.OkButton.Location = new System.Drawing.Point(125, 325);
            this.OkButton.Name = "OkButton";
            this.OkButton.Size = new System.Drawing.Size(75, 23);
            this.OkButton.TabIndex = 11;
            this.OkButton.Text = "Ok";
            this.OkButton.UseVisualStyleBackColor = true;
            this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
            // 
            // ToolName_label
            // 
            this.ToolName_label.AutoSize = true;
            this.ToolName_label.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolName_label.Location = new System.Drawing.Point(0, 0);
            this.ToolName_label.Name = "ToolName_label";
            this.ToolName_label.Size = new System.Drawing.Size(63, 13);
            this.ToolName_label.TabIndex = 12;
            this.ToolName_label.Text = "Tool name: ";
            // 
            // ToolPosition_label
            // 
            this.ToolPosition_label.AutoSize = true;
            this.ToolPosition_label.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolPosition_label.Location = new System.Drawing.Point(0, 0);
            this.ToolPosition_label.Name = "ToolPosition_label";
            this.ToolPosition_label.Size = new System.Drawing.Size(73, 13);
            this.ToolPosition_label.TabIndex = 13;
            this.ToolPosition_label.Text = "Tool position: ";
            // 
            // ToolPositionValue_label
            // 
            this.ToolPositionValue_label.AutoSize = true;
            this.ToolPositionValue_label.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolPositionValue_label.Location = new System.Drawing.Point(0, 0);
            this.ToolPositionValue_label.Name = "ToolPositionValue_label";
            this.ToolPositionValue_label.Size = new System.Drawing.Size(42, 13);
            this.ToolPositionValue_label.TabIndex = 15;
            this.ToolPositionValue_label.Text = "toolPos";
            // 
            // ToolNameValue_label
            // 
            this.ToolNameValue_label.AutoSize = true;
            this.ToolNameValue_label.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolNameValue_label.Location = new System.Drawing.Point(0, 0);
            this.ToolNameValue_label.Name = "ToolNameValue_label";
            this.ToolNameValue_label.Size = new System.Drawing.Size(52, 13);
            this.ToolNameValue_label.TabIndex = 14;
            this.ToolNameValue_label.Text = "toolName";
            // 
            // ToolMaterial_label
            // 
            this.ToolMaterial_label.AutoSize = true;
            this.ToolMaterial_label.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolMaterial_label.Location = new System.Drawing.Point(0, 0);
            this.ToolMaterial_label.Name = "ToolMaterial_label";
            this.ToolMaterial_label.Size = new System.Drawing.Size(73, 13);
            this.ToolMaterial_label.TabIndex = 16;
            this.ToolMaterial_label.Text = "Tool material: ";
            // 
            // ToolMaterialValue_label
            // 
            this.ToolMaterialValue_label.AutoSize = true;
            this.ToolMaterialValue_label.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolMaterialValue_label.Location = new System.Drawing.Point(0, 0);
            this.ToolMaterialValue_label.Name = "ToolMaterialValue_label";
            this.ToolMaterialValue_label.Size = new System.Drawing.Size(61, 13);
            this.ToolMaterialValue_label.TabIndex = 17;
            this.ToolMaterialValue_label.Text = "toolMaterial";
            // 
            // ToolName_Panel
            // 
            this.ToolName_Panel.AutoSize = true;
            this.ToolName_Panel.Controls.Add(this.ToolNameValue_Panel);
            this.ToolName_Panel.Controls.Add(this.ToolNameLabel_Panel);
            this.ToolName_Panel.Location = new System.Drawing.Point(12, 12);
            this.ToolName_Panel.Name = "ToolName_Panel";
            this.ToolName_Panel.Size = new System.Drawing.Size(115, 15);
            this.ToolName_Panel.TabIndex = 18;
            // 
            // ToolNameValue_Panel
            // 
            this.ToolNameValue_Panel.AutoSize = true;
            this.ToolNameValue_Panel.Controls.Add(this.ToolNameValue_label);
            this.ToolNameValue_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolNameValue_Panel.Location = new System.Drawing.Point(63, 0);
            this.ToolNameValue_Panel.Name = "ToolNameValue_Panel";
            this.ToolNameValue_Panel.Size = new System.Drawing.Size(52, 15);
            this.ToolNameValue_Panel.TabIndex = 20;
            // 
            // ToolNameLabel_Panel
            // 
            this.ToolNameLabel_Panel.AutoSize = true;
            this.ToolNameLabel_Panel.Controls.Add(this.ToolName_label);
            this.ToolNameLabel_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolNameLabel_Panel.Location = new System.Drawing.Point(0, 0);
            this.ToolNameLabel_Panel.Name = "ToolNameLabel_Panel";
            this.ToolNameLabel_Panel.Size = new System.Drawing.Size(63, 15);
            this.ToolNameLabel_Panel.TabIndex = 19;
            // 
            // ToolPosition_Panel
            // 
            this.ToolPosition_Panel.AutoSize = true;
            this.ToolPosition_Panel.Controls.Add(this.ToolPositionValue_Panel);
            this.ToolPosition_Panel.Controls.Add(this.ToolPositionLabel_Panel);
            this.ToolPosition_Panel.Location = new System.Drawing.Point(12, 33);
            this.ToolPosition_Panel.Name = "ToolPosition_Panel";
            this.ToolPosition_Panel.Size = new System.Drawing.Size(115, 15);
            this.ToolPosition_Panel.TabIndex = 15;
            // 
            // ToolPositionValue_Panel
            // 
            this.ToolPositionValue_Panel.AutoSize = true;
            this.ToolPositionValue_Panel.Controls.Add(this.ToolPositionValue_label);
            this.ToolPositionValue_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolPositionValue_Panel.Location = new System.Drawing.Point(73, 0);
            this.ToolPositionValue_Panel.Name = "ToolPositionValue_Panel";
            this.ToolPositionValue_Panel.Size = new System.Drawing.Size(42, 15);
            this.ToolPositionValue_Panel.TabIndex = 1;
            // 
            // ToolPositionLabel_Panel
            // 
            this.ToolPositionLabel_Panel.AutoSize = true;
            this.ToolPositionLabel_Panel.Controls.Add(this.ToolPosition_label);
            this.ToolPositionLabel_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolPositionLabel_Panel.Location = new System.Drawing.Point(0, 0);
            this.ToolPositionLabel_Panel.Name = "ToolPositionLabel_Panel";
            this.ToolPositionLabel_Panel.Size = new System.Drawing.Size(73, 15);
            this.ToolPositionLabel_Panel.TabIndex = 0;
            // 
            // ToolMaterial_Panel
            // 
            this.ToolMaterial_Panel.AutoSize = true;
            this.ToolMaterial_Panel.Controls.Add(this.ToolMaterialValue_Panel);
            this.ToolMaterial_Panel.Controls.Add(this.ToolMaterialLabel_Panel);
            this.ToolMaterial_Panel.Location = new System.Drawing.Point(13, 54);
            this.ToolMaterial_Panel.Name = "ToolMaterial_Panel";
            this.ToolMaterial_Panel.Size = new System.Drawing.Size(134, 15);
            this.ToolMaterial_Panel.TabIndex = 19;
            // 
            // ToolMaterialValue_Panel
            // 
            this.ToolMaterialValue_Panel.AutoSize = true;
            this.ToolMaterialValue_Panel.Controls.Add(this.ToolMaterialValue_label);
            this.ToolMaterialValue_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolMaterialValue_Panel.Location = new System.Drawing.Point(73, 0);
            this.ToolMaterialValue_Panel.Name = "ToolMaterialValue_Panel";
            this.ToolMaterialValue_Panel.Size = new System.Drawing.Size(61, 15);
            this.ToolMaterialValue_Panel.TabIndex = 21;
            // 
            // ToolMaterialLabel_Panel
            // 
            this.ToolMaterialLabel_Panel.AutoSize = true;
            this.ToolMaterialLabel_Panel.Controls.Add(this.ToolMaterial_label);
            this.ToolMaterialLabel_Panel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ToolMaterialLabel_Panel.Location = new System.Drawing.Point(0, 0);
            this.ToolMaterialLabel_Panel.Name = "ToolMaterialLabel_Panel";
            this.ToolMaterialLabel_Panel.Size = new System.Drawing.Size(73, 15);
            this.ToolMaterialLabel_Panel.TabIndex = 20;
            // 
            // ProgrammedLife_Hours_numericUpDown
            // 
            this.ProgrammedLife_Hours_numericUpDown.Location = new System.Drawing.Point(114, 23);
            this.ProgrammedLife_Hours_numericUpDown.Name = "ProgrammedLife_Hours_numericUpDown";
            this.ProgrammedLife_Hours_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.ProgrammedLife_Hours_numericUpDown.TabIndex = 6;
            // 
            // ProgrammedLife_Minutes_numericUpDown
            // 
            this.ProgrammedLife_Minutes_numericUpDown.Location = new System.Drawing.Point(114, 49);
            this.ProgrammedLife_Minutes_numericUpDown.Name = "ProgrammedLife_Minutes_numericUpDown";
            this.ProgrammedLife_Minutes_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.ProgrammedLife_Minutes_numericUpDown.TabIndex = 7;
            // 
            // ProgrammedLife_Seconds_numericUpDown
            // 
            this.ProgrammedLife_Seconds_numericUpDown.Location = new System.Drawing.Point(114, 75);
            this.ProgrammedLife_Seconds_numericUpDown.Name = "ProgrammedLife_Seconds_numericUpDown";
            this.ProgrammedLife_Seconds_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.ProgrammedLife_Seconds_numericUpDown.TabIndex = 8;
            // 
            // WorkTime_Hours_numericUpDown
            // 
            this.WorkTime_Hours_numericUpDown.Location = new System.Drawing.Point(113, 23);
            this.WorkTime_Hours_numericUpDown.Name = "WorkTime_Hours_numericUpDown";
            this.WorkTime_Hours_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.WorkTime_Hours_numericUpDown.TabIndex = 9;
            // 
            // WorkTime_Minutes_numericUpDown
            // 
            this.WorkTime_Minutes_numericUpDown.Location = new System.Drawing.Point(113, 49);
            this.WorkTime_Minutes_numericUpDown.Name = "WorkTime_Minutes_numericUpDown";
            this.WorkTime_Minutes_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.WorkTime_Minutes_numericUpDown.TabIndex = 10;
            // 
            // WorkTime_Seconds_numericUpDown
            // 
            this.WorkTime_Seconds_numericUpDown.Location = new System.Drawing.Point(113, 75);
            this.WorkTime_Seconds_numericUpDown.Name = "WorkTime_Seconds_numericUpDown";
            this.WorkTime_Seconds_numericUpDown.Size = new System.Drawing.Size(70, 20);
            this.WorkTime_Seconds_numericUpDown.TabIndex = 11;
            // 
            // ToolLifeDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(214, 358);
            this.ControlBox = false;
            this.Controls.Add(this.ToolMaterial_Panel);
            this.Controls.Add(this.ToolPosition_Panel);
            this.Controls.Add(this.ToolName_Panel);
            this.Controls.Add(this.OkButton);
            this.Controls.Add(this.WorkTime_groupBox);
            this.Controls.Add(this.ProgrammedLife_groupBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ToolLifeDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.TopMost = true;
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ToolLifeDialog_MouseDown);
            this.ProgrammedLife_groupBox.ResumeLayout(false);
            this.ProgrammedLife_groupBox.PerformLayout();
            this.WorkTime_groupBox.ResumeLayout(false);
            this.WorkTime_groupBox.PerformLayout();
            this.ToolName_Panel.ResumeLayout(false);
            this.ToolName_Panel.PerformLayout();
            this.ToolNameValue_Panel.ResumeLayout(false);
            this.ToolNameValue_Panel.PerformLayout();
            this.ToolNameLabel_Panel.ResumeLayout(false);
            this.ToolNameLabel_Panel.PerformLayout();
            this.ToolPosition_Panel.ResumeLayout(false);
            this.ToolPosition_Panel.PerformLayout();
            this.ToolPositionValue_Panel.ResumeLayout(false);
            this.ToolPositionValue_Panel.PerformLayout();
            this.ToolPositionLabel_Panel.ResumeLayout(false);
            this.ToolPositionLabel_Panel.PerformLayout();
            this.ToolMaterial_Panel.ResumeLayout(false);
            this.ToolMaterial_Panel.PerformLayout();
            this.ToolMaterialValue_Panel.ResumeLayout(false);
            this.ToolMaterialValue_Panel.PerformLayout();
            this.ToolMaterialLabel_Panel.ResumeLayout(false);
            this.ToolMaterialLabel_Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Hours_numericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Minutes_numericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ProgrammedLife_Seconds_numericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Hours_numericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Minutes_numericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.WorkTime_Seconds_numericUpDown)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label ProgrammedLife_Hours_label;
        private System.Windows.Forms.Label ProgrammedLife_Minutes_label;
        private System.Windows.Forms.Label ProgrammedLife_Seconds_label;
        private System.Windows.Forms.GroupBox ProgrammedLife_groupBox;
        private System.Windows.Forms.GroupBox WorkTime_groupBox;
        private System.Windows.Forms.Label WorkTime_Hours_label;
        private System.Windows.Forms.Label WorkTime_Minutes_label;
        private System.Windows.Forms.Label WorkTime_Seconds_label;
        private System.Windows.Forms.Button OkButton;
        private System.Windows.Forms.Button WorkTime_Reset_Button;
        private System.Windows.Forms.Label ToolName_label;
        private System.Windows.Forms.Label ToolPosition_label;
        private System.Windows.Forms.Label ToolPositionValue_label;
        private System.Windows.Forms.Label ToolNameValue_label;
        private System.Windows.Forms.Label ToolMaterial_label;
        private System.Windows.Forms.Label ToolMaterialValue_label;
        private System.Windows.Forms.Panel ToolName_Panel;
        private System.Windows.Forms.Panel ToolPosition_Panel;
        private System.Windows.Forms.Panel ToolPositionValue_Panel;
        private System.Windows.Forms.Panel ToolPositionLabel_Panel;
        private System.Windows.Forms.Panel ToolNameValue_Panel;
        private System.Windows.Forms.Panel ToolNameLabel_Panel;
        private System.Windows.Forms.Panel ToolMaterial_Panel;
        private System.Windows.Forms.Panel ToolMaterialValue_Panel;
        private System.Windows.Forms.Panel ToolMaterialLabel_Panel;
        private System.Windows.Forms.NumericUpDown ProgrammedLife_Seconds_numericUpDown;
        private System.Windows.Forms.NumericUpDown ProgrammedLife_Minutes_numericUpDown;
        private System.Windows.Forms.NumericUpDown ProgrammedLife_Hours_numericUpDown;
        private System.Windows.Forms.NumericUpDown WorkTime_Seconds_numericUpDown;
        private System.Windows.Forms.NumericUpDown WorkTime_Minutes_numericUpDown;
        private System.Windows.Forms.NumericUpDown WorkTime_Hours_numericUpDown;
    }
}
