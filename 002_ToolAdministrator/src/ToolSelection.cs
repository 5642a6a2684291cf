/*
 * Lets the user pick up to 15 tools from a tool archive in a modal grid of check boxes. The caller
 * sets the file, machine and material names, then calls LoadToolArchive, which reads the archive
 * through UtilityFunctions.ReadFile and adds one row per shown tool, and then shows the form. On
 * Load, every row is checked when there are at most 15 rows; otherwise none is. CellValueChanged
 * keeps m_numOfSelectedItems in step with the checks and refuses a sixteenth. OK gathers the
 * checked rows' tools by their hidden ID into m_SelectedToolList, which GetSelectedTools appends
 * to the caller's list.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
    public class ToolSelection : Form
    {
        /// <summary>
        /// Holds every item read from the archive, including items with no row; OKButton_Click
        /// looks up checked IDs here.
        /// </summary>
        private ToolInformationList m_ToolList = new ToolInformationList();
        /// <summary>
        /// Filled only by OKButton_Click and read only by GetSelectedTools.
        /// </summary>
        private ToolInformationList m_SelectedToolList = new ToolInformationList();
        /// <summary>
        /// Set just before a check is undone in code, so the resulting CellValueChanged does not
        /// lower m_numOfSelectedItems a second time.
        /// </summary>
        private bool automaticallyChanged = false;
        /// <summary>
        /// LoadToolArchive sets this to the number of shown items; ToolSelection_Load and each
        /// CellValueChanged overwrite it with the grid's row count.
        /// </summary>
        private int m_numOfElements = 0;
        /// <summary>
        /// Number of checked boxes as counted by CellValueChanged, which refuses to go past 15.
        /// </summary>
        private int m_numOfSelectedItems = 0;

        string m_filename = null;
        string m_machineName;
        string m_materialName;

        private IContainer components = null;
        private Button OKButton;
        private DataGridView ToolSelector_GridView;
        private DataGridViewTextBoxColumn ToolSelection_toolNameColumn;
        private DataGridViewTextBoxColumn ToolSelection_toolIdentifier;
        private DataGridViewTextBoxColumn ToolSelection_toolMaterialColumn;
        private DataGridViewCheckBoxColumn ToolSelection_toolCheckColumn;

        public ToolSelection()
        {
            InitializeComponent();

            InitializeGUIStrings();
        }

        /// <summary>
        /// Runs after InitializeComponent, so the localized texts replace the designer's title and
        /// header text; the hidden ID column keeps its designer header.
        /// </summary>
        private void InitializeGUIStrings()
        {
            // Set the caption bar text of the form.
            this.Text = Languages.StringTables.ToolSelectionStrings_Title;

            // Header Description for tool name
            ToolSelection_toolNameColumn.HeaderText = Languages.StringTables.ToolSelectionTable_NameHeaderText;
            
            // Header Description for tool material
            ToolSelection_toolMaterialColumn.HeaderText = Languages.StringTables.ToolSelectionTable_MaterialHeaderText;

            // Header Description for tool selection checkboxes
            ToolSelection_toolCheckColumn.HeaderText = Languages.StringTables.ToolSelectionTable_SelectedHeaderText; 
        }
        
        public void SetFileName(string inFileName)
        {
            m_filename = inFileName;
        }

        public void SetMachineName(string inMachineName)
        {
            m_machineName = inMachineName;
        }

        public void SetMaterialName(string inMaterialName)
        {
            m_materialName = inMaterialName;
        }


        /// <summary>
        /// Returns false and adds no rows when ReadFile fails. Items at position 16 get no row.
        /// When a shown item lists other IDs through GetSameToolID, those IDs are remembered so the
        /// later items with them get no row of their own. For example, five items, where one sits
        /// at position 16 and the first lists the ID of one later item, give three rows and an
        /// m_numOfElements of 3.
        /// </summary>
        public bool LoadToolArchive()
        {     
            if (UtilityFunctions.ReadFile(ref m_filename, ref m_ToolList, ref m_machineName, m_materialName))
            { 
                List<Int64> ignoredId = new List<Int64>();

                m_numOfElements = m_ToolList.Count;
                // Draw the items contained in the archive.
                foreach (ToolInformationItem item in m_ToolList)
                {
                    // Tools at position 16 are not displayed in the table.
                    if (item.Position != 16)
                    {
                        if (!ignoredId.Contains(item.ID))
                        {
                            if (item.GetSameToolIDCount() > 0)
                            {
                                foreach (Int64 ID in item.GetSameToolID())
                                {
                                    ignoredId.Add(ID);
                                    --m_numOfElements;
                                }
                            }

                            // Add one row in the table for each tool archive item. 
                            ToolSelector_GridView.Rows.Add(new DataGridViewRow());
                            // Tool identifier
                            ToolSelector_GridView.Rows[ToolSelector_GridView.RowCount - 1].Cells[ToolSelection_toolIdentifier.Index].Value = item.ID;
                            // Tool name
                            ToolSelector_GridView.Rows[ToolSelector_GridView.RowCount - 1].Cells[ToolSelection_toolNameColumn.Index].Value = item.Name;
                            // Tool material
                            ToolSelector_GridView.Rows[ToolSelector_GridView.RowCount - 1].Cells[ToolSelection_toolMaterialColumn.Index].Value = item.Material;
                        }
                    }
                    else
                    {
                        --m_numOfElements;
                    }
                }
                return true;
            }

            return false;
        }

        /// <summary>
        /// Appends the tools gathered on OK without clearing toolArchive; before OK it adds
        /// nothing.
        /// </summary>
        public void GetSelectedTools(ref ToolInformationList toolArchive)
        {
            for (int i = 0; i < m_SelectedToolList.Count; ++i)
            {
                    toolArchive.Add(m_SelectedToolList.At(i), false);
            }
        }

        /// <summary>
        /// Setting a check cell in code, as ToolSelection_Load and the KeyDown handler do, also
        /// raises this event. Below 15, each check adds one and each uncheck subtracts one. At 15,
        /// a new check is flipped back, and the event raised by that flip clears the flag, so the
        /// count stays 15; a user uncheck at 15 lowers it to 14.
        /// </summary>
        private void ToolSelector_GridView_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            m_numOfElements = ToolSelector_GridView.Rows.Count;
            // Check the column index
            if (e.ColumnIndex == ToolSelection_toolCheckColumn.Index)
            {
                // Check the row index
                if (e.RowIndex != -1)
                {
                    if (m_numOfSelectedItems == 15)
                    {
                        if ((bool)ToolSelector_GridView[e.ColumnIndex, e.RowIndex].Value == true)
                        {
                            automaticallyChanged = true;
                            MessageBox.Show(Languages.StringTables.ToolSelectionMessage_MaximumTool, Languages.StringTables.WarningMessage, MessageBoxButtons.OK);
                            ToolSelector_GridView[e.ColumnIndex, e.RowIndex].Value = !(bool)ToolSelector_GridView[e.ColumnIndex, e.RowIndex].Value;
                        }
                        else
                        {
                            if (automaticallyChanged == true)
                            {
                                automaticallyChanged = false;
                            }
                            else
                            {
                                --m_numOfSelectedItems;
                            }
                        }

                    }
                    else
                    {
                        if ((bool)ToolSelector_GridView[e.ColumnIndex, e.RowIndex].Value == true)
                        {                            
                            ++m_numOfSelectedItems;
                        }
                        else
                        {
                            --m_numOfSelectedItems;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A check box click stays a pending edit until the cell is left. EndEdit commits it at
        /// once, so CellValueChanged runs and the 15 limit applies immediately; BeginEdit then puts
        /// the current cell back into edit mode.
        /// </summary>
        private void ToolSelector_GridView_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Check the column index
            if (e.ColumnIndex == ToolSelection_toolCheckColumn.Index)
            {
                // Check the row index
                if (e.RowIndex != -1)
                {
                    // Commit the change immediately
                    ToolSelector_GridView.EndEdit();
                }
            }

            // Automatically edit when the mouse is released.
            ToolSelector_GridView.BeginEdit(true);
        }

        /// <summary>
        /// The button's DialogResult closes the form after this handler unless the handler sets it
        /// to None. Each checked row's hidden ID is matched to the first item in m_ToolList with
        /// that ID, and a row whose check cell is still null counts as unchecked.
        /// </summary>
        private void OKButton_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < ToolSelector_GridView.RowCount; i++)
            {
                // Check that the value is not null and the check box is checked.
                if (ToolSelector_GridView.Rows[i].Cells[ToolSelection_toolCheckColumn.Index].Value != null)
                {
                    if ((bool)ToolSelector_GridView.Rows[i].Cells[ToolSelection_toolCheckColumn.Index].Value)
                    {
                        Int64 toolId = Convert.ToInt64(ToolSelector_GridView.Rows[i].Cells[ToolSelection_toolIdentifier.Index].Value);
                        for(int j=0; j < m_ToolList.Count; j++)
                        {
                            if(toolId == m_ToolList.At(j).ID)
                            {
                                m_SelectedToolList.Add(m_ToolList.At(j), false);
                                break;
                            }
                        }
                    }
                }
            }

            // If no item was selected inform to the user.
            if (m_SelectedToolList.Count == 0)
            {
                // None keeps the dialog open, so the user can check a tool and press OK again.
                MessageBox.Show(Languages.StringTables.ToolSelectionMessage_AtLeastOneTool, Languages.StringTables.ToolAdministrator_Title);
                this.DialogResult = DialogResult.None;
            }
        }

        /// <summary>
        /// Runs after LoadToolArchive has added the rows. With at most 15 rows, each row is
        /// checked, and each check raises CellValueChanged, which counts it. With more rows, each
        /// cell is set to false; those changes pass through CellValueChanged and lower the count,
        /// so it is reset to 0 afterwards.
        /// </summary>
        private void ToolSelection_Load(object sender, EventArgs e)
        {
            m_numOfElements = ToolSelector_GridView.Rows.Count;
            if (m_numOfElements <= 15)
            {
                for (int i = 0; i < ToolSelector_GridView.Rows.Count; i++)
                {
                    ToolSelector_GridView.Rows[i].Cells[ToolSelection_toolCheckColumn.Index].Value = true;
                }
            }
            else
            {
                for (int i = 0; i < ToolSelector_GridView.Rows.Count; i++)
                {
                    ToolSelector_GridView.Rows[i].Cells[ToolSelection_toolCheckColumn.Index].Value = false;
                }
                m_numOfSelectedItems = 0;
            }
        }

        /// <summary>
        /// Space or Enter toggles the current row's check in code; the new value goes through
        /// CellValueChanged, so the 15 limit also applies from the keyboard.
        /// </summary>
        private void ToolSelector_GridView_KeyDown(object sender, KeyEventArgs e)
        {
            if ((e.KeyData == System.Windows.Forms.Keys.Space) || (e.KeyData == System.Windows.Forms.Keys.Return))
            {
                e.Handled = true;
                if((bool)ToolSelector_GridView[ToolSelection_toolCheckColumn.Index, ToolSelector_GridView.CurrentRow.Index].Value)
                {
                    ToolSelector_GridView[ToolSelection_toolCheckColumn.Index, ToolSelector_GridView.CurrentRow.Index].Value = false;
                }
                else
                {
                    ToolSelector_GridView[ToolSelection_toolCheckColumn.Index, ToolSelector_GridView.CurrentRow.Index].Value = true;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the grid with the tool ID in a hidden column that OKButton_Click reads, name and
        /// material read-only, and the check column as the only visible editable one. Users cannot
        /// add or delete rows, and InitializeGUIStrings replaces the header texts set here.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle nameCellStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle materialCellStyle = new DataGridViewCellStyle();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ToolSelection));
            this.OKButton = new Button();
            this.ToolSelector_GridView = new DataGridView();
            this.ToolSelection_toolNameColumn = new DataGridViewTextBoxColumn();
            this.ToolSelection_toolIdentifier = new DataGridViewTextBoxColumn();
            this.ToolSelection_toolMaterialColumn = new DataGridViewTextBoxColumn();
            this.ToolSelection_toolCheckColumn = new DataGridViewCheckBoxColumn();
            ((ISupportInitialize)(this.ToolSelector_GridView)).BeginInit();
            this.SuspendLayout();
            // 
            // OKButton
            // 
            this.OKButton.DialogResult = DialogResult.OK;
            this.OKButton.Location = new Point(338, 507);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new Size(75, 23);
            this.OKButton.TabIndex = 2;
            this.OKButton.Text = "OK";
            this.OKButton.UseVisualStyleBackColor = true;
            this.OKButton.Click += new EventHandler(this.OKButton_Click);
            // 
            // ToolSelector_GridView
            // 
            this.ToolSelector_GridView.AllowUserToAddRows = false;
            this.ToolSelector_GridView.AllowUserToDeleteRows = false;
            this.ToolSelector_GridView.AllowUserToResizeColumns = false;
            this.ToolSelector_GridView.AllowUserToResizeRows = false;
            this.ToolSelector_GridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.ToolSelector_GridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.ToolSelector_GridView.BackgroundColor = SystemColors.Window;
            this.ToolSelector_GridView.BorderStyle = BorderStyle.None;
            this.ToolSelector_GridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.ToolSelector_GridView.Columns.AddRange(new DataGridViewColumn[] {
            this.ToolSelection_toolNameColumn,
            this.ToolSelection_toolIdentifier,
            this.ToolSelection_toolMaterialColumn,
            this.ToolSelection_toolCheckColumn});
            this.ToolSelector_GridView.Location = new Point(8, 12);
            this.ToolSelector_GridView.MultiSelect = false;
            this.ToolSelector_GridView.Name = "ToolSelector_GridView";
            this.ToolSelector_GridView.RowHeadersVisible = false;
            this.ToolSelector_GridView.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            this.ToolSelector_GridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.ToolSelector_GridView.Size = new Size(405, 489);
            this.ToolSelector_GridView.TabIndex = 0;
            this.ToolSelector_GridView.CellMouseUp += new DataGridViewCellMouseEventHandler(this.ToolSelector_GridView_CellMouseUp);
            this.ToolSelector_GridView.CellValueChanged += new DataGridViewCellEventHandler(this.ToolSelector_GridView_CellValueChanged);
            this.ToolSelector_GridView.KeyDown += new KeyEventHandler(this.ToolSelector_GridView_KeyDown);
            // 
            // ToolSelection_toolNameColumn
            // 
            this.ToolSelection_toolNameColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            nameCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.ToolSelection_toolNameColumn.DefaultCellStyle = nameCellStyle;
            this.ToolSelection_toolNameColumn.HeaderText = "Name";
            this.ToolSelection_toolNameColumn.Name = "ToolSelection_toolNameColumn";
            this.ToolSelection_toolNameColumn.ReadOnly = true;
            // 
            // ToolSelection_toolIdentifier
            // 
            this.ToolSelection_toolIdentifier.HeaderText = "ID";
            this.ToolSelection_toolIdentifier.Name = "ToolSelection_toolIdentifier";
            this.ToolSelection_toolIdentifier.Visible = false;
            // 
            // ToolSelection_toolMaterialColumn
            // 
            this.ToolSelection_toolMaterialColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            materialCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            this.ToolSelection_toolMaterialColumn.DefaultCellStyle = materialCellStyle;
            this.ToolSelection_toolMaterialColumn.HeaderText = "Material";
            this.ToolSelection_toolMaterialColumn.Name = "ToolSelection_toolMaterialColumn";
            this.ToolSelection_toolMaterialColumn.ReadOnly = true;
            // 
            // ToolSelection_toolCheckColumn
            // 
            this.ToolSelection_toolCheckColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
            this.ToolSelection_toolCheckColumn.HeaderText = "Selected";
            this.ToolSelection_toolCheckColumn.Name = "ToolSelection_toolCheckColumn";
            this.ToolSelection_toolCheckColumn.Width = 55;
            // 
            // ToolSelection
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.BackColor = SystemColors.Window;
            this.ClientSize = new Size(425, 539);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.ToolSelector_GridView);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "ToolSelection";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "ToolSelection";
            this.TopMost = true;
            this.Load += new EventHandler(this.ToolSelection_Load);
            ((ISupportInitialize)(this.ToolSelector_GridView)).EndInit();
            this.ResumeLayout(false);
        }
     }
}
