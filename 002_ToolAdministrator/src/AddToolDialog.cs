/*
 * Lists the tools from a tool archive file that are not yet on the caller's tool table, and copies
 * the ones the user picks into that table. The full constructor stores the file, machine and
 * material names, then LoadToolArchive reads the archive through UtilityFunctions.ReadFile and
 * fills the grid. It skips twin tools, tools linked to an earlier listed tool, and tools already
 * placed. Each Add click matches the selected row's ID against the archive and appends that item
 * to _AddedToolList. It then moves the row out of this grid and into the caller's grid, which the
 * caller reads after the dialog closes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ToolAdministrator.Languages;

namespace ToolAdministrator
{
    public partial class AddToolDialog : Form
    {
        private string m_filename = "";
        private ToolInformationList m_toolInformationList = new ToolInformationList();
        private ToolInformationList m_addedToolList = new ToolInformationList();
        private string m_machineName = "";
        private string m_materialName = "";
        /// <summary>
        /// Starts at the archive size, and LoadToolArchive lowers it once for every twin tool,
        /// linked id or already-placed tool it skips.
        /// </summary>
        private int m_numOfElements = 0;
        private bool m_bDialogClosed = false;
        private bool m_bToolAdded = false;
        /// <summary>
        /// Six column indexes into the caller's grid, used in this order: position, name, exchange
        /// order, material, programmed life, work time.
        /// </summary>
        private List<int> m_columnIndexesList;

        /// <summary>
        /// The caller's tool table, which AddButton_Click writes new rows into directly.
        /// </summary>
        private DataGridView m_DataGridViewRef;

        public string _Filename
        {
            get { return m_filename; }
            set { m_filename = value; }
        }

        public string _MachineName
        {
            get { return m_machineName; }
            set { m_machineName = value; }
        }

        public string _MaterialName
        {
            get { return m_materialName; }
            set { m_materialName = value; }
        }

        public ToolInformationList _ToolList
        {
            get { return m_toolInformationList; }
            set { m_toolInformationList = value; }
        }

        public ToolInformationList _AddedToolList
        {
            get { return m_addedToolList; }
            set { m_addedToolList = value; }
        }

        public bool _WasAddedTool
        {
            get { return m_bToolAdded; }
            set { m_bToolAdded = value; }
        }

        public bool _isDialogClosed
        {
            get { return m_bDialogClosed; }
            set { m_bDialogClosed = value; }
        }

        public DataGridView _DataGridViewReference
        {
            get { return m_DataGridViewRef; }
            set { m_DataGridViewRef = value; }
        }

        public List<int> _columnIndexesList
        {
            get { return m_columnIndexesList; }
            set { m_columnIndexesList = value; }
        }

        /// <summary>
        /// Only the localized texts are set; no archive is loaded, so the grid stays empty.
        /// </summary>
        public AddToolDialog()
        {
            InitializeComponent();
            InitializeGUIStrings();
        }

        public AddToolDialog(string tool_filename, string machineName, string materialName, ToolInformationList alreadySettedToolList,
                                ref DataGridView DataGridViewRef, List<int> columnIndexes)
        {
            // InitializeComponent must run first, because InitializeGUIStrings writes into the
            // columns and button it creates.
            InitializeComponent();
            InitializeGUIStrings();

            // These fields must be set before LoadToolArchive, because ReadFile reads the file,
            // machine and material names from them. The load result is discarded, so a failed read
            // just leaves the grid empty.
            _Filename = tool_filename;
            _MachineName = machineName;
            _MaterialName = materialName;
            _DataGridViewReference = DataGridViewRef;
            _columnIndexesList = columnIndexes;
            LoadToolArchive(alreadySettedToolList);
        }

        private void InitializeGUIStrings()
        {
            AddTool_ToolNameColumn.HeaderText = StringTables.MainDialog_ToolTable_NameHeaderText;
            AddTool_ToolMaterialColumn.HeaderText = StringTables.MainDialog_ToolTable_MaterialHeaderText;
            this.Text = StringTables.AddToolDialog_Title;
            AddButton.Text = StringTables.AddToolDialog_AddButtonText;
        }

        private bool LoadToolArchive(ToolInformationList alreadySettedToolList)
        {
             // The file name, tool list and machine name are passed by reference, so ReadFile may
             // replace them; the material name is passed by value.
             if (UtilityFunctions.ReadFile(ref m_filename, ref m_toolInformationList, ref m_machineName, m_materialName))
             {
                 List<long> sameIdsList = new List<long>();
                 m_numOfElements = _ToolList.Count;
                 foreach (ToolInformationItem it in _ToolList)
                 {
                     if ( it.Position == 16 ) //is twin tool
                     {
                         m_numOfElements--;
                         continue;
                     }
                     // sameIdsList holds ids to hide. For example, if tool 5 lists same-tool ids 7
                     // and 9, both are added here, and tools 7 and 9 are skipped when the loop
                     // reaches them after tool 5.
                     if ( !sameIdsList.Contains(it.ID) )
                     {
                         if (it.GetSameToolIDCount() > 0)
                         {
                             foreach (Int64 o in it.GetSameToolID())
                             {
                                 sameIdsList.Add(o);
                                 m_numOfElements--;
                             }
                         }
                         if (alreadySettedToolList.SearchToolByID(it.ID) != -1) //l'utensile è già stato aggiunto sulla tdt
                         {
                             sameIdsList.Add(it.ID);
                             m_numOfElements--;
                         }
                         else
                         {
                             // Rows.Add returns the new row's index, and each cell is addressed by
                             // its column's Index, so the column order does not matter.
                             int rowIndex = AddTool_DataGridView.Rows.Add(new DataGridViewRow());
                             AddTool_DataGridView[AddTool_IDColumn.Index, rowIndex].Value = it.ID;
                             AddTool_DataGridView[AddTool_ToolNameColumn.Index, rowIndex].Value = it.Name;
                             AddTool_DataGridView[AddTool_ToolMaterialColumn.Index, rowIndex].Value = it.Material;
                         }
                     }
                 }
                 return true;
             }
             return false;
        }

        private void AddButton_Click(object sender, EventArgs e)
        {
            if (AddTool_DataGridView.SelectedRows.Count == 0)
            {
                MessageBox.Show(StringTables.ToolSelectionMessage_AtLeastOneTool, StringTables.ToolAdministrator_Title);
                // Resetting DialogResult to None keeps the modal dialog open after the message.
                this.DialogResult = DialogResult.None;
                return;
            }

            // The caller's table holds at most 16 tools. MultiSelect is off, so each click adds
            // one row and the count can reach 16 but not go past it.
            if (_DataGridViewReference.Rows.Count == 16)
            {
                MessageBox.Show(StringTables.ToolTableMessage_CantAddMoreThan16Tools, StringTables.ToolAdministrator_Title);
                this.DialogResult = DialogResult.None;
                return;
            }

            foreach (DataGridViewRow row in AddTool_DataGridView.SelectedRows)
            {
                ToolInformationItem item = new ToolInformationItem();
                Int64 id = Convert.ToInt64(row.Cells[AddTool_IDColumn.Index].Value);
                // A linear search of the archive; the first item with a matching ID is used.
                for (int i = 0; i < _ToolList.Count; i++)
                {
                    if (id == _ToolList.At(i).ID)
                    {
                        _AddedToolList.Add(_ToolList.At(i), false);
                        try
                        {
                            // The row leaves this grid so it cannot be picked twice. An empty row
                            // is then appended to the caller's grid and filled below.
                            AddTool_DataGridView.Rows.RemoveAt(row.Index);
                            _DataGridViewReference.Rows.Add();


                             // GetLastRow with DataGridViewElementStates.None returns the last row
                             // whatever its state, which here is the row just appended.
                             _DataGridViewReference[_columnIndexesList[0], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = _ToolList.At(i).Position;
                             _DataGridViewReference[_columnIndexesList[1], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = _ToolList.At(i).Name;
                             // A tool added here always starts with the first exchange order text
                             // from the string table.
                             _DataGridViewReference[_columnIndexesList[2], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = StringTables.ToolTable_ExchangeOrder_First;
                             _DataGridViewReference[_columnIndexesList[3], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = _ToolList.At(i).Material;
                             _DataGridViewReference[_columnIndexesList[4], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = _ToolList.At(i).ProgrammedLife.ToString();
                             _DataGridViewReference[_columnIndexesList[5], _DataGridViewReference.Rows.GetLastRow(DataGridViewElementStates.None)].Value = _ToolList.At(i).WorkTime;

                            break;
                        }
                        catch
                        {
                            break;
                        }
                    }
                }
            }
            // Focus goes back to the list so the next tool can be picked straight away.
            AddTool_DataGridView.Select();
        }

        private void AddToolDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            // The caller always reads OK, whether the dialog was closed with a button or from the
            // title bar.
            this.DialogResult = DialogResult.OK;
        }

    }
}
