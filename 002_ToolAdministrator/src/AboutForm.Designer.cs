namespace ToolAdministrator
{
    partial class AboutForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
            this.BelbeVia_Label = new System.Windows.Forms.Label();
            this.Version_Label = new System.Windows.Forms.Label();
            this.BelbeViaWebSite_Label = new System.Windows.Forms.LinkLabel();
            this.aboutPanel = new System.Windows.Forms.Panel();
            this.okButton = new System.Windows.Forms.Button();
            this.buildDatePanel = new System.Windows.Forms.Panel();
            this.webSite_Panel = new System.Windows.Forms.Panel();
            this.authorPanel = new System.Windows.Forms.Panel();
            this.aboutPanel.SuspendLayout();
            this.buildDatePanel.SuspendLayout();
            this.webSite_Panel.SuspendLayout();
            this.authorPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // BelbeVia_Label
            // 
            this.BelbeVia_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.BelbeVia_Label.AutoSize = true;
            this.BelbeVia_Label.Location = new System.Drawing.Point(63, 16);
            this.BelbeVia_Label.Margin = new System.Windows.Forms.Padding(4, 20, 4, 4);
            this.BelbeVia_Label.Name = "BelbeVia_Label";
            this.BelbeVia_Label.Size = new System.Drawing.Size(96, 17);
            this.BelbeVia_Label.TabIndex = 0;
            this.BelbeVia_Label.Text = "BelbeVia srl";
            // 
            // Version_Label
            // 
            this.Version_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Version_Label.AutoSize = true;
            this.Version_Label.Location = new System.Drawing.Point(52, 13);
            this.Version_Label.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Version_Label.Name = "Version_Label";
            this.Version_Label.Size = new System.Drawing.Size(107, 17);
            this.Version_Label.TabIndex = 2;
            this.Version_Label.Text = "January 1 2017";
            // 
            // BelbeViaWebSite_Label
            // 
            this.BelbeViaWebSite_Label.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.BelbeViaWebSite_Label.AutoSize = true;
            this.BelbeViaWebSite_Label.Location = new System.Drawing.Point(43, 14);
            this.BelbeViaWebSite_Label.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.BelbeViaWebSite_Label.Name = "BelbeViaWebSite_Label";
            this.BelbeViaWebSite_Label.Size = new System.Drawing.Size(134, 17);
            this.BelbeViaWebSite_Label.TabIndex = 1;
            this.BelbeViaWebSite_Label.TabStop = true;
            this.BelbeViaWebSite_Label.Text = "www.belbevia.com";
            this.BelbeViaWebSite_Label.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.BelbeViaWebSite_Label_LinkClicked);
            // 
            // aboutPanel
            // 
            this.aboutPanel.Controls.Add(this.okButton);
            this.aboutPanel.Controls.Add(this.buildDatePanel);
            this.aboutPanel.Controls.Add(this.webSite_Panel);
            this.aboutPanel.Controls.Add(this.authorPanel);
            this.aboutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.aboutPanel.Location = new System.Drawing.Point(0, 0);
            this.aboutPanel.Name = "aboutPanel";
            this.aboutPanel.Size = new System.Drawing.Size(216, 176);
            this.aboutPanel.TabIndex = 3;
            // 
            // okButton
            // 
            this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.okButton.Location = new System.Drawing.Point(66, 141);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(89, 23);
            this.okButton.TabIndex = 6;
            this.okButton.Text = "OK";
            this.okButton.UseVisualStyleBackColor = true;
            // 
            // buildDatePanel
            // 
            this.buildDatePanel.Controls.Add(this.Version_Label);
            this.buildDatePanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.buildDatePanel.Location = new System.Drawing.Point(0, 89);
            this.buildDatePanel.Name = "buildDatePanel";
            this.buildDatePanel.Size = new System.Drawing.Size(216, 42);
            this.buildDatePanel.TabIndex = 5;
            // 
            // webSite_Panel
            // 
            this.webSite_Panel.Controls.Add(this.BelbeViaWebSite_Label);
            this.webSite_Panel.Dock = System.Windows.Forms.DockStyle.Top;
            this.webSite_Panel.Location = new System.Drawing.Point(0, 40);
            this.webSite_Panel.Name = "webSite_Panel";
            this.webSite_Panel.Size = new System.Drawing.Size(216, 49);
            this.webSite_Panel.TabIndex = 4;
            // 
            // authorPanel
            // 
            this.authorPanel.Controls.Add(this.BelbeVia_Label);
            this.authorPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.authorPanel.Location = new System.Drawing.Point(0, 0);
            this.authorPanel.Name = "authorPanel";
            this.authorPanel.Size = new System.Drawing.Size(216, 40);
            this.authorPanel.TabIndex = 3;
            // 
            // AboutForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(216, 176);
            this.Controls.Add(this.aboutPanel);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.Name = "AboutForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "About";
            this.TopMost = true;
            this.aboutPanel.ResumeLayout(false);
            this.buildDatePanel.ResumeLayout(false);
            this.buildDatePanel.PerformLayout();
            this.webSite_Panel.ResumeLayout(false);
            this.webSite_Panel.PerformLayout();
            this.authorPanel.ResumeLayout(false);
            this.authorPanel.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion

        private System.Windows.Forms.Label BelbeVia_Label;
        private System.Windows.Forms.Label Version_Label;
        private System.Windows.Forms.LinkLabel BelbeViaWebSite_Label;
        private System.Windows.Forms.Panel aboutPanel;
        private System.Windows.Forms.Panel authorPanel;
        private System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Panel buildDatePanel;
        private System.Windows.Forms.Panel webSite_Panel;
    }
}
