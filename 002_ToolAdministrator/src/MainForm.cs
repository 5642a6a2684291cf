/*
 * Drives the main tool administration window. It takes a tool file from the command line and reads
 * it directly or, when the file holds more than 16 tools, through a ToolSelection dialog. It then
 * merges in tools reported by the machine controller or, failing that, by the XML configuration
 * for the named machine. The list lives in m_toolArchive and is shown twice: as rows of toolTable
 * read by the same index, and as fifteen WPF round buttons reached through
 * GuiControlWPFList.At(position - 1). Nearly every edit ends in toolTable_CellEndEdit, which
 * rebuilds the archive from the grid, propagates twin values and redraws through ClearUI, setGui,
 * SetLockedValues and RefreshGUI. A timer created on a helper thread polls the controller once a
 * second and marshals status text to the UI thread, while the close paths can prompt, save, stop
 * that timer and release the controller.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using ToolAdministrator.Languages;

namespace ToolAdministrator
{
    public partial class MainForm : Form
    {
        #region EnableAdvanceMode
        /// <summary>
        /// Palette filled by UtilityFunctions.AddColorToList inside SetColorTable. WndProc and
        /// RefreshGUI draw random colours from copies of it, and ReloadOptions maps each old entry
        /// to the new palette entry with the same index, so its order matters.
        /// </summary>
        private List<Color> colorList = new List<Color>();
        /// <summary>
        /// One ToolGUIControlWPF per stocker position, appended by populateToolGuiWPFControlList in
        /// order 1 to 15. That is why code throughout reaches a position's button with At(position
        /// - 1), and why Last() is position 15.
        /// </summary>
        private ToolGUIControlWPFList GuiControlWPFList = new ToolGUIControlWPFList();
        /// <summary>
        /// Twin tools stored for this machine in the XML configuration. Filled by
        /// LoadToolsInfoInConfigurationFile and rebuilt from m_toolArchive through
        /// SetTwinToolArchive just before the configuration is written on close.
        /// </summary>
        public ToolInformationList m_twinToolArchive = new ToolInformationList();
        /// <summary>
        /// Working tool list. Grid row i is read and written as m_toolArchive.At(i), so after an
        /// insertion, removal or swap both the grid and the archive are re-sorted by position to
        /// keep the two in step.
        /// </summary>
        public ToolInformationList m_toolArchive = new ToolInformationList();

        #region DLLcalls
        /// <summary>
        /// WM_SYSCOMMAND is the message Windows sends when a system (window) menu item is chosen;
        /// WndProc matches it together with the custom command id.
        /// </summary>
        private const int WM_SYSCOMMAND = 0x112;
        /// <summary>
        /// Flags for uFlags. MF_STRING adds a text item and MF_SEPARATOR a divider. MF_BYCOMMAND
        /// makes ModifyMenu treat uPosition as a command id rather than a zero-based index.
        /// </summary>
        private const int MF_STRING = 0x0;
        private const int MF_SEPARATOR = 0x800;
        private const int MF_BYCOMMAND = 0x0;

        /// <summary>
        /// With bRevert false, GetSystemMenu returns the window's own modifiable copy of the system
        /// menu, so appended items belong to this form only.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);

        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool AppendMenu(IntPtr hMenu, int uFlags, int uIDNewItem, string lpNewItem);

        /// <summary>
        /// Called with MF_BYCOMMAND and the same id in both uPosition and uIDNewItem, so the
        /// existing item keeps its id and only its text changes between enable and disable.
        /// </summary>
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool ModifyMenu(
     IntPtr hMenu,      // handle to menu
     int uPosition,    // menu item to modify
     int uFlags,         // option
     int uIDNewItem,   // menu item identifier or handle
     string lpNewItem  // menu item content or bitmap handle
     );

        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool InsertMenu(IntPtr hMenu, int uPosition, int uFlags, int uIDNewItem, string lpNewItem);
        #endregion

        /// <summary>
        /// Command id given to the appended system-menu item. Choosing the item arrives in WndProc
        /// as WM_SYSCOMMAND with WParam equal to this value, here 1.
        /// </summary>
        int SYSMENU_ADVANCEDMODE_ID = 1;
        /// <summary>
        /// The menu is extended here rather than in the constructor because GetSystemMenu needs the
        /// native window handle, which exists only once it has been created. The base call runs
        /// first so Handle is valid and normal creation handling is done.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);

            IntPtr hMenu = GetSystemMenu(this.Handle, false);
            AppendMenu(hMenu, MF_SEPARATOR, 0, string.Empty);
            // The item starts with the "enable" text; WndProc swaps it for the "disable" text and
            // back each time it is chosen.
            AppendMenu(hMenu, MF_STRING, SYSMENU_ADVANCEDMODE_ID,
                       StringTables.MainDialog_EnableAdvancedMode
                      );
        }

        protected override void WndProc(ref Message m)
        {
            // The base procedure runs first, so every message, including the standard system
            // commands, keeps its normal handling; the advanced-mode toggle below only adds to it.
            base.WndProc(ref m);
            if (m.Msg == WM_SYSCOMMAND && (int)m.WParam == SYSMENU_ADVANCEDMODE_ID)
            {
                // The palette copy and alreadyUsed serve the random colour picks below.
                // alreadyUsed collects every distinct non-white colour currently shown in the Tool
                // Type column, so a new pick does not repeat a colour that already marks a tool
                // group.
                List<Color> colorList_Copy = new List<Color>(colorList);
                List<Color> alreadyUsed = new List<Color>();
                List<int> tableIndexArray = new List<int>();
                

                IntPtr hMenu = GetSystemMenu(this.Handle, false);
                // UtilityFunctions.IsAdvancedModeEnabled is the shared switch read by the
                // cell-edit, button-click and RefreshGUI code. Toggling it here changes which
                // cells may be edited and whether locked buttons react to clicks.
                if (UtilityFunctions.IsAdvancedModeEnabled == false)
                {
                    UtilityFunctions.IsAdvancedModeEnabled = true;
                    MessageBox.Show(StringTables.MainDialog_AdvanceModeWarningMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    // While the mode is on, the title becomes "<tool administrator title> -
                    // <advanced mode text>" and the system-menu item is relabelled to offer
                    // disabling.
                    Text = string.Format("{0} - {1}", StringTables.ToolAdministrator_Title, StringTables.MainDialog_AdvancedMode);
                    ModifyMenu(hMenu, SYSMENU_ADVANCEDMODE_ID, MF_BYCOMMAND, SYSMENU_ADVANCEDMODE_ID,
                     StringTables.MainDialog_DisableAdvancedMode
                     );
                    #region AdvanceModeEnable
                    // Colours the locked positions. A locked position with no tool turns white. A
                    // lone primary tool with no twins gets a random unused colour, which is also
                    // copied to its Tool Type cell. alreadyUsed is re-collected from the grid for
                    // each button, so a colour written into the grid for one button counts as used
                    // for the next one, and two lone primaries do not share a colour.
                    foreach (ToolGUIControlWPF item in GuiControlWPFList)
                    {
                        foreach (DataGridViewRow row in toolTable.Rows)
                        {
                            // White marks an uncoloured row and is not collected. List<Color>.Find
                            // returns default(Color), which is Color.Empty, when nothing matches,
                            // so comparing the result with Color.Empty means "not yet in the
                            // list".
                            if (row.Cells[toolType_column.Index].Style.BackColor != Color.White)
                            {
                                if (alreadyUsed.Find
                                    (
                                    delegate (Color x) { return (x == row.Cells[toolType_column.Index].Style.BackColor); }
                                    )
                                    == Color.Empty
                                   )
                                    alreadyUsed.Add(row.Cells[toolType_column.Index].Style.BackColor);
                            }

                        }
                        // Only locked buttons change here; unlocked ones keep the colours already
                        // assigned by SetColorTable or RefreshGUI.
                        if (item.IsLocked)
                        {
                            // A button's ID equals its position (1 to 15), so it doubles as the
                            // position to look up in the archive.
                            ToolInformationItem toolInformationByGivenPosition =
                                       m_toolArchive.GetToolInformationByGivenPosition(item.RoundButtonWPF.ID);

                            if (toolInformationByGivenPosition == null)
                            {
                                item.ButtonColor = Color.White;
                            }
                            else
                            {
                                if (toolInformationByGivenPosition != null && toolInformationByGivenPosition.isPrimary)
                                {
                                    if (m_toolArchive.isTwin(toolInformationByGivenPosition) == false)
                                    {

                                        Color randomColor = Color.White;

                                        int index = -1;
                                        // Draws random indexes until the colour is absent from
                                        // alreadyUsed. The loop therefore ends only while
                                        // colorList_Copy holds at least one colour not already
                                        // shown in the grid.
                                        do
                                        {
                                            index = new Random().Next(colorList_Copy.Count);
                                            randomColor = colorList_Copy[index];
                                        } while (alreadyUsed.Find(delegate (Color x) { return (x == randomColor); }) != Color.Empty);

                                        item.ButtonColor = randomColor;
                                        // SearchToolByPosition gives an archive index, which is
                                        // used directly as the grid row index because the two
                                        // lists share their order. A result of -1 means there is
                                        // no archive entry, and the grid is left alone.
                                        int row = m_toolArchive.SearchToolByPosition(item.RoundButtonWPF.ID);
                                        if (row != -1)
                                        {
                                            toolTable[toolType_column.Index, row].Style.BackColor = randomColor;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    #endregion
                }
                else
                {
                    // Disabling restores the plain title and the "enable" menu text. It then
                    // paints lone primaries and empty locked positions gray again with white Tool
                    // Type cells, the normal-mode look that RefreshGUI also produces.
                    UtilityFunctions.IsAdvancedModeEnabled = false;
                    Text = StringTables.ToolAdministrator_Title;
                    ModifyMenu(hMenu, SYSMENU_ADVANCEDMODE_ID, MF_BYCOMMAND, SYSMENU_ADVANCEDMODE_ID,
                                                       StringTables.MainDialog_EnableAdvancedMode
                                                      );
                    #region DisableAdvancedMode
                    foreach (ToolGUIControlWPF item in GuiControlWPFList)
                    {
                        foreach (DataGridViewRow row in toolTable.Rows)
                        {
                            if (row.Cells[toolType_column.Index].Style.BackColor != Color.White)
                            {
                                if (alreadyUsed.Find
                                    (
                                    delegate (Color x) { return (x == row.Cells[toolType_column.Index].Style.BackColor); }
                                    )
                                    == Color.Empty
                                   )
                                    alreadyUsed.Add(row.Cells[toolType_column.Index].Style.BackColor);
                            }

                        }
                        if (item.IsLocked)
                        {
                            ToolInformationItem toolInformationByGivenPosition =
                                    m_toolArchive.GetToolInformationByGivenPosition(item.RoundButtonWPF.ID);
                            // && binds tighter than ||, so the test reads: no tool at this
                            // position, or a primary tool without twins. Twin groups keep their
                            // shared colour in both modes.
                            if (toolInformationByGivenPosition == null ||
                               toolInformationByGivenPosition.isPrimary && m_toolArchive.isTwin(toolInformationByGivenPosition) == false)
                            {
                                item.ButtonColor = Color.Gray;
                                int row = m_toolArchive.SearchToolByPosition(item.RoundButtonWPF.ID);
                                if (row != -1)
                                {
                                    toolTable[toolType_column.Index, row].Style.BackColor = Color.White;
                                }
                            }
                        }
                    }
                    #endregion
                }
                // Refresh repaints the form and DoEvents pumps pending messages, so the recoloured
                // WPF buttons and grid cells show before the handler returns.
                Refresh();
                Application.DoEvents();
            }
        }
        #endregion

        /// <summary>
        /// Path of the tool file named on the command line or chosen in openFileMenu_Click.
        /// InitializeToolTip rereads it and SaveFile writes it. A ".tmp" path also makes
        /// InitializeToolTip read Tools.arl from the same folder.
        /// </summary>
        public string m_sfileName;
        /// <summary>
        /// Set by edits, additions and removals, and cleared after a machine update. While it is
        /// true and the machine is reachable, the close paths ask whether to update or save first.
        /// </summary>
        public bool m_bNeedToSave = false;
        /// <summary>
        /// Taken from the /MachineName= argument. It keys the per-machine tool and twin lists read
        /// from and written to the XML configuration, and is handed to the controller for the
        /// status panel.
        /// </summary>
        public string m_sMachineName;
        /// <summary>
        /// Starts as the unknown material and is replaced by any command-line argument that
        /// UtilityFunctions recognises as material initials. It is passed to ReadFile and
        /// ToolSelection as the default material.
        /// </summary>
        public string m_sMaterialName;
        /// <summary>
        /// Status code written by the timer handler through GetMachineStatusString. Int32.MaxValue
        /// stands for an unreadable status. Together with the controller's OFFLINE and ERROR codes,
        /// it disables Update machine and suppresses the close prompts.
        /// </summary>
        private int m_iMachineStatus = 0;
        /// <summary>
        /// Operation status code, written by the timer in the same way as m_iMachineStatus.
        /// </summary>
        private int m_iOperationStatus = 0;
        /// <summary>
        /// Set after a machine update or an options change. CloseDialog and MainForm_FormClosing
        /// write the XML configuration only when it is true.
        /// </summary>
        private bool m_needToSaveXml = false;
        /// <summary>
        /// State of the two-click "move tool" gesture on the round buttons. Almost every click
        /// handler reads it, so a click elsewhere ends the gesture.
        /// </summary>
        public selectionPosition m_selPosStruct = new selectionPosition();
        /// <summary>
        /// Created by SetTimer on MachineStatusThread and null until then, which is why each
        /// shutdown path tests it before stopping it.
        /// </summary>
        private static System.Timers.Timer MachineStatusTimer;
        /// <summary>
        /// Runs SetTimer only. That method returns as soon as the timer is created; after that,
        /// Elapsed fires on thread-pool threads, not on this thread.
        /// </summary>
        private System.Threading.Thread MachineStatusThread;
        /// <summary>
        /// Keeps timer ticks from overlapping; see MachineStatusTimerTickEvent.
        /// </summary>
        private static Mutex MachineStatusMutex = new Mutex();

        /// <summary>
        /// A struct, so m_selPosStruct is changed in place through the field. Copying it into a
        /// local and setting properties on the copy would leave the form's state untouched.
        /// </summary>
        public struct selectionPosition
        {
            private bool m_bSelectionPos;
            private int m_selectedRowIndex;
            private int m_iStartPositionIndex;

            /// <summary>
            /// True between the second click on an already-selected position and the click on the
            /// target position.
            /// </summary>
            public bool isInSelectionMode
            {
                get { return m_bSelectionPos; }
                set { m_bSelectionPos = value; }
            }
            /// <summary>
            /// Receives the ID (position 1 to 15) of the button clicked as the target, not a row
            /// index.
            /// </summary>
            public int SelectedRowIndex
            {
                get { return m_selectedRowIndex; }
                set { m_selectedRowIndex = value; }
            }
            /// <summary>
            /// Despite its name, holds the grid row index of the tool being moved. It is set on
            /// entering selection mode and names the row whose position cell gets overwritten.
            /// </summary>
            public int StartPosition
            {
                get { return m_iStartPositionIndex; }
                set { m_iStartPositionIndex = value; }
            }
        }

        /// <summary>
        /// Only builds the designer controls; files, controller and buttons are set up in
        /// MainForm_Load.
        /// </summary>
        public MainForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Load sequence: parse the arguments, read the tool file, build the WPF buttons and
        /// tooltips, connect to the controller and start the status timer. Then merge tools from
        /// the machine or the configuration file, add remembered twins, and fill and colour the
        /// grid. Any exception stops the timer, releases the controller and closes the application.
        /// </summary>
        private void MainForm_Load(object sender, EventArgs e)       ///.- Load 
        {

            try
            {
                // Kept hidden until everything is filled in, so a half-built table is never shown;
                // it is made visible again at the end of this block.
                Visible = false;

                #region primary initialization

                // GetCommandLineArgs includes the executable path as its first entry. Each
                // argument is tested against all three patterns independently, and a later match
                // overwrites an earlier one.
                string[] args = Environment.GetCommandLineArgs();
                bool isFileNameParameter = false;
                m_sMachineName = "";
                m_sMaterialName = StringTables.MaterialName_Unknown;
                foreach (string arg in args)
                {
                    string aliasName = UtilityFunctions.GetMaterialAliasNameFromInitials(arg);
                    if (aliasName != UtilityFunctions.aliasFunction.Unknown)
                    {
                        m_sMaterialName = aliasName;
                    }
                    // Case-insensitive search. The value is everything after the first '=', so
                    // "/MachineName=Mill2" gives "Mill2". The name is also stored on the
                    // controller, where the timer reads it back for the machine-name label.
                    if (arg.IndexOf("/MachineName=", StringComparison.OrdinalIgnoreCase) > -1)
                    {
                        int index = arg.IndexOf("=", StringComparison.OrdinalIgnoreCase);
                        m_sMachineName = arg.Substring(index + 1);
                        UtilityFunctions.m_machineController._machineName = m_sMachineName;

                    }
                    // IndexOf greater than 0 requires the extension text somewhere after the first
                    // character. The last argument containing ".tmp", ".xml" or ".arl" becomes the
                    // file name.
                    if (arg.IndexOf(".tmp") > 0 || arg.IndexOf(".xml") > 0 || arg.IndexOf(".arl") > 0)
                    {
                        isFileNameParameter = true;

                        m_sfileName = arg;
                    }
                }

                // Without a file argument, the user is told and CloseDialog is called with the XML
                // save flag as it stands, which is false at this point.
                if (isFileNameParameter == false)
                {
                    MessageBox.Show(StringTables.WrongCommandLineArgument_FileNameParameterError);
                    CloseDialog(m_needToSaveXml);
                }



                m_bNeedToSave = false;
                m_needToSaveXml = false;
                m_selPosStruct.isInSelectionMode = false;


                // More than 16 tools will not fit the table, so the ToolSelection dialog lets the
                // user pick, and cancelling it closes the application. Otherwise the file is read
                // directly, and a failed read also closes after an error message.
                ToolSelection sel = new ToolSelection();
                if (UtilityFunctions.numberOfToolsInFile(m_sfileName) > 16)
                {
                    sel.SetFileName(m_sfileName);
                    sel.SetMachineName(m_sMachineName);
                    sel.SetMaterialName(m_sMaterialName);
                    sel.LoadToolArchive();
                    if (sel.ShowDialog() == DialogResult.OK)
                    {
                        sel.GetSelectedTools(ref m_toolArchive);
                    }
                    else
                    {
                        CloseDialog(m_needToSaveXml);
                    }
                }
                else
                {
                    if (UtilityFunctions.ReadFile(ref m_sfileName, ref m_toolArchive, ref m_sMachineName, m_sMaterialName) == false)
                    {
                        MessageBox.Show(StringTables.FileMessage_ErrorOnRead, StringTables.ErrorString);
                        CloseDialog(m_needToSaveXml);
                    }

                }

                // The buttons must exist before InitializeToolTip and the later tooltip and lock
                // code run, because those index GuiControlWPFList by position.
                populateToolGuiWPFControlList(ref GuiControlWPFList);
                InitializeToolTip();
                InitializeDataGridViewContextMenu();


                // Both the grid and the archive are put in ascending position order and any row
                // selection is cleared, keeping row i and archive entry i on the same tool.
                toolTable.Sort(toolPosition_column, System.ComponentModel.ListSortDirection.Ascending);
                m_toolArchive.Sort((int)ToolInformationList.SortEnum.SORT_BY_POSITION, true);
                foreach (DataGridViewRow row in toolTable.Rows)
                {
                    row.Selected = false;
                }


                // The controller is loaded and created before the timer starts, since every tick
                // calls into UtilityFunctions.m_machineController.
                CreateMachineController();

                MachineStatusThread = new Thread(new ThreadStart(SetTimer));
                MachineStatusThread.Start();




                // Whether the configuration file was read decides both the fallback merge below
                // and whether the saved column visibility is applied.
                bool configFileExists = UtilityFunctions.ReadConfigurationFile(UtilityFunctions.m_xmlDataManagerFileName);

                #region See if there are new tools in machine
                // Tools reported by the machine take precedence. The configuration file is merged
                // only when LoadToolsInfoInMachine reports no tool in the machine, which includes
                // the offline case.
                if (LoadToolsInfoInMachine() == false)
                {
                    if (configFileExists == true)
                        LoadToolsInfoInConfigurationFile(UtilityFunctions.m_xmlDataManagerFileName);
                }
                #endregion

                #region Configuration
                // Restores the Name and Diameter column visibility and mirrors it into both the
                // Tools menu items and the header context menu, keeping the three in agreement.
                if (configFileExists == true)
                {
                    toolName_column.Visible = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible;
                    nameToolStripMenuItem.Checked = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible;
                    nameContextMenuToolStripMenuItem.Checked = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible;

                    toolDiameter_column.Visible = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible;
                    diameterToolStripMenuItem.Checked = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible;
                    diameterContextMenuToolStripMenuItem.Checked = UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible;

                }
                #endregion
                #region Control twin tool appear in the list
                // Handles the twins remembered for this machine. A twin already recognised by the
                // archive is added to it when its ID is missing, and is kept off the tooltips. Any
                // other remembered tool is added to the tooltip list of its position's button,
                // which also locks that button. Position 16 is skipped because no button exists
                // for it.
                ToolInformationList aux_ToolArchive = new ToolInformationList();
                UtilityFunctions.m_DataManager.GetMachineToolArchiveList(out MachineToolArchiveList _MachineToolArchiveList);
                aux_ToolArchive = _MachineToolArchiveList.GetTwinToolListFromMachineName(m_sMachineName);

                for (int auxindex = 0; auxindex < aux_ToolArchive.Count; auxindex++)
                {
                    ToolInformationItem ptr = aux_ToolArchive.At(auxindex);
                    if (ptr.Position != 16)
                    {
                        bool addToGUI = true;
                        if (m_toolArchive.isTwin(ptr) == true)
                        {
                            if (m_toolArchive.SearchToolByID(ptr.ID) == -1)
                            {
                                ToolInformationItem Primaryptr = m_toolArchive.GetPrimaryToolFromTwin(ptr);

                                List<int> tool_paired_Index = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(Primaryptr);

                                m_toolArchive.Add(ptr, false);

                            }
                            addToGUI = false;
                        }

                        // GuiControlWPFList.At(ptr.Position - 1) requires a position from 1 to 15;
                        // position 16 was excluded above.
                        if (addToGUI)
                            AddDataToToolTip(ptr, GuiControlWPFList.At(ptr.Position - 1));
                    }
                }

                #endregion
                #region Control twin tool with different diameter
                UtilityFunctions.RemoveDuplicatedTool(ref m_toolArchive);
                #endregion


                // Order matters. Strings come first; then initToolListView creates, fills and
                // colours the rows. Only after that can SetWorkLabelColor colour the work cells,
                // since it walks toolTable.RowCount.
                InitializeGUIStrings();
                initToolListView();
                SetWorkLabelColor();

                // setGui may have appended the position-16 cleaning tool to the archive, so the
                // archive is sorted again to line up with the sorted grid.
                m_toolArchive.Sort((int)ToolInformationList.SortEnum.SORT_BY_POSITION, true);

                // Enabled here; the next timer tick disables it again while the machine is
                // offline, in error or unreadable.
                UpdateMachine_Button.Enabled = true;
                this.Visible = true;
                #endregion
            }
            catch (Exception)
            {
                // A failure during loading shuts down in the same order as the close paths: stop
                // the timer, end the helper thread, release the controller, then call CloseDialog,
                // which exits the application.
                if (MachineStatusTimer != null && MachineStatusThread != null)
                {
                    MachineStatusTimer.Stop();
                    MachineStatusTimer.Enabled = false;
                    MachineStatusThread.Abort();
                    do
                    { } while (MachineStatusThread.IsAlive == true);
                }

                UtilityFunctions.m_machineController.DeleteController();
                UtilityFunctions.m_machineController.FreeDefault();
                CloseDialog(m_needToSaveXml);
            }
        }

        /// <summary>
        /// Every column header gets the same context menu, so right-clicking any header offers the
        /// Name and Diameter visibility toggles.
        /// </summary>
        private void InitializeDataGridViewContextMenu()
        {
            foreach (DataGridViewColumn item in toolTable.Columns)
            {
                item.HeaderCell.ContextMenuStrip = dataGridView_contextMenuStrip;
            }
        }

        #region UI
        /// <summary>
        /// Replaces the designer texts with localised strings from StringTables. The work column
        /// header follows showPercentage, showing percentage text when it is true and hour/minute
        /// text otherwise, to match how setGui formats the cells.
        /// </summary>
        private void InitializeGUIStrings()
        {
            this.UpdateMachine_Button.Text = StringTables.MainDialog_UpdMachineText;
            this.MachineStatusLabel.Text = StringTables.MainDialogString_MachineStatus;
            this.operationStatusLabel.Text = StringTables.MainDialogString_OperationStatus;
            this.MachineNameLabel.Text = StringTables.MainDialogString_MachineName;
            this.ContinueButton.Text = StringTables.MainDialog_ContinueButtonText;

            //toolTable Columns
            this.toolPosition_column.HeaderText = StringTables.MainDialog_ToolTable_PositionHeaderText;
            this.toolMaterial_column.HeaderText = StringTables.MainDialog_ToolTable_MaterialHeaderText;
            this.toolName_column.HeaderText = StringTables.MainDialog_ToolTable_NameHeaderText;
            this.toolDiameter_column.HeaderText = StringTables.MainDialog_ToolTable_DiameterHeaderText;
            this.toolType_column.HeaderText = StringTables.MainDialog_ToolTable_ToolTypeHeaderText;

            this.buttonPosition_ToolStripMenuItem.Text = StringTables.contextMenu_RemoveToolsText;
            if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
            {
                toolWork_column.HeaderText = StringTables.MainDialog_ToolTable_WorkHeaderText_Percentage;
                toolWork_column.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
            }
            else
            {
                toolWork_column.HeaderText = StringTables.MainDialog_ToolTable_WorkHeaderText_HourMinutes;
                toolWork_column.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;
            }
            this.toolLife_column.HeaderText = StringTables.MainDialog_ToolTable_LifeHeaderText;

            //buttons
            this.duplicateTool_Button.Text = StringTables.MainDialog_DuplicateToolButtonText;
            this.removeTool_Button.Text = StringTables.MainDialog_RemoveToolButtonText;

            //menus
            this.aboutToolStripMenuItem.Text = StringTables.MainDialogString_AboutText;
            this.exitMenu.Text = StringTables.MainDialogString_ExitText;

            this.FileMenu.Text = StringTables.MainDialog_FileMenu;
            this.toolsMenu.Text = StringTables.MainDialog_OptionsMenu;
            this.optionsToolStripMenuItem.Text = StringTables.MainDialog_OptionsMenuToolStrip;
            this.selectColumnToolStripMenuItem.Text = StringTables.MainDialog_SelectColumnToolStrip;
            diameterToolStripMenuItem.Text = StringTables.MainDialog_ToolTable_DiameterHeaderText;
            diameterContextMenuToolStripMenuItem.Text = StringTables.MainDialog_ToolTable_DiameterHeaderText;
            nameToolStripMenuItem.Text = StringTables.MainDialog_ToolTable_NameHeaderText;
            nameContextMenuToolStripMenuItem.Text = StringTables.MainDialog_ToolTable_NameHeaderText;
        }
        #endregion

        #region _RoundButtonElement_
        /// <summary>
        /// Two-click move. A click on a position selects that position's row. A second click on the
        /// same, already-selected position enters selection mode and lights every available button
        /// green. The next button click writes its ID into the start row's position cell and
        /// commits through toolTable_CellEndEdit. Example: select position 3, click it again, then
        /// click 7, and the tool at 3 moves to 7, swapping with any tool already there.
        /// </summary>
        private void _roundButtonElement_MouseClick(object sender, System.Windows.RoutedEventArgs e)
        {


            RoundButtonWPF.RoundButtonWPF rndBtn = (RoundButtonWPF.RoundButtonWPF)sender;
            // Locked positions ignore clicks unless advanced mode is on. rndBtn.ID - 1 is the list
            // index because the buttons are stored in position order.
            if (GuiControlWPFList.At(rndBtn.ID - 1).IsLocked == true && UtilityFunctions.IsAdvancedModeEnabled == false)
                return;
            if (m_selPosStruct.isInSelectionMode == false)
            {
                // A position with no row (an empty slot) yields -1, and outside selection mode the
                // click then does nothing.
                int row = SearchIndexInTable(rndBtn.ID);
                if (-1 == row)      // Error avoiding
                    return;
                // Only the position cell's selection counts, and that is the cell set below, so a
                // second click on the same button is what enters selection mode.
                if (toolTable.Rows[row].Cells[toolPosition_column.Index].Selected == true)
                {
                    m_selPosStruct.isInSelectionMode = true;
                    m_selPosStruct.StartPosition = row;
                    // Each button the user may target turns light green and is enabled; locked
                    // buttons stay as they are unless advanced mode is on.
                    foreach (ToolGUIControlWPF GUI_Item in GuiControlWPFList)
                    {
                        if (GUI_Item.IsLocked == false || UtilityFunctions.IsAdvancedModeEnabled == true)
                        {
                            GUI_Item.ButtonColor = Color.LightGreen;
                            GUI_Item.RoundButtonWPF.IsEnabled = true;
                        }
                    }
                    Refresh();

                    return;
                }

                foreach (DataGridViewRow Row in toolTable.Rows)
                {
                    Row.Selected = false;
                }

                toolTable.Rows[row].Cells[toolPosition_column.Index].Selected = true;

            }
            else
            {
                // Selection mode is cleared before calling toolTable_CellEndEdit, because that
                // method returns early while the mode is still set.
                m_selPosStruct.isInSelectionMode = false;
                m_selPosStruct.SelectedRowIndex = rndBtn.ID;
                // Writing the target position into the start row is the same edit a user would
                // type. CellEndEdit then chooses between a swap when the target is occupied and a
                // move when it is free.
                toolTable.Rows[m_selPosStruct.StartPosition].Cells[toolPosition_column.Index].Value = m_selPosStruct.SelectedRowIndex;

                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(toolPosition_column.Index, m_selPosStruct.StartPosition));

            }
        }
        #endregion

        #region ToolBar Methods

        /// <summary>
        /// Loads another tool file. The file is chosen and validated as XML, and a file with more
        /// than 16 tools goes through ToolSelection. RestoreValues empties the archive and grid
        /// before the new list is read; then rows are added, filled by setGui and coloured by
        /// SetColorTable.
        /// </summary>
        private void openFileMenu_Click(object sender, EventArgs e)//.-Open
        {
            string fileName;
            if (UtilityFunctions.OpenFile(out fileName))
            {
                if (UtilityFunctions.ValidateFileXML(fileName))
                {
                    if (UtilityFunctions.numberOfToolsInFile(fileName) > 16)
                    {
                        ToolSelection sel = new ToolSelection();
                        sel.SetFileName(fileName);
                        sel.LoadToolArchive();

                        if (sel.ShowDialog() == DialogResult.OK)
                        {
                            RestoreValues();
                            sel.GetSelectedTools(ref m_toolArchive);
                            m_sfileName = fileName;

                            // Rows.Add(count) creates one empty row per archive entry, which
                            // setGui then fills by index.
                            toolTable.Rows.Add(m_toolArchive.Count);
                            setGui();
                            SetColorTable();
                            Refresh();
                            Application.DoEvents();
                        }
                    }
                    else
                    {
                        RestoreValues();

                        if (UtilityFunctions.ReadFile(ref fileName, ref m_toolArchive, ref m_sMachineName, m_sMaterialName) == true)
                        {
                            m_sfileName = fileName;
                            toolTable.Rows.Add(m_toolArchive.Count);
                            setGui();
                            SetColorTable();
                            Refresh();
                            Application.DoEvents();
                        }
                    }

                }
            }
        }

        private void SaveFileMenu_Click(object sender, EventArgs e)//.-Save
        {
            UtilityFunctions.SaveFile(m_sfileName, m_toolArchive, false);
        }

        /// <summary>
        /// Sends the table to the machine, but only while the controller reports READY or FINISH.
        /// Any tool other than position 16 whose material is still unknown stops the update before
        /// anything is sent. Positions without a tool are sent tool number 0. Then each single tool
        /// or twin group is written with its stocker number, inserted-tool record, name and work
        /// times.
        /// </summary>
        private void UpdateMachine_Button_Click(object sender, EventArgs e)//.-UpdateMachine
        {
            if (m_iMachineStatus == UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_READY)
                || m_iMachineStatus == UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_FINISH))
            {
                for (int row = 0; row < m_toolArchive.Count; row++)
                {
                    if (m_toolArchive.At(row).Position != 16)
                    {
                        // Case-insensitive comparison with the unknown material name; one such
                        // tool aborts the whole update with a message.
                        if (string.Compare(m_toolArchive.At(row).Material, StringTables.MaterialName_Unknown, true) == 0)
                        {
                            MessageBox.Show(StringTables.ToolMessage_SetAllMaterialsInTable, StringTables.ToolAdministrator_Title);
                            return;
                        }
                    }
                }

                // One entry per position, indexed by Position - 1. The array has TOOL_STOCK_SIZE -
                // 1 entries, so with a stock size of 16 it covers positions 1 to 15 and leaves out
                // position 16, matching the skip below.
                ToolInformationItem[] Slot_Tool_Array = new ToolInformationItem[UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.TOOL_STOCK_SIZE) - 1];

                for (int row = 0; row < m_toolArchive.Count; row++)
                {
                    if (m_toolArchive.At(row).Position != 16)
                        Slot_Tool_Array[m_toolArchive.At(row).Position - 1] = new ToolInformationItem( m_toolArchive.At(row));
                   
                }

                // Progress starts at 1 and moves towards m_toolArchive.Count - 1 as tools are
                // written.
                MachineDialogInfo_Progress machineUpdateProgressBar = new MachineDialogInfo_Progress();
                machineUpdateProgressBar.Show();
                machineUpdateProgressBar.SetProgressBarRange(m_toolArchive.Count - 1);
                machineUpdateProgressBar.SetProgressBarValue(1);
                machineUpdateProgressBar.Owner = this;
                machineUpdateProgressBar.StartPosition = FormStartPosition.CenterParent;

                #region setMachineInformation
                // Positions whose array entry stayed null get SetInsertedTool(position, 0, 0).
                // These calls are sent before any occupied position is written.
                for (uint index = 0; index < UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.TOOL_STOCK_SIZE) - 1; index++)
                {
                    if (Slot_Tool_Array[index] == null)
                    {
                        UtilityFunctions.m_machineController.SetInsertedTool((index + 1), 0, 0);
                    }
                }



                // currentSlot is the tool number used on the controller, and it advances once per
                // archive index, even for indexes skipped as already written. Example: index 0 is
                // a primary at position 1, index 1 its twin at 2, and index 2 a single tool at 3.
                // Index 0 writes both positions with tool number 1, index 1 is skipped, and index
                // 2 uses tool number 3.
                int ProgressBarValue = 1;
                int currentSlot = 1;
                List<int> ToolUsedIndexList = new List<int>();
                
                for (int index = 0; index < m_toolArchive.Count; index++)       
                {

                    // BinarySearch needs a sorted list, which is why ToolUsedIndexList is
                    // re-sorted after each tool or group is added. Indexes already written as part
                    // of a twin group are skipped.
                    if (ToolUsedIndexList.BinarySearch(index) < 0 && m_toolArchive.At(index).Position != 16)
                    {
                        // One work-time entry per insertion of the same tool; entries beyond the
                        // number of group members are sent as 0.
                        int[] WorkTimeArray = new int[UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE)];

                        if (m_toolArchive.GetNumberOfTwinToolByGivenTool(m_toolArchive.At(index)) != 0)
                        {
                            
                            List<int> twinIndexes = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(m_toolArchive.At(index));

                            for (int twinToolArrayIndex = 0; twinToolArrayIndex < UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE); twinToolArrayIndex++)
                            {
                                if (twinToolArrayIndex < twinIndexes.Count)
                                {
                                    WorkTimeArray[twinToolArrayIndex] = m_toolArchive.At(twinIndexes[twinToolArrayIndex]).WorkTime.TotalSeconds;
                                }
                                else
                                {
                                    WorkTimeArray[twinToolArrayIndex] = 0;
                                }
                            }
                            // Each member of the group gets the primary's position as its stocker
                            // tool number, which ties the twins to their primary on the
                            // controller.
                            int primaryPosition = -1;
                            primaryPosition = m_toolArchive.GetPrimaryToolFromTwin(m_toolArchive.At(index)).Position;

                            for (int twinIndex = 0; twinIndex < twinIndexes.Count; twinIndex++)
                            {
                                ToolUsedIndexList.Add(twinIndexes[twinIndex]);
                                UtilityFunctions.m_machineController.SetStockerToolNumber(Convert.ToUInt32(m_toolArchive.At(twinIndexes[twinIndex]).Position), Convert.ToUInt32(primaryPosition));
                                // Insertion number twinIndex + 1 numbers the group members 1, 2, 3
                                // in twinIndexes order. LoadToolsInfoInMachine reads insertion 1
                                // back as the primary.
                                UtilityFunctions.m_machineController.SetInsertedTool(Convert.ToUInt32(m_toolArchive.At(twinIndexes[twinIndex]).Position), Convert.ToUInt32(currentSlot), Convert.ToUInt32(twinIndex + 1));
                            }

                            // The controller name is "<tool name>-<material initials>", so a tool
                            // named "D6" with initials "X" is sent as "D6-X".
                            // LoadToolsInfoInMachine splits at the last '-' to recover both parts.
                            string tool_material_initial = UtilityFunctions.GetMaterialsInitialsFromAlias(m_toolArchive.At(twinIndexes[0]).Material);
                            string toolName = string.Format("{0}-{1}", m_toolArchive.At(twinIndexes[0]).Name, tool_material_initial);
                            UtilityFunctions.m_machineController.SetToolName(Convert.ToUInt32(currentSlot), toolName);                   ///< same toolname.
                            UtilityFunctions.m_machineController.SetToolWorkTime(Convert.ToUInt32(currentSlot), m_toolArchive.At(twinIndexes[0]).ProgrammedLife.TotalSeconds, WorkTimeArray);
                            machineUpdateProgressBar.SetProgressBarValue(ProgressBarValue = index + twinIndexes.Count);
                        }
                        else
                        {
                            // A tool without twins puts its own work time in the first entry and
                            // zero in the next two. Its stocker number is its own position and its
                            // insertion number is 1.
                            WorkTimeArray[0] = m_toolArchive.At(index).WorkTime.TotalSeconds;
                            WorkTimeArray[1] = 0;
                            WorkTimeArray[2] = 0;

                            ToolUsedIndexList.Add(index);

                            string tool_material_initial = UtilityFunctions.GetMaterialsInitialsFromAlias(m_toolArchive.At(index).Material);
                            string toolName = string.Format("{0}-{1}", m_toolArchive.At(index).Name, tool_material_initial);
                            UtilityFunctions.m_machineController.SetStockerToolNumber(Convert.ToUInt32(m_toolArchive.At(index).Position), Convert.ToUInt32(m_toolArchive.At(index).Position));
                            UtilityFunctions.m_machineController.SetInsertedTool(Convert.ToUInt32(m_toolArchive.At(index).Position), Convert.ToUInt32(currentSlot), Convert.ToUInt32(1));
                            UtilityFunctions.m_machineController.SetToolName(Convert.ToUInt32(currentSlot), toolName);                   ///< same toolname.
                            UtilityFunctions.m_machineController.SetToolWorkTime(Convert.ToUInt32(currentSlot), m_toolArchive.At(index).ProgrammedLife.TotalSeconds, WorkTimeArray);
                            machineUpdateProgressBar.SetProgressBarValue(ProgressBarValue++);
                        }
                        ToolUsedIndexList.Sort();
                    }
                    currentSlot++;
                }
                #endregion
                // After the update nothing is pending for the machine, but the configuration
                // should record the new state, so closing will write the XML file.
                machineUpdateProgressBar.Close();
                m_bNeedToSave = false;
                m_needToSaveXml = true;
                MessageBox.Show(StringTables.MachineUpdated, StringTables.ToolAdministrator_Title);
            }
            else
            {
                // Outside READY and FINISH, the controller's message for the current status
                // explains why the update was refused.
                MessageBox.Show(GetMachineStatusMessageString(), StringTables.ToolAdministrator_Title);
            }
        }

        private string GetMachineStatusMessageString()
        {
            return (UtilityFunctions.m_machineController.GetMachineStatusMessageString(m_iMachineStatus));
        }

        private void SaveButton_Click(object sender, EventArgs e)//.- Save
        {
            UtilityFunctions.SaveFile(m_sfileName, m_toolArchive, false);
        }

        /// <summary>
        /// Goes through CloseDialog, so unsaved changes trigger the update prompt, and the
        /// application exits unless the prompt is cancelled.
        /// </summary>
        private void exitMenu_Click(object sender, EventArgs e)   //.- Exit
        {
            CloseDialog(m_needToSaveXml);
        }
        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            AboutForm aboutForm = new AboutForm();
            aboutForm.ShowDialog();
        }
        #endregion

        #region toolTable Methods
        /// <summary>
        /// Commit point for every change to the table, called both by the grid and by other
        /// handlers with synthetic arguments. It rejects incomplete rows and a second cleaning
        /// tool, then defers the real work. That work rebuilds the archive from the grid, applies
        /// position swaps or moves, propagates life, name and material across twins, recomputes
        /// work values and redraws the grid and buttons.
        /// </summary>
        private void toolTable_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Row -1 is the header row.
            if (-1 == e.RowIndex)
                return;

            #region avoiding problem when wider is clicked out
            // A row where any of the first six columns is still empty is ignored; this covers a
            // commit that arrives while a row is only partly filled.
            if (toolTable[toolPosition_column.Index, e.RowIndex].Value == null ||
                toolTable[toolMaterial_column.Index, e.RowIndex].Value == null ||
                toolTable[toolName_column.Index, e.RowIndex].Value == null ||
                toolTable[toolDiameter_column.Index, e.RowIndex].Value == null ||
                toolTable[toolType_column.Index, e.RowIndex].Value == null ||
                toolTable[toolLife_column.Index, e.RowIndex].Value == null)
            {
                return;
            }
            #endregion
            // Only one tool may use the cleaning-tool material. Example: choosing it on a normal
            // row while another archive entry already has it shows a message and puts back that
            // row's previous material.
            if (e.ColumnIndex == toolMaterial_column.Index &&
                string.Compare(toolTable[e.ColumnIndex, e.RowIndex].Value.ToString(), StringTables.MaterialName_CleaningTool) == 0)
            {
                bool existCleaningToolinTable = false;
                for (int index = 0; index < m_toolArchive.Count; index++)
                {
                    if (string.Compare(m_toolArchive.At(index).Material, StringTables.MaterialName_CleaningTool) == 0)
                    {
                        existCleaningToolinTable = true;
                        break;
                    }
                }
                if (existCleaningToolinTable == true)
                {
                    MessageBox.Show(StringTables.CannotSetThisValue, StringTables.ToolAdministrator_Title);
                    toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).Material;
                    return;
                }
            }

            // While the two-click move is in progress, the commit waits for the target click.
            // Otherwise the rest runs through BeginInvoke, after the grid has finished validating
            // and committing the cell; the captured e still names the same row and column.
            if (m_selPosStruct.isInSelectionMode == true)
                return;
            // All
            this.BeginInvoke((MethodInvoker)delegate // need to invoke, because I want it to execute after validation succed
            {
                m_bNeedToSave = true;   //Something changed

                // && binds tighter than ||. The twin check runs when the material was set to
                // anything other than unknown, or when the name was set to non-empty text.
                if (e.ColumnIndex == toolMaterial_column.Index &&
                    string.Compare(toolTable[e.ColumnIndex, e.RowIndex].Value.ToString(),StringTables.MaterialName_Unknown,true) != 0 ||
                    e.ColumnIndex == toolName_column.Index &&
                    toolTable[e.ColumnIndex, e.RowIndex].Value.ToString() != "")
                {
                    #region TryToInsert twin 

                    if (e.RowIndex < m_toolArchive.Count)
                    {
                        ToolInformationItem auxTool = GetToolInfoFromTableRow(toolTable.Rows[e.RowIndex]);
                        auxTool.ID = m_toolArchive.At(e.RowIndex).ID;
                        auxTool.WorkTime = m_toolArchive.At(e.RowIndex).WorkTime;

                        // If the edited row now matches a group that already has 3 twins, a
                        // message is shown and the edited material or name is put back from the
                        // archive. The steps below then run with the reverted value.
                        if (m_toolArchive.isTwin(auxTool))
                        {
                            if (m_toolArchive.GetNumberOfTwinToolByGivenTool(auxTool) == 3)
                            {
                                MessageBox.Show(StringTables.TwinToolMessage_MajorThan, StringTables.ToolAdministrator_Title);
                                if (e.ColumnIndex == toolMaterial_column.Index)
                                {
                                    toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).Material;
                                }
                                else
                                {
                                    toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).Name;
                                }
                            }
                        }

                    }
                    #endregion
                }
                // The row supplies the edited values. ID and WorkTime come from the archive entry
                // at the same index, since the grid carries no ID and may show work as a
                // percentage.
                ToolInformationItem newTool = new ToolInformationItem(GetToolInfoFromTableRow(toolTable.Rows[e.RowIndex]));
                ToolInformationItem oldTool = m_toolArchive.At(e.RowIndex);

                newTool.ID = m_toolArchive.At(e.RowIndex).ID;
                newTool.WorkTime = m_toolArchive.At(e.RowIndex).WorkTime;


                // A real change marks the archive entry and enables Update machine, except while
                // the controller is offline or in error.
                if (m_toolArchive.checkIfToolIsChanged(newTool))
                {
                    m_toolArchive.At(e.RowIndex).IsChanged = true;
                    if (m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                        m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
                    {
                        UpdateMachine_Button.Enabled = true;
                    }
                }

                // In this case, change the position of tool list to archive & GUI
                ////////////////////////////////////////////////
                if (isNewPositionAlreadyInUse(Convert.ToInt32(toolTable[toolPosition_column.Index, e.RowIndex].Value), e.RowIndex))
                {
                    // The target position is already taken, so the tools swap. SwapTableRows
                    // exchanges every column except position, then each row's position cell is
                    // reset from the archive entry at its index. Example: row r at 3 is edited to
                    // 7, and row k holds 7. Row k now shows r's tool at 7 and row r shows k's tool
                    // at 3, the two buttons' tooltip lists exchange the IDs, and the archive
                    // entries are swapped to match.
                    int indexModifiedItem = GetArchiveToolIndexPosition(Convert.ToInt32(toolTable[toolPosition_column.Index, e.RowIndex].Value));

                    //swap in dataGridView
                    SwapTableRows(indexModifiedItem, e.RowIndex);
                    toolTable.Rows[indexModifiedItem].Cells[toolPosition_column.Index].Value = m_toolArchive.At(indexModifiedItem).Position;
                    toolTable.Rows[e.RowIndex].Cells[toolPosition_column.Index].Value = m_toolArchive.At(e.RowIndex).Position;

                    //change isChanged
                    m_toolArchive.At(e.RowIndex).IsChanged = true;
                    m_toolArchive.At(indexModifiedItem).IsChanged = true;

                    //Refresh Button images
                    Refresh();
                    Application.DoEvents();

                    //change GUI position
                    int index = 0;
                    // Moves the edited tool's ID from the tooltip list at its archive position to
                    // the list at the other tool's position, and does the reverse below, so each
                    // button lists the tool now shown there.
                    if ((index = GuiControlWPFList.At(m_toolArchive.At(e.RowIndex).Position - 1).ToolList.SearchToolByID(m_toolArchive.At(e.RowIndex).ID)) != -1)
                    {
                        ToolInformationItem ptr = GuiControlWPFList.At(m_toolArchive.At(e.RowIndex).Position - 1).ToolList.At(index);
                        GuiControlWPFList.At(m_toolArchive.At(e.RowIndex).Position - 1).ToolList.RemoveAt(index);
                        GuiControlWPFList.At(m_toolArchive.At(indexModifiedItem).Position - 1).ToolList.Add(ptr);
                    }

                    if ((index = GuiControlWPFList.At(m_toolArchive.At(indexModifiedItem).Position - 1).ToolList.SearchToolByID(m_toolArchive.At(indexModifiedItem).ID)) != -1)
                    {
                        ToolInformationItem ptr = GuiControlWPFList.At(m_toolArchive.At(indexModifiedItem).Position - 1).ToolList.At(index);
                        GuiControlWPFList.At(m_toolArchive.At(indexModifiedItem).Position - 1).ToolList.RemoveAt(index);
                        GuiControlWPFList.At(m_toolArchive.At(e.RowIndex).Position - 1).ToolList.Add(ptr);
                    }


                    //change archive
                    m_toolArchive.swapTools(indexModifiedItem, e.RowIndex);
                }

                ////////////////////////////////////////////////

                if (m_toolArchive.checkIfToolPositionIsChanged(newTool) && NewPositionExistInTable(Convert.ToInt32(toolTable[toolPosition_column.Index, e.RowIndex].Value), e.RowIndex) == false)
                {
                    // The target position is free. The row is copied to a new last row and the
                    // original removed, and the archive entry is removed and appended, so grid and
                    // archive stay aligned. Its tooltip entry moves from the old position's button
                    // to newTool.Position. Example: the row at 3 edited to 9 moves to the end, and
                    // the sorts that follow place it after 8.
                    int auxIndex = toolTable.Rows.Add();
                    CopyRow(toolTable.Rows[e.RowIndex], toolTable.Rows[auxIndex]);
                    toolTable.Rows.RemoveAt(e.RowIndex);

                    ToolInformationItem ptr = m_toolArchive.At(e.RowIndex);
                    ptr.IsChanged = true;
                    m_toolArchive.RemoveAt(e.RowIndex);
                    m_toolArchive.Add(ptr,true);

                    int index = 0;
                    if ((index = GuiControlWPFList.At(ptr.Position - 1).ToolList.SearchToolByID(m_toolArchive.Last().ID)) != -1)
                    {
                        ToolInformationItem ptr_aux = GuiControlWPFList.At(ptr.Position - 1).ToolList.At(index);
                        GuiControlWPFList.At(ptr.Position - 1).ToolList.RemoveAt(index);
                        GuiControlWPFList.At(newTool.Position - 1).ToolList.Add(ptr_aux);
                    }

                }
                // Rebuilds every archive entry from its grid row. ID, primary flag, New and
                // IsChanged are kept from the archive because the grid does not carry them.
                for (int index = 0; index < toolTable.Rows.Count; index++)
                {

                    DataGridViewRow aux_row = toolTable.Rows[index];

                    ToolInformationItem aux_tool = GetToolInfoFromTableRow(aux_row);

                    aux_tool.ID = m_toolArchive.At(index).ID;
                    aux_tool.isPrimary = m_toolArchive.At(index).isPrimary;
                    aux_tool.New = m_toolArchive.At(index).New;

                    // A tool whose work time equalled its programmed life stays fully used after a
                    // life change. Example: a life of 10 h with 10 h worked, edited to a life of
                    // 12 h, gives 12 h of work.
                    if (m_toolArchive.At(index).ProgrammedLife == m_toolArchive.At(index).WorkTime)
                        aux_tool.WorkTime = aux_tool.ProgrammedLife;         //Update worktime if new prog life equals programmed life

                    aux_tool.IsChanged = m_toolArchive.At(index).IsChanged;
                    m_toolArchive.ModifyAt(index, aux_tool);
                }

                // The current cell is remembered because ClearUI and setGui rewrite every cell; it
                // is restored after the redraw.
                int currentColumnIndex = this.toolTable.CurrentCell.ColumnIndex;
                int currentRowIndex = this.toolTable.CurrentCell.RowIndex;

                // The tool is located again by ID, because the swap or move above may have changed
                // its index.
                int editedToolIndex = m_toolArchive.SearchToolByID(oldTool.ID);

                // Name and material use oldTool to find the twin group, because the edited values
                // may no longer match the group that needs updating. The life is taken from the
                // edited tool.
                SetTwinToolLifesEqual(m_toolArchive.At(editedToolIndex));
                SetTwinToolNameEqual(oldTool, m_toolArchive.At(editedToolIndex));
                SetTwinMaterialEqual(oldTool, m_toolArchive.At(editedToolIndex));
                UpdatePercentageOfTools();

                // ClearUI empties the cells and disables the buttons, and setGui refills them from
                // the archive and re-enables free positions. SetLockedValues must run before
                // RefreshGUI, because RefreshGUI paints according to IsLocked.
                ClearUI();
                setGui();

                m_toolArchive.Sort((int)ToolInformationList.SortEnum.SORT_BY_POSITION, true);

                SetWorkLabelColor();

                //Restore indexes
                toolTable.CurrentCell = toolTable[currentColumnIndex, currentRowIndex];
                SetLockedValues();
                RefreshGUI();


            });
        }
        /// <summary>
        /// Refreshes the Work cell of every row. In percentage mode the percentage is formatted
        /// with two decimals and parsed back, so the cell holds a rounded double (33.333 becomes
        /// 33.33). Otherwise the cell gets "hours:minutes:seconds" text built from the archive's
        /// work time.
        /// </summary>
        private void UpdatePercentageOfTools()
        {
            for (int index = 0; index < toolTable.Rows.Count; index++)
            {
                if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                {
                    ToolInformationItem aux_tool = GetToolInfoFromTableRow(toolTable.Rows[index]);

                    aux_tool.WorkTime = m_toolArchive.At(index).WorkTime;

                    toolTable[toolWork_column.Index, index].Value = double.Parse(string.Format("{0:N2}",
                                                                                UtilityFunctions.getPercentageFromWorkTimeByGivenTool(aux_tool)));
                }
                else
                {
                    toolTable[toolWork_column.Index, index].Value = string.Format("{0}:{1}:{2}",
                                                                                m_toolArchive.At(index).WorkTime.TotalHours,
                                                                                m_toolArchive.At(index).WorkTime.Minutes,
                                                                                m_toolArchive.At(index).WorkTime.Seconds);
                }
            }
        }
        /// <summary>
        /// Gives every member of the tool's twin group the same programmed life, both in the
        /// archive and in the grid row with the same index. Nothing happens for a tool without
        /// twins.
        /// </summary>
        private void SetTwinToolLifesEqual(ToolInformationItem toolInfo)
        {
            if (m_toolArchive.isTwin(toolInfo))
            {
                List<int> twinToolIndexes = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(toolInfo);
                for (int twin = 0; twin < twinToolIndexes.Count(); twin++)
                {
                    m_toolArchive.At(twinToolIndexes[twin]).ProgrammedLife = toolInfo.ProgrammedLife;
                    toolTable[toolLife_column.Index, twinToolIndexes[twin]].Value = toolInfo.ProgrammedLife;
                }
            }
        }
        /// <summary>
        /// Sets the new material on every member of the group the old tool belonged to, in the
        /// archive and in the grid.
        /// </summary>
        private void SetTwinMaterialEqual(ToolInformationItem oldToolInfo, ToolInformationItem newToolInfo)
        {
            if (m_toolArchive.isTwin(oldToolInfo))
            {
                List<int> twinToolIndexes = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(oldToolInfo);
                for (int twin = 0; twin < twinToolIndexes.Count(); twin++)
                {
                    m_toolArchive.At(twinToolIndexes[twin]).Material = newToolInfo.Material;
                    toolTable[toolMaterial_column.Index, twinToolIndexes[twin]].Value = newToolInfo.Material;
                }
            }
        }
        /// <summary>
        /// Does the same as SetTwinMaterialEqual for the tool name.
        /// </summary>
        private void SetTwinToolNameEqual(ToolInformationItem oldToolInfo, ToolInformationItem newToolInfo)
        {
            if (m_toolArchive.isTwin(oldToolInfo))
            {
                List<int> twinToolIndexes = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(oldToolInfo);
                for (int twin = 0; twin < twinToolIndexes.Count(); twin++)
                {
                    m_toolArchive.At(twinToolIndexes[twin]).Name = newToolInfo.Name;
                    toolTable[toolName_column.Index, twinToolIndexes[twin]].Value = newToolInfo.Name;
                }
            }
        }
        /// <summary>
        /// Recomputes IsLocked for each position. A primary tool locks its button and adds itself
        /// to the tooltip list if missing, while a twin leaves the button unlocked. An empty
        /// position stays locked only when its tooltip list holds no tool from the archive;
        /// otherwise it is unlocked and its list cleared. The last position is then forced locked
        /// when the lockSlot option is set.
        /// </summary>
        private void SetLockedValues()
        {
            foreach (ToolGUIControlWPF item in GuiControlWPFList)
            {
                ToolInformationItem toolInfo = m_toolArchive.GetToolInformationByGivenPosition(item.Position);
                if (toolInfo != null)
                {
                    if (toolInfo.isPrimary)
                    {
                        item.IsLocked = true;
                        if (item.ToolList.SearchToolByID(toolInfo.ID) == -1)
                        {
                            item.addTooltoList(toolInfo);
                        }
                    }
                    else
                    {
                        item.IsLocked = false;
                    }
                }
                else
                {
                    // Example: an empty position whose list holds a remembered tool missing from
                    // the current archive stays locked, so RefreshGUI paints it as in use. If any
                    // listed tool is in the archive, the list is cleared instead.
                    if (item.ToolList.Count > 0)
                    {
                        bool isValidToolList = true;
                        for (int index = 0; index < item.ToolList.Count; index++)
                        {
                            ToolInformationItem c = item.ToolList.At(index);
                            if (m_toolArchive.SearchToolByID(c.ID) != -1)
                            {
                                isValidToolList = false;
                                break;
                            }
                        }
                        if (isValidToolList == true)
                        {
                            item.IsLocked = true;
                        }
                        else
                        {
                            item.IsLocked = false;
                            item.ToolList.Clear();
                        }

                    }
                    else
                    {
                        item.IsLocked = false;
                    }

                }
            }
            if (UtilityFunctions.m_DataManager.m_ConfigurationItems.lockSlot == true)
                GuiControlWPFList.Last().IsLocked = true;
        }
        /// <summary>
        /// Copies the Tool Type background colour and every non-null cell value; a null source cell
        /// leaves the target's value as it was.
        /// </summary>
        private void CopyRow(DataGridViewRow InRow, DataGridViewRow outRow)
        {
            for (int i = 0; i < InRow.Cells.Count; i++)
            {
                outRow.Cells[toolType_column.Index].Style.BackColor = InRow.Cells[toolType_column.Index].Style.BackColor;
                for (int _all = 0; _all < toolTable.ColumnCount; _all++)
                {
                    if (InRow.Cells[_all].Value != null)
                    {
                        outRow.Cells[_all].Value = InRow.Cells[_all].Value;
                    }
                }
            }
        }
        /// <summary>
        /// Compares against the grid rows, not the archive, and skips currentIndex. An empty
        /// position cell converts to 0, so it never matches a position from 1 to 15.
        /// </summary>
        private bool NewPositionExistInTable(int in_Position, int currentIndex)
        {
            bool exist = false;
            for (int i = 0; i < toolTable.Rows.Count; i++)
            {
                if (currentIndex != i)
                {
                    if (Convert.ToInt32(toolTable.Rows[i].Cells[toolPosition_column.Index].Value) == in_Position)
                    {
                        exist = true;
                        break;
                    }
                }
            }
            return exist;
        }
        private void SwapTableRows(int firstRowIndex, int secondRowIndex)
        {
            // Column 0, the position column in the designer's column order, is not swapped. Each
            // row keeps its position, and the two rows exchange their tool data and Tool Type
            // colour.
            DataGridViewRow FirstRow = toolTable.Rows[firstRowIndex];
            DataGridViewRow secondRow = toolTable.Rows[secondRowIndex];
            /// copy colors
            Color firstRowColor = FirstRow.Cells[toolType_column.Index].Style.BackColor;
            Color secondRowColor = secondRow.Cells[toolType_column.Index].Style.BackColor;
            FirstRow.Cells[toolType_column.Index].Style.BackColor = secondRowColor;
            secondRow.Cells[toolType_column.Index].Style.BackColor = firstRowColor;
            ///
            for (int i = 1; i < toolTable.ColumnCount; i++)
            {
                object aux = FirstRow.Cells[i].Value;
                toolTable.Rows[firstRowIndex].Cells[i].Value = secondRow.Cells[i].Value;
                toolTable.Rows[secondRowIndex].Cells[i].Value = aux;
            }
            this.Refresh();
            Application.DoEvents();
        }
        /// <summary>
        /// Checks the archive and skips iRowIndex, since the grid row being edited already holds
        /// the new value.
        /// </summary>
        private bool isNewPositionAlreadyInUse(int in_newPosition, int iRowIndex)
        {
            bool exist = false;
            for (int i = 0; i < m_toolArchive.Count; i++)
            {
                if (i != iRowIndex)
                {
                    if (m_toolArchive.At(i).Position == in_newPosition)
                    {
                        exist = true;
                        break;
                    }
                }
            }
            return exist;
        }
        /// <summary>
        /// Leaves the rows in place but empties them and makes the cells editable again, so setGui
        /// can refill them and re-mark read-only rows. All buttons are disabled until setGui
        /// re-enables the free ones.
        /// </summary>
        private void ClearUI()
        {
            for (int row = 0; row < toolTable.RowCount; row++)
            {
                for (int cell = 0; cell < toolTable.Rows[row].Cells.Count; cell++)
                {
                    toolTable[cell, row].Value = null;
                    toolTable[cell, row].ReadOnly = false;
                }
            }
            for (int index = 0; index < GuiControlWPFList.Count; index++)
            {
                GuiControlWPFList.At(index).IsEnabled = false;
            }
        }
        private void ResetUI()
        {
            // Removing from the last row backwards keeps the remaining indexes valid.
            for (int i = toolTable.RowCount - 1; i > -1; i--)
            {
                toolTable.Rows.RemoveAt(i);
            }

            for (int index = 0; index < GuiControlWPFList.Count; index++)
            {
                GuiControlWPFList.At(index).IsEnabled = false;
            }
        }
        /// <summary>
        /// Builds a new tool from one grid row; null cells keep the defaults of a new
        /// ToolInformationItem. Cells are visited in column order, so Life is read before Work, and
        /// a percentage can be converted with the programmed life just read.
        /// </summary>
        private ToolInformationItem GetToolInfoFromTableRow(DataGridViewRow row)
        {
            ToolInformationItem auxTool = new ToolInformationItem();

            foreach (DataGridViewCell Cell in row.Cells)
            {
                if (Cell.ColumnIndex == toolPosition_column.Index)
                {
                    if (Cell.Value != null)
                        auxTool.Position = Convert.ToInt32(Cell.Value.ToString());
                }
                else if (Cell.ColumnIndex == toolMaterial_column.Index)
                {
                    if (Cell.Value != null)
                        auxTool.Material = Cell.Value.ToString();
                }
                else if (Cell.ColumnIndex == toolName_column.Index)
                {
                    if (Cell.Value != null)
                        auxTool.Name = Cell.Value.ToString();
                }
                else if (Cell.ColumnIndex == toolDiameter_column.Index)
                {
                    if (Cell.Value != null)
                        auxTool.Diameter = Convert.ToDouble(Cell.Value.ToString());
                }
                else if (Cell.ColumnIndex == toolType_column.Index)
                {
                    if (Cell.Value != null)
                    {
                        // Primary text gives true and twin text false. Any other text, such as the
                        // cleaning tool's, gives true.
                        if (string.Compare(Cell.Value.ToString(), StringTables.ToolTable_ToolType_Primary, true) == 0)
                        {
                            auxTool.isPrimary = true;
                        }
                        else
                            if (string.Compare(Cell.Value.ToString(), StringTables.ToolTable_ToolType_Twin, true) == 0)
                        {
                            auxTool.isPrimary = false;
                        }
                        else
                        {
                            auxTool.isPrimary = true;                   ///< Cleaning tool only one tool
                        }
                    }
                }
                else if (Cell.ColumnIndex == toolLife_column.Index)
                {
                    if (Cell.Value != null)
                    {
                        // The Life cell holds a ToolLife object, not text, so it is cast; only
                        // hours and minutes are copied.
                        auxTool.ProgrammedLife.Hours = ((ToolLife)Cell.Value).Hours;
                        auxTool.ProgrammedLife.Minutes = ((ToolLife)Cell.Value).Minutes;
                    }
                }
                else if (Cell.ColumnIndex == toolWork_column.Index)
                {
                    if (Cell.Value != null)
                    {
                        // Percentage mode converts back to a work time using the programmed life;
                        // text that does not parse gives an empty ToolLife.
                        if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                        {
                            double percentage = 0;
                            if (double.TryParse(Cell.Value.ToString(), out percentage))
                            {
                                auxTool.WorkTime = UtilityFunctions.getWorkTimeFromPercentage(percentage, auxTool.ProgrammedLife);
                            }
                            else
                            {
                                auxTool.WorkTime = new ToolLife();
                            }
                        }
                        else
                        {
                            // Parses "h:m:s" or "h:m". Example: "12:5:30" gives 12 h 5 min 30 s,
                            // and "12:5" gives 12 h 5 min 0 s.
                            string workTime = (string)Cell.Value;
                            int indexOf = workTime.IndexOf(":");
                            auxTool.WorkTime.Hours = Convert.ToInt32(workTime.Substring(0, indexOf));
                            workTime = workTime.Substring(indexOf + 1);
                            indexOf = workTime.IndexOf(":");
                            if (indexOf != -1)
                            {
                                auxTool.WorkTime.Minutes = Convert.ToInt32(workTime.Substring(0, indexOf));
                                auxTool.WorkTime.Seconds = Convert.ToInt32(workTime.Substring(indexOf + 1));
                            }
                            else
                            {
                                auxTool.WorkTime.Minutes = Convert.ToInt32(workTime);
                                auxTool.WorkTime.Seconds = 0;
                            }
                        }
                    }

                }
            }
            return auxTool;
        }
        /// <summary>
        /// Writes one tool into a row in the same formats as setGui. Life goes in as a ToolLife
        /// object and type as primary or twin text. Work is a two-decimal percentage or "h:m:s"
        /// text.
        /// </summary>
        private void SetToolInformationInTableRow(int rowIndex, ToolInformationItem tool)
        {
            toolTable[toolPosition_column.Index, rowIndex].Value = tool.Position;
            toolTable[toolMaterial_column.Index, rowIndex].Value = tool.Material;
            toolTable[toolName_column.Index, rowIndex].Value = tool.Name;
            toolTable[toolDiameter_column.Index, rowIndex].Value = tool.Diameter;
            toolTable[toolLife_column.Index, rowIndex].Value = tool.ProgrammedLife;
            if (tool.isPrimary)
            {
                toolTable[toolType_column.Index, rowIndex].Value = StringTables.ToolTable_ToolType_Primary;
            }
            else
            {
                toolTable[toolType_column.Index, rowIndex].Value = StringTables.ToolTable_ToolType_Twin;
            }

            if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
            {
                toolTable[toolWork_column.Index, rowIndex].Value = double.Parse(string.Format("{0:N2}",
                                                                                UtilityFunctions.getPercentageFromWorkTimeByGivenTool(tool)));
            }
            else
            {
                toolTable[toolWork_column.Index, rowIndex].Value = string.Format("{0}:{1}:{2}",
                                                                                tool.WorkTime.Hours,
                                                                                tool.WorkTime.Minutes,
                                                                                tool.WorkTime.Seconds);
            }


        }
        /// <summary>
        /// Runs after a cell loses focus. The position-16 row and empty cells are skipped. A
        /// position must be an integer from 1 to 15 and a life a non-negative integer; otherwise a
        /// message is shown and the archive value is put back. Example: entering position 20 shows
        /// the range message and restores the old position.
        /// </summary>
        private void toolTable_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            int value = -1;
            if (toolTable[e.ColumnIndex, e.RowIndex].Value == null
                || m_toolArchive.At(e.RowIndex).Position == 16)
                return;

            if (e.ColumnIndex == toolPosition_column.Index)
            {
                if (int.TryParse(toolTable[e.ColumnIndex, e.RowIndex].Value.ToString(), out value) == false)
                {
                    MessageBox.Show(StringTables.ToolTableMessage_PositionBeNumber, StringTables.ToolAdministrator_Title);
                    toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).Position;
                }
                else
                {
                    if (value < 1 || value > 15)
                    {
                        MessageBox.Show(StringTables.ToolTableMessage_PositionBetweenNumbers, StringTables.ToolAdministrator_Title);
                        toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).Position;
                    }
                }
            }

            if (e.ColumnIndex == toolLife_column.Index)
            {
                if (int.TryParse(toolTable[e.ColumnIndex, e.RowIndex].Value.ToString(), out value) == false)
                {
                    MessageBox.Show(StringTables.ToolTableMessage_LifeBeNumber, StringTables.ToolAdministrator_Title);
                    toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).ProgrammedLife;
                }
                else
                {
                    if (value < 0)
                    {
                        MessageBox.Show(StringTables.ToolTableMessage_LifeMajorThan, StringTables.ToolAdministrator_Title);
                        toolTable[e.ColumnIndex, e.RowIndex].Value = m_toolArchive.At(e.RowIndex).ProgrammedLife;
                    }
                }
            }
        }
        /// <summary>
        /// A position is free when no archive tool uses it and its button is not locked; the
        /// returned positions are 1-based. Example: tools at 1 and 2 with button 4 locked gives 3,
        /// 5, 6 and so on.
        /// </summary>
        private List<int> getAllFreeSlotPositions()
        {
            List<int> returnArray = new List<int>();

            for (int index = 0; index < this.GuiControlWPFList.Count; index++)       //< Get all free slot position
            {
                bool isMaterialFree = true;
                for (int i = 0; i < m_toolArchive.Count; i++)
                {
                    if (m_toolArchive.At(i).Position == index + 1)
                    {
                        isMaterialFree = false;
                        break;
                    }
                }
                if (GuiControlWPFList.At(index).IsLocked == true)
                {
                    isMaterialFree = false;
                }
                if (isMaterialFree == true)
                {
                    returnArray.Add(index + 1);
                }
            }

            return returnArray;
        }
        /// <summary>
        /// A right-click selects the first cell of the row under the pointer, so Duplicate and
        /// Remove act on that row. A right-click outside any row only clears the selection.
        /// </summary>
        private void toolTable_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                DataGridView.HitTestInfo hitTestInfo = toolTable.HitTest(e.X, e.Y);
                toolTable.ClearSelection();
                if (hitTestInfo.RowIndex != -1)
                {
                    toolTable[0, hitTestInfo.RowIndex].Selected = true;
                }
            }
        }
        #endregion

        #region Create and init machine controller
        /// <summary>
        /// One-second timer with AutoReset, so Elapsed repeats on thread-pool threads until the
        /// timer is stopped. This method runs on MachineStatusThread and returns at once.
        /// </summary>
        private void SetTimer()
        {
            MachineStatusTimer = new System.Timers.Timer(1000);
            // Hook up the Elapsed event for the timer. 
            MachineStatusTimer.Elapsed += new System.Timers.ElapsedEventHandler(MachineStatusTimerTickEvent);
            MachineStatusTimer.Enabled = true;
            MachineStatusTimer.AutoReset = true;
        }
        private void MachineStatusTimerTickEvent(Object source, System.Timers.ElapsedEventArgs e)
        {
            // The mutex keeps one tick at a time, because System.Timers raises Elapsed on pool
            // threads and a slow controller call could overlap the next tick. It is released in
            // the finally block, so the early return and any exception both let it go.
            MachineStatusMutex.WaitOne();
            try
            {
            // A tick already queued when the timer was stopped finds Enabled false and returns
            // without calling the controller.
            if (MachineStatusTimer.Enabled == false)
                return;
            string status = "";
            Color color = Color.Red;

            int machineStatus = -1;
            uint uiStatus = UtilityFunctions.m_machineController.GetSimpleStatus();
            // The controller returns UInt32.MaxValue when a status cannot be read. It is mapped to
            // Int32.MaxValue because Convert.ToInt32 throws OverflowException for any uint above
            // Int32.MaxValue.
            if (uiStatus == UInt32.MaxValue)
            {
                machineStatus = Int32.MaxValue;
            }
            else
            {
                machineStatus = Convert.ToInt32(uiStatus);
            }
            // Fills m_iMachineStatus, the text and the colour through ref arguments; SetText then
            // marshals them onto the label.
            UtilityFunctions.m_machineController.GetMachineStatusString(machineStatus, ref m_iMachineStatus, ref status, ref color);
            SetText(status, machineStatusInfo, color);

            uiStatus = UtilityFunctions.m_machineController.GetOperationStatus();
            if (uiStatus == UInt32.MaxValue)
            {
                machineStatus = Int32.MaxValue;
            }
            else
            {
                machineStatus = Convert.ToInt32(uiStatus);
            }
            UtilityFunctions.m_machineController.GetOperationStatusString(machineStatus, ref m_iOperationStatus, ref status, ref color);
            SetText(status, operationStatusInfo, color);
            SetText(UtilityFunctions.m_machineController._machineName, machineName, Color.Black);
            // Update machine is disabled for an unreadable, offline or error status and enabled
            // otherwise. Within a second, this overrides any enabling or disabling done by the
            // edit handlers.
            if (m_iMachineStatus == Int32.MaxValue
                || m_iMachineStatus == UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE)
                || m_iMachineStatus == UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
            {
                SetEnableComponent(false, UpdateMachine_Button);
            }
            else
            {
                SetEnableComponent(true, UpdateMachine_Button);
            }
            }
            finally
            {
                MachineStatusMutex.ReleaseMutex();
            }
        }

        private delegate void SetEnableCallback(bool bEnable, object whichObject);
        /// <summary>
        /// Controls may be touched only on the thread that created them. From the timer thread,
        /// Invoke runs this same method on the UI thread and waits for it, while the tick still
        /// holds MachineStatusMutex.
        /// </summary>
        private void SetEnableComponent(bool bEnable, object whichObject)
        {
            if (((System.Windows.Forms.Button)whichObject).InvokeRequired)
            {
                SetEnableCallback d = new SetEnableCallback(SetEnableComponent);
                if (this != null && d != null)
                    this.Invoke(d, new object[2] { bEnable, whichObject });
            }
            else
            {
                ((System.Windows.Forms.Button)whichObject).Enabled = bEnable;
            }
        }
        private delegate void SetTextCallback(string text, object whichObject, Color whichColor);
        /// <summary>
        /// Same marshalling as SetEnableComponent, applied to a label's text and colour.
        /// </summary>
        private void SetText(string text, object whichObject, Color whichColor)
        {
            if (((System.Windows.Forms.Label)whichObject).InvokeRequired)
            {
                SetTextCallback d = new SetTextCallback(SetText);
                if (this != null && d != null)
                    this.Invoke(d, new object[3] { text, whichObject, whichColor });
            }
            else
            {
                ((System.Windows.Forms.Label)whichObject).Text = text;
                ((System.Windows.Forms.Label)whichObject).ForeColor = whichColor;
            }
        }
        /// <summary>
        /// Loads the controller library and creates the controller, returning false when either
        /// step fails. The return values of the API version and support-path calls are not used.
        /// </summary>
        private bool CreateMachineController()
        {
            if (UtilityFunctions.m_machineController.LoadDefault() == false)
                return false;
            UtilityFunctions.m_machineController.GetAPIVersion();

            UtilityFunctions.m_machineController.GetSupportFileDirectoryPath();

            if (UtilityFunctions.m_machineController.CreateController("") == true)
            {
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Reads every stocker slot from the controller and merges what it finds into the archive.
        /// It returns false when the controller is offline; otherwise it returns whether any slot
        /// reported a tool number above 0. An exception is shown in a message box, and the archive
        /// keeps whatever was merged before it.
        /// </summary>
        private bool LoadToolsInfoInMachine()
        {
            bool bAnyToolInMachine = false;
            MachineDialogInfo_Progress DialogProgressBar = new MachineDialogInfo_Progress();
            try
            {
                DialogProgressBar.Show();
                DialogProgressBar.SetProgressBarRange(UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.TOOL_STOCK_SIZE));
                DialogProgressBar.SetProgressBarValue(0);

                if (UtilityFunctions.m_machineController.GetSimpleStatus() == UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE))
                {
                    DialogProgressBar.Close();
                    return false;
                }

                List<ToolInformationItem> toolInfoList = new List<ToolInformationItem>();

                // Slots are numbered from 1 on the controller, hence index + 1; the progress bar
                // advances one step per slot.
                for (uint index = 0; (int)index < UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.TOOL_STOCK_SIZE); index++)
                {
                    uint ToolNumber = 0, toolInsertionType = 0;

                    DialogProgressBar.SetProgressBarValue((int)index + 1);

                    if (UtilityFunctions.m_machineController.GetInsertedTool(index + 1, ref ToolNumber, ref toolInsertionType) == true
                        && ToolNumber > 0)
                    {
                        bAnyToolInMachine = true;
                        ToolInformationItem newTool = new ToolInformationItem();
                        string ToolName = UtilityFunctions.m_machineController.GetToolName(ToolNumber);
                        string ToolMaterial = StringTables.MaterialName_Unknown;
                        // Names written by UpdateMachine_Button_Click end in "-<initials>". When
                        // the text after the last '-' is known material initials, it becomes the
                        // material and is cut from the name, so "D6-X" gives the name "D6" if X is
                        // known. Otherwise the whole name is kept.
                        if (ToolName.LastIndexOf('-') != -1)
                        {
                            ToolMaterial = UtilityFunctions.GetMaterialAliasNameFromInitials(ToolName.Substring(ToolName.LastIndexOf('-') + 1));
                            if (string.Compare(ToolMaterial, StringTables.MaterialName_Unknown) != 0)
                            {
                                ToolName = ToolName.Substring(0, ToolName.LastIndexOf('-'));
                            }
                        }

                        int hourLife = 0;
                        int[] WorkTimeInArray = new int[UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE)];

                        UtilityFunctions.m_machineController.GetToolWorkTime(ToolNumber, ref hourLife, WorkTimeInArray, (uint)(UtilityFunctions.m_machineController.getGenericEnum(machineController.machineGenericEnum.SAME_TOOL_TYPE_SIZE)));

                        newTool.Position = (int)index + 1;
                        newTool.Name = ToolName;
                        newTool.Material = ToolMaterial;
                        newTool.ProgrammedLife = new ToolLife(hourLife);
                        // The work-time array holds one entry per insertion, and insertion type n
                        // reads entry n - 1. Insertion 1 marks the primary, mirroring how
                        // UpdateMachine_Button_Click numbers twins.
                        newTool.WorkTime = new ToolLife(WorkTimeInArray[toolInsertionType - 1]);

                        if (toolInsertionType == 1)
                        {
                            newTool.isPrimary = true;
                        }
                        else
                        {
                            newTool.isPrimary = false;
                        }

                        toolInfoList.Add(newTool);
                    }
                }


                // For each machine tool, the first archive entry that compares equal with ==
                // decides the outcome. At the same position, life and work time are copied from
                // the machine. At a different position, the machine tool is another insertion of
                // that tool and is added as New. Machine tools equal to no archive entry are not
                // added.
                for (int i = 0; i < toolInfoList.Count(); i++)      //< For all tools in machine
                {
                    ToolInformationItem auxTool = toolInfoList[i];
                    for (int y = 0; y < m_toolArchive.Count; y++)   //< For all tools in table
                    {
                        if (auxTool == m_toolArchive.At(y))
                        {
                            if (m_toolArchive.At(y).Position == auxTool.Position)
                            {
                                m_toolArchive.At(y).ProgrammedLife = auxTool.ProgrammedLife;
                                m_toolArchive.At(y).WorkTime = auxTool.WorkTime;
                                break;
                            }
                            else
                            {
                                //New tool
                                auxTool.New = true;
                                m_toolArchive.Add(auxTool, false);

                                break;
                            }
                        }

                    }
                }

                //Set tool diameter if it is a twin tool
                for (int index = 0; index < m_toolArchive.Count; index++)
                {
                    // Twins take the diameter of their primary, so every member of a group shows
                    // the same diameter.
                    if (m_toolArchive.At(index).isPrimary == false)
                    {
                        ToolInformationItem fromPrimary = new ToolInformationItem(
                                            m_toolArchive.GetPrimaryToolFromTwin(m_toolArchive.At(index)));
                        m_toolArchive.At(index).Diameter = fromPrimary.Diameter;
                    }
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(string.Format("{0} {1}", ex.Message, ex.Source));
            }
            DialogProgressBar.Close();

            return bAnyToolInMachine;
        }
        /// <summary>
        /// Merges the tools stored for this machine in the configuration file. Each is matched
        /// against the first archive entry that compares equal. When both are primary or their
        /// positions agree, life and work time are copied; otherwise the stored tool is added as
        /// New. The machine's twin list is loaded at the end.
        /// </summary>
        private void LoadToolsInfoInConfigurationFile(string inConfigurationFile)
        {
            if (File.Exists(inConfigurationFile) == true)
            {
                ToolInformationList ToolArchiveFromCfgFile = new ToolInformationList();
                MachineToolArchiveList _MachineToolArchiveList;
                UtilityFunctions.m_DataManager.GetMachineToolArchiveList(out _MachineToolArchiveList);
                ToolArchiveFromCfgFile = _MachineToolArchiveList.GetToolListFromMachineName(m_sMachineName);

                for (int index = 0; index < ToolArchiveFromCfgFile.Count; index++)
                {
                    ToolInformationItem newTool = ToolArchiveFromCfgFile.At(index);
                    for (int element = 0; element < m_toolArchive.Count; element++)
                    {
                        if (newTool == m_toolArchive.At(element))        //< If identical tool is found in work archive file
                        {
                            if ((newTool.isPrimary == true && m_toolArchive.At(element).isPrimary == true) ||
                                m_toolArchive.At(element).Position == newTool.Position)
                            {
                                m_toolArchive.At(element).ProgrammedLife = newTool.ProgrammedLife;
                                m_toolArchive.At(element).WorkTime = newTool.WorkTime;
                                break;
                            }
                            else
                            {
                                newTool.New = true;
                                if (newTool.ID == m_toolArchive.At(element).ID && newTool.New == false)
                                {
                                    newTool.isPrimary = m_toolArchive.At(element).isPrimary;
                                }
                                m_toolArchive.Add(newTool, true);
                                break;
                            }
                        }
                    }
                }
                m_twinToolArchive = _MachineToolArchiveList.GetTwinToolListFromMachineName(m_sMachineName);
            }
        }

        #endregion

        #region Other UI Functions

        /// <summary>
        /// Builds the table once per load. With lockSlot set, the tool at position 15 is dropped
        /// from the archive before rows are created. Then there is one row per archive entry, with
        /// fixed column and row sizes, no user-added rows, no header sorting and centred cells.
        /// Material choices are built from the alias initials, and then setGui fills the rows and
        /// SetColorTable colours them.
        /// </summary>
        private void initToolListView()
        {
            if (UtilityFunctions.m_DataManager.m_ConfigurationItems.lockSlot)
                m_toolArchive.RemoveAt(m_toolArchive.SearchToolByPosition(15));

            toolTable.Rows.Add(m_toolArchive.Count);
            toolTable.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
            toolTable.AllowUserToResizeColumns = false;
            toolTable.AllowUserToResizeRows = false;
            toolTable.AllowUserToAddRows = false;
            foreach (DataGridViewColumn item in toolTable.Columns)
            {
                item.SortMode = DataGridViewColumnSortMode.NotSortable;
                item.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
            }

            // Each material combo item is the alias found for one initials entry, the same form
            // setGui writes into the Material cells.
            for (int i = 0; i < UtilityFunctions.aliasName.Count; i++)
            {
                toolMaterial_column.Items.Add(UtilityFunctions.GetMaterialAliasNameFromInitials(UtilityFunctions.aliasName[i]));
            }
            setGui();
            SetColorTable();

            GuiControlWPFList.Last().IsLocked = UtilityFunctions.m_DataManager.m_ConfigurationItems.lockSlot;
        }

        /// <summary>
        /// Colours each Work cell by the used percentage: green up to 35, orange up to 75, red
        /// above 75; 50 percent shows orange. The position-16 row keeps its default colour.
        /// </summary>
        private void SetWorkLabelColor()
        {
            for (int row = 0; row < toolTable.RowCount; row++)
            {
                if (m_toolArchive.At(row).Position != 16)
                {
                    double currentWorkingPercentage = UtilityFunctions.getPercentageFromWorkTimeByGivenTool(m_toolArchive.At(row));
                    if (currentWorkingPercentage <= 35)
                    {
                        toolTable[toolWork_column.Index, row].Style.ForeColor = Color.Green;
                    }
                    else if (currentWorkingPercentage <= 75)
                    {
                        toolTable[toolWork_column.Index, row].Style.ForeColor = Color.Orange;
                    }
                    else if (currentWorkingPercentage > 75)
                    {
                        toolTable[toolWork_column.Index, row].Style.ForeColor = Color.Red;
                    }
                }
            }
        }

        /// <summary>
        /// Creates the fifteen round WPF buttons with IDs 1 to 15, wires them all to
        /// _roundButtonElement_MouseClick and places each in the element host of the same number.
        /// Each button is then wrapped with its position label in a ToolGUIControlWPF and appended
        /// in position order, white, AVAILABLE and with an empty tooltip list.
        /// </summary>
        private void populateToolGuiWPFControlList(ref ToolGUIControlWPFList _ControlList)
        {
            RoundButtonWPF.RoundButtonWPF roundButton_position1 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position1.InitializeComponent();
            roundButton_position1.ID = 1;
            roundButton_position1.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_1.Child = roundButton_position1;

            RoundButtonWPF.RoundButtonWPF roundButton_position2 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position2.InitializeComponent();
            roundButton_position2.ID = 2;
            roundButton_position2.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_2.Child = roundButton_position2;

            RoundButtonWPF.RoundButtonWPF roundButton_position3 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position3.InitializeComponent();
            roundButton_position3.ID = 3;
            roundButton_position3.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_3.Child = roundButton_position3;

            RoundButtonWPF.RoundButtonWPF roundButton_position4 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position4.InitializeComponent();
            roundButton_position4.ID = 4;
            roundButton_position4.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_4.Child = roundButton_position4;

            RoundButtonWPF.RoundButtonWPF roundButton_position5 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position5.InitializeComponent();
            roundButton_position5.ID = 5;
            roundButton_position5.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_5.Child = roundButton_position5;

            RoundButtonWPF.RoundButtonWPF roundButton_position6 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position6.InitializeComponent();
            roundButton_position6.ID = 6;
            roundButton_position6.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_6.Child = roundButton_position6;

            RoundButtonWPF.RoundButtonWPF roundButton_position7 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position7.InitializeComponent();
            roundButton_position7.ID = 7;
            roundButton_position7.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_7.Child = roundButton_position7;

            RoundButtonWPF.RoundButtonWPF roundButton_position8 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position8.InitializeComponent();
            roundButton_position8.ID = 8;
            roundButton_position8.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_8.Child = roundButton_position8;

            RoundButtonWPF.RoundButtonWPF roundButton_position9 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position9.InitializeComponent();
            roundButton_position9.ID = 9;
            roundButton_position9.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_9.Child = roundButton_position9;

            RoundButtonWPF.RoundButtonWPF roundButton_position10 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position10.InitializeComponent();
            roundButton_position10.ID = 10;
            roundButton_position10.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_10.Child = roundButton_position10;

            RoundButtonWPF.RoundButtonWPF roundButton_position11 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position11.InitializeComponent();
            roundButton_position11.ID = 11;
            roundButton_position11.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_11.Child = roundButton_position11;

            RoundButtonWPF.RoundButtonWPF roundButton_position12 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position12.InitializeComponent();
            roundButton_position12.ID = 12;
            roundButton_position12.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_12.Child = roundButton_position12;

            RoundButtonWPF.RoundButtonWPF roundButton_position13 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position13.InitializeComponent();
            roundButton_position13.ID = 13;
            roundButton_position13.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_13.Child = roundButton_position13;

            RoundButtonWPF.RoundButtonWPF roundButton_position14 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position14.InitializeComponent();
            roundButton_position14.ID = 14;
            roundButton_position14.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_14.Child = roundButton_position14;

            RoundButtonWPF.RoundButtonWPF roundButton_position15 = new RoundButtonWPF.RoundButtonWPF();
            roundButton_position15.InitializeComponent();
            roundButton_position15.ID = 15;
            roundButton_position15.Click += new System.Windows.RoutedEventHandler(_roundButtonElement_MouseClick);
            this.wpf_ElementHost_15.Child = roundButton_position15;
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_1, roundButton_position1, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 1, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_2, roundButton_position2, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 2, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_3, roundButton_position3, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 3, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_4, roundButton_position4, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 4, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_5, roundButton_position5, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 5, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_6, roundButton_position6, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 6, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_7, roundButton_position7, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 7, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_8, roundButton_position8, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 8, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_9, roundButton_position9, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 9, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_10, roundButton_position10, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 10, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_11, roundButton_position11, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 11, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_12, roundButton_position12, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 12, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_13, roundButton_position13, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 13, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_14, roundButton_position14, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 14, new ToolInformationList()));
            GuiControlWPFList.Add(new ToolGUIControlWPF(this.labelPosition_15, roundButton_position15, true, false, (int)ToolGUIControlWPF.StateEnum.AVAILABLE, Color.White, 15, new ToolInformationList()));
        }
        /// <summary>
        /// Rereads the tool file into a separate list, used only to build each button's tooltip
        /// list from the tools at its position. A button is locked when more than one tool sits at
        /// its position, or when the archive has a primary there and at least one tool is listed.
        /// For a ".tmp" file, Tools.arl in the same folder, when present, is read the same way and
        /// replaces the lists.
        /// </summary>
        private void InitializeToolTip()
        {
            ToolInformationList aux = new ToolInformationList();
            if (UtilityFunctions.ReadFile(ref m_sfileName, ref aux, ref m_sMachineName, m_sMaterialName))
            {
                for (int index = 0; index < GuiControlWPFList.Count; index++)
                {
                    ToolInformationList aux2 = new ToolInformationList();
                    for (int j = 0; j < aux.Count; j++)
                    {
                        if (index + 1 == aux.At(j).Position)
                        {
                            aux2.Add(aux.At(j));
                        }
                    }
                    GuiControlWPFList.At(index).ToolList = aux2;
                    // The archive lookup is checked for null, as in the second pass below.
                    if (aux2.Count > 1 || (m_toolArchive.GetToolInformationByGivenPosition(index + 1) != null && aux2.Count >= 1 && m_toolArchive.GetToolInformationByGivenPosition((index + 1)).isPrimary))
                    {
                        GuiControlWPFList.At(index).IsLocked = true;
                    }
                }
            }
            if (m_sfileName.Contains(".tmp"))
            {
                aux.Clear();
                string directoryPath = Path.GetDirectoryName(m_sfileName);
                string newPath = directoryPath + @"\Tools.arl";
                if (File.Exists(newPath) == true)
                {
                    if (UtilityFunctions.ReadFile(ref newPath, ref aux, ref m_sMachineName, m_sMaterialName))
                    {
                        for (int index = 0; index < GuiControlWPFList.Count; index++)
                        {
                            ToolInformationList aux2 = new ToolInformationList();
                            for (int j = 0; j < aux.Count; j++)
                            {
                                if (index + 1 == aux.At(j).Position)
                                {
                                    aux2.Add(aux.At(j));
                                }
                            }
                            GuiControlWPFList.At(index).ToolList = aux2;
                            if (aux2.Count > 1 || (m_toolArchive.GetToolInformationByGivenPosition(index + 1) != null && aux2.Count >= 1 && m_toolArchive.GetToolInformationByGivenPosition((index + 1)).isPrimary))
                            {
                                GuiControlWPFList.At(index).IsLocked = true;
                            }
                        }
                    }
                }

            }
        }
        /// <summary>
        /// Adds the tool to the button's tooltip list and locks the button when the tool's ID is
        /// not yet listed. It returns whether the tool was added, so a duplicate ID leaves both
        /// list and lock unchanged.
        /// </summary>
        private bool AddDataToToolTip(ToolInformationItem _toolItem, ToolGUIControlWPF _guiControlWPF)
        {
            bool result = false;
            if (_guiControlWPF.ToolList.SearchToolByID(_toolItem.ID) == -1)
            {
                _guiControlWPF.addTooltoList(_toolItem);
                result = true;
                _guiControlWPF.IsLocked = true;
            }
            return (result);
        }
        /// <summary>
        /// Returns the first archive index holding the position, or -1.
        /// </summary>
        private int GetArchiveToolIndexPosition(int in_position)
        {
            int index = -1;
            for (int i = 0; i < m_toolArchive.Count; i++)
            {
                if (m_toolArchive.At(i).Position == in_position)
                {
                    index = i;
                    break;
                }
            }
            return index;
        }
        /// <summary>
        /// Writes every archive entry into the grid row of the same index and sets the button
        /// states. Rows at position 16 become read-only and grey. If no such row exists and there
        /// are fewer than 16 rows, a cleaning-tool row at position 16 is appended to both grid and
        /// archive. Free unlocked positions end white and enabled, free locked ones gray, and
        /// occupied ones gray and disabled until RefreshGUI recolours them.
        /// </summary>
        private void setGui()
        {
            bool UnselectablePosition = false;

            for (int row = 0; row < m_toolArchive.Count; row++)
            {
                int currentIndexOnRow = m_toolArchive.At(row).Position - 1;
                string materialName = UtilityFunctions.GetMaterialAliasNameFromInitials(m_toolArchive.At(row).Material);
                // The stored material may be initials or an alias. If it is not recognised as
                // initials but an alias lookup finds initials for it, the stored alias is kept.
                // The result is then shown in the combo box's form of the material, or as unknown
                // when it is not valid.
                if ((string.Compare(materialName, StringTables.MaterialName_Unknown) == 0))
                {
                    materialName = UtilityFunctions.GetMaterialsInitialsFromAlias(m_toolArchive.At(row).Material);
                    if ((string.Compare(materialName, UtilityFunctions.aliasFunction.Unknown) != 0))
                    {
                        materialName = m_toolArchive.At(row).Material;
                    }
                }


                toolTable[toolPosition_column.Index, row].Value = m_toolArchive.At(row).Position;
                toolTable[toolMaterial_column.Index, row].Value =
                        (UtilityFunctions.isValidMaterial(materialName))
                        ? UtilityFunctions.getRightStringFromMaterialForCombobox(materialName)
                        : UtilityFunctions.aliasFunction.Unknown;

                toolTable[toolName_column.Index, row].Value = m_toolArchive.At(row).Name;
                toolTable[toolDiameter_column.Index, row].Value = m_toolArchive.At(row).Diameter;
                toolTable[toolLife_column.Index, row].Value = m_toolArchive.At(row).ProgrammedLife;
                if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                {
                    toolTable[toolWork_column.Index, row].Value = double.Parse(string.Format("{0:N2}",
                                                                                UtilityFunctions.getPercentageFromWorkTimeByGivenTool(m_toolArchive.At(row))));
                }
                else
                {
                    toolTable[toolWork_column.Index, row].Value = string.Format("{0}:{1}:{2}",
                                                                                m_toolArchive.At(row).WorkTime.Hours,
                                                                                m_toolArchive.At(row).WorkTime.Minutes,
                                                                                m_toolArchive.At(row).WorkTime.Seconds);
                }
                if (m_toolArchive.At(row).Position != 16)
                {
                    if (m_toolArchive.At(row).isPrimary == true)
                    {
                        GuiControlWPFList.At(currentIndexOnRow).State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;
                        toolTable[toolType_column.Index, row].Value = StringTables.ToolTable_ToolType_Primary;
                    }
                    else
                    {
                        GuiControlWPFList.At(currentIndexOnRow).State = (int)ToolGUIControlWPF.StateEnum.TWIN;
                        toolTable[toolType_column.Index, row].Value = StringTables.ToolTable_ToolType_Twin;
                    }
                }
                else
                {
                    UnselectablePosition = true;
                    toolTable.Rows[row].ReadOnly = true;
                    toolTable.Rows[row].DefaultCellStyle.BackColor = System.Drawing.Color.LightGray;
                }
            }
            // UnselectablePosition records whether a position-16 row already exists; the cleaning
            // tool is added only when it does not and a row is still free.
            if (UnselectablePosition == false && toolTable.Rows.Count < 16)
            {
                int index = toolTable.Rows.Add();
                toolTable[toolPosition_column.Index, index].Value = 16;
                toolTable[toolMaterial_column.Index, index].Value = UtilityFunctions.aliasFunction.CleaningTool;
                toolTable[toolName_column.Index, index].Value = "ZCT-4D";
                toolTable[toolDiameter_column.Index, index].Value = 0;
                toolTable[toolLife_column.Index, index].Value = new ToolLife();
                toolTable[toolWork_column.Index, index].Value = new ToolLife();
                if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                {
                    toolTable[toolWork_column.Index, index].Value = "0";
                }
                else
                {
                    toolTable[toolWork_column.Index, index].Value = string.Format("{0}:{1}:{2}", 0, 0, 0);
                }
                toolTable.Rows[index].ReadOnly = true;
                toolTable.Rows[index].DefaultCellStyle.BackColor = System.Drawing.Color.LightGray;

                ToolInformationItem aux_toolItem = new ToolInformationItem(16, new ToolLife(),
                                                                            true, UtilityFunctions.aliasFunction.CleaningTool, "ZCT-4D", 0, true, false, new ToolLife(), new List<long>(0));
                m_toolArchive.Add(aux_toolItem);
            }
            // Only the grid is sorted here; in the archive, the appended cleaning tool stays last
            // until the archive is next sorted by position.
            toolTable.Sort(toolPosition_column, System.ComponentModel.ListSortDirection.Ascending);
            for (int index = 0; index < GuiControlWPFList.Count; index++)       //< Get all free slot position
            {
                bool isSlotOccupied = false;
                for (int i = 0; i < m_toolArchive.Count; i++)
                {
                    if (m_toolArchive.At(i).Position == index + 1)
                    {
                        isSlotOccupied = true;
                        break;
                    }
                }
                if (isSlotOccupied == false)
                {
                    if (GuiControlWPFList.At(index).IsLocked == true)
                    {
                        GuiControlWPFList.At(index).ButtonColor = System.Drawing.Color.Gray;
                    }
                    else
                    {
                        GuiControlWPFList.At(index).ButtonColor = System.Drawing.Color.White;
                        GuiControlWPFList.At(index).IsEnabled = true;
                    }
                }
                else
                {
                    GuiControlWPFList.At(index).ButtonColor = System.Drawing.Color.Gray;

                    GuiControlWPFList.At(index).IsEnabled = false;

                }
            }
        }
        /// <summary>
        /// Gives each group of equal tools a shared colour on its Tool Type cells and buttons, and
        /// leaves lone tools white. Colours are drawn at random and removed from a copy of the
        /// palette, so different groups get different colours. Example: tools at positions 1 and 5
        /// are equal and the tool at 2 is unique, so rows 0 and 2 share one colour and row 1 stays
        /// white.
        /// </summary>
        private void SetColorTable()
        {
            m_toolArchive.Sort((int)ToolInformationList.SortEnum.SORT_BY_POSITION, true);
            UtilityFunctions.AddColorToList(ref colorList);
            List<Color> colorList_Copy = new List<Color>(colorList);

            #region Search equal tools
            List<int> alreadyUsedToolList = new List<int>();
            for (int row = 0; row < m_toolArchive.Count; row++)
            {
                // alreadyUsedToolList records the archive indexes already placed in a group, so
                // each group is coloured once, starting from its first member. The position-16 row
                // is not coloured.
                if ((alreadyUsedToolList.BinarySearch(row) < 0) && m_toolArchive.At(row).Position != 16)
                {
                    List<int> ToolTableIndex = new List<int>();
                    for (int _all = 0; _all < m_toolArchive.Count; _all++)
                    {
                        if (m_toolArchive.At(row) != null && m_toolArchive.At(row) == m_toolArchive.At(_all))
                        {
                            ToolTableIndex.Add(_all);
                            alreadyUsedToolList.Add(_all);
                        }
                    }
                    if (ToolTableIndex.Count != 0)
                    {
                        Color randomColor = Color.White;
                        if (ToolTableIndex.Count == 1)
                        {
                            toolTable.Rows[ToolTableIndex[0]].Cells[toolType_column.Index].Style.BackColor = Color.White;
                        }
                        else
                        {
                            int index = new Random().Next(colorList_Copy.Count);
                            randomColor = colorList_Copy[index];
                            colorList_Copy.RemoveAt(index);



                            for (int _all = 0; _all < ToolTableIndex.Count; _all++)
                            {
                                GuiControlWPFList.At(m_toolArchive.At(ToolTableIndex[_all]).Position - 1).ButtonColor = randomColor;
                                toolTable.Rows[ToolTableIndex[_all]].Cells[toolType_column.Index].Style.BackColor = randomColor;
                            }
                        }
                    }
                    else
                    {
                        toolTable.Rows[row].Cells[toolType_column.Index].Style.BackColor = Color.White;
                    }

                }
            }
            #endregion

        }
        /// <summary>
        /// Brings the buttons and Tool Type colours in line with the archive. A lone primary is
        /// coloured in advanced mode, keeping its cell colour or drawing an unused one, and is gray
        /// with a white cell otherwise. A primary with twins keeps or gets a colour, and a twin
        /// copies its primary's colour or draws one that both share. Empty locked positions are
        /// white in advanced mode and gray otherwise, marked IN_USE; other empty positions are
        /// white and AVAILABLE.
        /// </summary>
        private void RefreshGUI()
        {
            //Button Color

            List<Color> colorList_Copy = new List<Color>(colorList);
            /* Get colors that already exist in row */
            List<Color> alreadyUsed = new List<Color>();
            foreach (DataGridViewRow row in toolTable.Rows)
            {
                if (row.Cells[toolType_column.Index].Style.BackColor != Color.White)
                {
                    if (alreadyUsed.Find
                        (
                        delegate (Color x) { return (x == row.Cells[toolType_column.Index].Style.BackColor); }
                        )
                        == Color.Empty
                       )
                        alreadyUsed.Add(row.Cells[toolType_column.Index].Style.BackColor);
                }
            }
            List<int> alreadySetButtonColor = new List<int>();
            for (int index = 0; index < GuiControlWPFList.Count; index++)
            {
                int indexRowTable = -1;
                if ((indexRowTable = m_toolArchive.SearchToolByPosition(GuiControlWPFList.At(index).Position)) != -1)
                {
                    if (m_toolArchive.At(indexRowTable).isPrimary == true)
                    {
                        if (m_toolArchive.GetNumberOfTwinToolByGivenTool(m_toolArchive.At(indexRowTable)) == 0)   //Is Primary
                        {
                            alreadySetButtonColor.Add(indexRowTable);
                            if (UtilityFunctions.IsAdvancedModeEnabled == true)
                            {
                                ToolGUIControlWPF buttonItem = GuiControlWPFList.At(index);
                                if (toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor != Color.White)
                                {
                                    buttonItem.State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;
                                    buttonItem.ButtonColor = toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor;
                                }
                                else
                                {
                                    Color randomColor = Color.White;

                                    int rndindex = -1;
                                    do
                                    {
                                        rndindex = new Random().Next(colorList_Copy.Count);
                                        randomColor = colorList_Copy[rndindex];
                                    } while (alreadyUsed.Find(delegate (Color x) { return (x == randomColor); }) != Color.Empty);

                                    buttonItem.State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;
                                    buttonItem.ButtonColor = randomColor;
                                    toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor = randomColor;

                                }
                            }
                            else
                            {
                                GuiControlWPFList.At(index).ButtonColor = Color.Gray;
                                GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;
                                toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor = Color.White;
                            }
                        }
                        else
                        {
                            alreadySetButtonColor.Add(indexRowTable);
                            if (toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor != Color.White)
                            {
                                GuiControlWPFList.At(index).ButtonColor = toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor;
                            }
                            else
                            {
                                Color randomColor = Color.White;

                                int rndindex = -1;
                                do
                                {
                                    rndindex = new Random().Next(colorList_Copy.Count);
                                    randomColor = colorList_Copy[rndindex];
                                } while (alreadyUsed.Find(delegate (Color x) { return (x == randomColor); }) != Color.Empty);

                                GuiControlWPFList.At(index).ButtonColor = randomColor;
                                toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor = randomColor;
                            }

                            GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;


                        }
                    }
                    else
                    {
                        // Example: a primary at 2 has a blue Tool Type cell and a twin at 6, so
                        // button 6 and its row become blue. If the primary's cell were white, one
                        // new colour would go to both rows and both buttons.
                        int indexPrimary = m_toolArchive.GetPrimaryToolIndexFromTwin(m_toolArchive.At(indexRowTable));
                        if (indexPrimary != -1)
                        {
                            var guiButton_Primary = GuiControlWPFList.At(m_toolArchive.At(indexPrimary).Position - 1);
                            if (toolTable.Rows[indexPrimary].Cells[toolType_column.Index].Style.BackColor != Color.White)
                            {
                                GuiControlWPFList.At(index).ButtonColor = toolTable.Rows[indexPrimary].Cells[toolType_column.Index].Style.BackColor;
                                GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.TWIN;
                                toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor = toolTable.Rows[indexPrimary].Cells[toolType_column.Index].Style.BackColor;
                            }
                            else
                            {
                                Color randomColor = Color.White;

                                int rndindex = -1;
                                do
                                {
                                    rndindex = new Random().Next(colorList_Copy.Count);
                                    randomColor = colorList_Copy[rndindex];
                                } while (alreadyUsed.Find(delegate (Color x) { return (x == randomColor); }) != Color.Empty);

                                GuiControlWPFList.At(index).ButtonColor = randomColor;
                                GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.TWIN;
                                toolTable.Rows[indexRowTable].Cells[toolType_column.Index].Style.BackColor = randomColor;

                                guiButton_Primary.ButtonColor = randomColor;
                                guiButton_Primary.State = (int)ToolGUIControlWPF.StateEnum.PRIMARY;
                                toolTable.Rows[indexPrimary].Cells[toolType_column.Index].Style.BackColor = randomColor;
                            }
                            alreadySetButtonColor.Add(indexPrimary);
                        }
                    }
                }
                else if (GuiControlWPFList.At(index).IsLocked == true)
                {
                    if (UtilityFunctions.IsAdvancedModeEnabled == true)
                    {
                        GuiControlWPFList.At(index).ButtonColor = Color.White;
                    }
                    else
                    {
                        GuiControlWPFList.At(index).ButtonColor = Color.Gray;
                    }
                    GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.IN_USE;
                }
                else
                {
                    GuiControlWPFList.At(index).ButtonColor = Color.White;
                    GuiControlWPFList.At(index).State = (int)ToolGUIControlWPF.StateEnum.AVAILABLE;
                }
            }
            this.Refresh();
            Application.DoEvents();
        }

        /// <summary>
        /// Returns the first colour other than white or empty among the given rows, skipping the
        /// current row; returns white when there is none.
        /// </summary>
        private System.Drawing.Color GetRowColorFromArray(List<int> indexArray)
        {
            System.Drawing.Color colorReturn = System.Drawing.Color.White;
            for (int index = 0; index < indexArray.Count; index++)
            {
                if (toolTable.CurrentCell.RowIndex != indexArray[index])
                {
                    if (toolTable.Rows[indexArray[index]].Cells[toolType_column.Index].Style.BackColor != Color.White &&
                        toolTable.Rows[indexArray[index]].Cells[toolType_column.Index].Style.BackColor != Color.Empty)
                    {
                        colorReturn = toolTable.Rows[indexArray[index]].Cells[toolType_column.Index].Style.BackColor;
                        break;
                    }
                }
            }
            return colorReturn;
        }
        /// <summary>
        /// Runs the same scan as GetRowColorFromArray but reports only whether such a colour
        /// exists.
        /// </summary>
        private bool oneRowArrayIsNotWhite(List<int> indexArray)
        {
            bool bOneRowHasColor = false;
            for (int index = 0; index < indexArray.Count; index++)
            {
                if (toolTable.CurrentCell.RowIndex != indexArray[index])
                {
                    if (toolTable.Rows[indexArray[index]].Cells[toolType_column.Index].Style.BackColor != Color.White &&
                        toolTable.Rows[indexArray[index]].Cells[toolType_column.Index].Style.BackColor != Color.Empty)
                    {
                        bOneRowHasColor = true;
                        break;
                    }
                }
            }
            return bOneRowHasColor;
        }
        /// <summary>
        /// Starts from an empty archive and an empty grid before another file is loaded.
        /// </summary>
        private void RestoreValues()
        {
            m_toolArchive = new ToolInformationList();
            ResetUI();
        }
        /// <summary>
        /// Returns the first grid row whose position cell equals pos, or -1; an empty cell counts
        /// as 0.
        /// </summary>
        private int SearchIndexInTable(int pos)
        {
            int result = -1;
            for (int row = 0; row < toolTable.RowCount; row++)
            {
                if (pos == Convert.ToInt32(toolTable[toolPosition_column.Index, row].Value))
                {
                    result = row;
                    break;
                }
            }
            return result;
        }
        #endregion

        #region GUI ContextMenu
        /// <summary>
        /// Asks to save only when there are changes and the machine is reachable. Yes saves the
        /// file, and Cancel keeps the form open. Otherwise the timer is stopped, and the helper
        /// thread, which only ran SetTimer, is awaited and ended. The controller is then released,
        /// and the XML configuration is written when m_needToSaveXml is set. Application.Exit in
        /// CloseDialog also leads here.
        /// </summary>
        private void MainForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            DialogResult result = DialogResult.No;
            if (m_bNeedToSave == true && m_iMachineStatus != Int32.MaxValue &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
            {
                result = MessageBox.Show(string.Format("{0} {1}", StringTables.FileChangedMessage, StringTables.SaveBeforeExitMessage),
                                                          StringTables.FileMessage_Save, MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    UtilityFunctions.SaveFile(m_sfileName, m_toolArchive, false);
                }
            }
            if (result != DialogResult.Cancel)
            {
                if (MachineStatusTimer != null && MachineStatusThread != null)
                {
                    MachineStatusTimer.Stop();
                    MachineStatusTimer.Enabled = false;
                    do
                    { } while (MachineStatusThread.IsAlive == true);
                    MachineStatusThread.Abort();
                }

                UtilityFunctions.m_machineController.DeleteController();
                UtilityFunctions.m_machineController.FreeDefault();
                //Save Xml Config File
                if (m_needToSaveXml)
                {
                    // Writes this machine's tool list and twin list into the data manager, then
                    // writes the whole configuration file. The twin list is first rebuilt from
                    // m_toolArchive.
                    UtilityFunctions.m_DataManager.ModifyMachineToolArchiveListFromMachineName(m_sMachineName, m_toolArchive);
                    UtilityFunctions.SetTwinToolArchive(ref m_twinToolArchive, m_toolArchive);
                    UtilityFunctions.m_DataManager.ModifiyMachineTwinToolArchiveListFromMachineName(m_sMachineName, m_twinToolArchive);
                    UtilityFunctions.WriteConfigurationFile(UtilityFunctions.m_xmlDataManagerFileName);
                }
            }
            else
            {
                e.Cancel = true;
            }
        }
        /// <summary>
        /// Yes saves the file and, only when saving succeeds, runs the machine update through its
        /// button handler. That handler does not use its arguments, so null is passed.
        /// </summary>
        private void ContinueButton_Click(object sender, EventArgs e)
        {
            DialogResult result = DialogResult.None;
            if (m_bNeedToSave == true && m_iMachineStatus != Int32.MaxValue &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
            {
                result = MessageBox.Show(StringTables.UpdateBeforeExit,
                                         StringTables.WarningMessage, MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    if (UtilityFunctions.SaveFile(m_sfileName, m_toolArchive, true) == true)
                    {
                        UpdateMachine_Button_Click(null, null);
                        m_bNeedToSave = false;
                    }

                }
                else if (result == DialogResult.No)
                {
                    // Answered once: closing does not ask again.
                    m_bNeedToSave = false;
                }

            }
            // The form closes unless the prompt was cancelled.
            if (result != DialogResult.Cancel)
            {
                // CloseDialog receives m_needToSaveXml, so an earlier update or options change is
                // written to the configuration on the way out.
                CloseDialog(m_needToSaveXml);
            }
        }
        /// <summary>
        /// Ends any pending move and refuses a 17th row, then lets AddToolDialog pick tools. The
        /// dialog receives the grid by reference and the indexes of the columns it needs. Added
        /// tools are appended to the archive, and then grid and archive are re-sorted, refilled and
        /// recoloured.
        /// </summary>
        private void addTool_Button_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
            if (toolTable.Rows.Count == 16)
            {
                MessageBox.Show(StringTables.ToolTableMessage_CantAddMoreThan16Tools, StringTables.ToolAdministrator_Title);
                return;
            }

            AddToolDialog SelectTools_dialog = new AddToolDialog(m_sfileName, m_sMachineName, m_sMaterialName, m_toolArchive, ref toolTable,
                                                                 new List<int> { toolPosition_column.Index, toolName_column.Index, toolType_column.Index, toolMaterial_column.Index, toolLife_column.Index, toolWork_column.Index });

            if (SelectTools_dialog.ShowDialog() == DialogResult.OK)
            {
                foreach (ToolInformationItem tool in SelectTools_dialog._AddedToolList)
                {
                    m_toolArchive.Add(tool);
                }

                if (SelectTools_dialog._AddedToolList.Count > 0)
                {
                    m_bNeedToSave = true;
                    UpdateMachine_Button.Enabled = true;
                    toolTable.Sort(toolPosition_column, System.ComponentModel.ListSortDirection.Ascending);
                    m_toolArchive.Sort((int)ToolInformationList.SortEnum.SORT_BY_POSITION, true);
                    setGui();
                    RefreshGUI();
                }
            }
        }
        /// <summary>
        /// Adds a twin of the selected tool at a free position chosen in SlotSelection. The table
        /// must have fewer than 16 rows, a row must be selected, and the position-16 row cannot be
        /// duplicated. The copy is New and non-primary, with zero work time and the source's
        /// diameter. It is appended to archive and grid, then committed through
        /// toolTable_CellEndEdit so twin values, colours and locks are recomputed.
        /// </summary>
        private void duplicateTool_Button_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
            #region Error avoiding
            if (toolTable.Rows.Count == 16)
            {
                MessageBox.Show(StringTables.ToolTableMessage_CantAddMoreThan16Tools, StringTables.ToolAdministrator_Title);
                return;
            }
            if (toolTable.SelectedCells.Count == 0)
            {
                MessageBox.Show(StringTables.SelectToolMessage, StringTables.ToolAdministrator_Title);
                return;
            }
            if (0 == string.Compare(toolTable[toolPosition_column.Index, toolTable.SelectedCells[0].RowIndex].Value.ToString(), "16", true))
            {
                MessageBox.Show(StringTables.SelectToolMessage, StringTables.ToolAdministrator_Title);
                return;
            }
            #endregion
            SlotSelection SlotSelection_dialog = new SlotSelection();
            List<int> freePositions = getAllFreeSlotPositions();
            for (int iIndex = 0; iIndex < freePositions.Count; iIndex++)
            {
                SlotSelection_dialog.AddAvailableSlots(freePositions[iIndex]);
            }

            if (SlotSelection_dialog.ShowDialog() == DialogResult.OK)
            {
                int newPosition = SlotSelection_dialog.Slot;
                ToolInformationItem duplicatedTool = new ToolInformationItem();
                duplicatedTool = GetToolInfoFromTableRow(toolTable.Rows[toolTable.SelectedCells[0].RowIndex]);
                duplicatedTool.WorkTime = m_toolArchive.At(toolTable.SelectedCells[0].RowIndex).WorkTime;

                // A group that already holds 3 twins gets no more, with the same message
                // CellEndEdit shows.
                if (m_toolArchive.GetNumberOfTwinToolByGivenTool(duplicatedTool) < 3)
                {
                    duplicatedTool.New = true;
                    duplicatedTool.Position = newPosition;
                    duplicatedTool.WorkTime = new ToolLife();
                    duplicatedTool.Diameter = m_toolArchive.At(toolTable.SelectedCells[0].RowIndex).Diameter;
                    duplicatedTool.isPrimary = false;
                    int indexNewRowInTable = toolTable.Rows.Add();
                    m_toolArchive.Add(duplicatedTool, true);
                    // GetLastRow(None) returns the index of the last row, the one just added.
                    SetToolInformationInTableRow(toolTable.Rows.GetLastRow(DataGridViewElementStates.None), duplicatedTool);
                    RefreshGUI();
                    toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, indexNewRowInTable));
                    m_bNeedToSave = true;
                    if (m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                        m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
                        UpdateMachine_Button.Enabled = true;
                }
                else
                {
                    MessageBox.Show(StringTables.TwinToolMessage_MajorThan, StringTables.ToolAdministrator_Title);
                    return;
                }


            }
        }
        /// <summary>
        /// Removes the selected tool. A lone tool or a twin disappears from grid and archive.
        /// Removing the primary of a group removes every member, with each grid row found by its
        /// position. Example: with a primary at 2 and twins at 6 and 9, removing 2 removes all
        /// three rows, while removing 6 removes only that row. For the position-16 row nothing is
        /// removed, but the redraw and flags below still run.
        /// </summary>
        private void removeTool_Button_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
            if (toolTable.SelectedCells.Count == 0)
            {
                MessageBox.Show(StringTables.SelectToolMessage, StringTables.ToolAdministrator_Title);
                return;
            }
            int toolArchiveIndex = toolTable.SelectedCells[0].RowIndex;
            if (Convert.ToString(toolTable[toolPosition_column.Index, toolArchiveIndex].Value) != "16")
            {
                List<int> Indexes = m_toolArchive.GetIndexesOfTwinToolsByGivenTool(m_toolArchive.At(toolArchiveIndex));
                // && binds tighter than ||, so the selected row is removed at once when it is a
                // non-primary member of a group or when it has no twins.
                if (Indexes.Count > 1 && m_toolArchive.At(toolArchiveIndex).isPrimary == false
                    || Indexes.Count == 1)
                {
                    toolTable.Rows.RemoveAt(toolArchiveIndex);
                    toolTable.ClearSelection();
                }

                if (Indexes.Count == 1)
                {
                    m_toolArchive.RemoveAt(toolArchiveIndex);
                }
                else
                {
                    bool bWasPrimaryRemoved = false;
                    if (m_toolArchive.At(toolArchiveIndex).isPrimary == true)
                    {
                        bWasPrimaryRemoved = true;
                        // The members are collected first, because removing them from the archive
                        // shifts the indexes in Indexes.
                        ToolInformationList gotRemovedIndexPaired = new ToolInformationList();
                        for (int index = 0; index < Indexes.Count; index++)
                        {
                            gotRemovedIndexPaired.Add(m_toolArchive.At(Indexes[index]));
                        }
                        for (int index = 0; index < gotRemovedIndexPaired.Count; index++)
                        {
                            int indexTableRow = -1;
                            ToolInformationItem item = gotRemovedIndexPaired.At(index);

                            #region remove table row
                            for (int _all = 0; _all < toolTable.Rows.Count; _all++)
                            {
                                if (Convert.ToInt32(toolTable[toolPosition_column.Index, _all].Value) == item.Position)
                                {
                                    indexTableRow = _all;
                                    break;
                                }
                            }
                            if (indexTableRow != -1)
                            {
                                toolTable.Rows.RemoveAt(indexTableRow);
                            }
                            #endregion

                            //Finally remove archive element
                            m_toolArchive.Remove(item);

                        }

                        toolTable.ClearSelection();
                    }
                    else
                    {
                        m_toolArchive.RemoveAt(toolArchiveIndex);
                        ToolInformationItem auxTool = new ToolInformationItem();
                        for (int i = 0; i < Indexes.Count; i++)
                        {
                            if (toolArchiveIndex != Indexes[i])
                            {
                                if (m_toolArchive.At(Indexes[i]).isPrimary == false && bWasPrimaryRemoved == true)
                                {
                                    auxTool = m_toolArchive.At(Indexes[i]);
                                    auxTool.ID = m_toolArchive.At(toolArchiveIndex).ID;
                                    auxTool.IsChanged = m_toolArchive.At(toolArchiveIndex).IsChanged;
                                    auxTool.isPrimary = m_toolArchive.At(toolArchiveIndex).isPrimary;
                                    auxTool.Material = m_toolArchive.At(toolArchiveIndex).Material;
                                    auxTool.Name = m_toolArchive.At(toolArchiveIndex).Name;
                                    auxTool.New = m_toolArchive.At(toolArchiveIndex).New;
                                    auxTool.ProgrammedLife = m_toolArchive.At(toolArchiveIndex).ProgrammedLife;
                                    m_toolArchive.RemoveAt(toolArchiveIndex);
                                    break;
                                }
                            }
                        }

                    }

                }

            }
            // setGui and RefreshGUI redraw from the reduced archive. The change is marked unsaved,
            // and Update machine is enabled unless the machine is offline or in error.
            setGui();
            RefreshGUI();
            m_bNeedToSave = true;
            if (m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
                UpdateMachine_Button.Enabled = true;
        }
        /// <summary>
        /// A double click during a pending move ends the move and commits for the clicked cell.
        /// </summary>
        private void toolTable_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, e);
            }
        }

        /// <summary>
        /// Decides which cells may be typed into: position and tool type never, since positions
        /// change through the buttons, and material, name and diameter only in advanced mode. Life
        /// and Work cells open ToolLifeDialog instead. On OK, the new life and work are written
        /// into the row in the current work format and committed through toolTable_CellEndEdit.
        /// </summary>
        private void toolTable_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.ColumnIndex == toolPosition_column.Index)
            {
                e.Cancel = true;
                Refresh();
                return;
            }
            if (e.ColumnIndex == toolMaterial_column.Index)
            {
                if (UtilityFunctions.IsAdvancedModeEnabled == false)
                {
                    e.Cancel = true;
                    return;
                }
            }
            else if (e.ColumnIndex == toolName_column.Index)
            {
                if (UtilityFunctions.IsAdvancedModeEnabled == false)
                {
                    e.Cancel = true;
                    return;
                }
            }
            else if (e.ColumnIndex == toolDiameter_column.Index)
            {
                if (UtilityFunctions.IsAdvancedModeEnabled == false)
                {
                    e.Cancel = true;
                    return;
                }
            }
            else if (e.ColumnIndex == toolType_column.Index)
            {
                e.Cancel = true;
                return;
            }

            if (e.ColumnIndex == toolLife_column.Index ||
                e.ColumnIndex == toolWork_column.Index)
            {
                if (m_selPosStruct.isInSelectionMode == true)
                {
                    m_selPosStruct.isInSelectionMode = false;
                    toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex));
                }
                // The dialog receives the advanced-mode flag and the archive entry for the row.
                ToolLifeDialog LifeTime_Dialog = new ToolLifeDialog(UtilityFunctions.IsAdvancedModeEnabled);
                LifeTime_Dialog.SetToolInfo(m_toolArchive.At(e.RowIndex));
                if (DialogResult.OK == LifeTime_Dialog.ShowDialog(this))
                {
                    ToolInformationItem aux = new ToolInformationItem();
                    LifeTime_Dialog.GetToolInfo(aux);

                    toolTable[toolLife_column.Index, e.RowIndex].Value = aux.ProgrammedLife;
                    if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                    {
                        toolTable[toolWork_column.Index, e.RowIndex].Value = double.Parse(string.Format("{0:N2}",
                                                                                UtilityFunctions.getPercentageFromWorkTimeByGivenTool(aux)));
                    }
                    else
                    {
                        toolTable[toolWork_column.Index, e.RowIndex].Value = string.Format("{0}:{1}:{2}",
                                                                                aux.WorkTime.Hours,
                                                                                aux.WorkTime.Minutes,
                                                                                aux.WorkTime.Seconds);
                    }
                    toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex));
                    m_bNeedToSave = true;
                }
            }
        }
        /// <summary>
        /// A click anywhere else ends a pending move without choosing a target. Selection mode is
        /// cleared and toolTable_CellEndEdit runs for row 0, column 0, which rebuilds the archive
        /// and buttons and removes the green highlight; the selected tool keeps its position. The
        /// click handlers below do the same for other controls.
        /// </summary>
        private void toolTable_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        /// <summary>
        /// Same cancellation as toolTable_CellClick, for a click on the form background.
        /// </summary>
        private void MainForm_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        /// <summary>
        /// Same cancellation for a click on the status panel.
        /// </summary>
        private void StatusPanel_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        /// <summary>
        /// Same cancellation for a click on the menu strip.
        /// </summary>
        private void mainMenuStrip_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void FileMenu_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void MachineStatusLabel_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void machineStatusInfo_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void operationStatusLabel_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void operationStatusInfo_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        /// <summary>
        /// Same cancellation for a click on the empty part of the button panel.
        /// </summary>
        private void buttonPanel_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }

        private void toolTable_Click(object sender, EventArgs e)
        {
            if (m_selPosStruct.isInSelectionMode == true)
            {
                m_selPosStruct.isInSelectionMode = false;
                toolTable_CellEndEdit(sender, new DataGridViewCellEventArgs(0, 0));
            }
        }
        /// <summary>
        /// Intercepts one exact Keys combination, the bitwise OR shown, and only while no test
        /// dialog is open. It asks for a password and shows the test dialog on OK. Returning true
        /// consumes the keystroke; any other key goes to the base handling.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if(keyData == (Keys.Control | Keys.Alt | Keys.Back | Keys.MButton | Keys.LButton) && UtilityFunctions.isTestDialogShown == false)
            {
                PasswordDialog passwordDlg = new PasswordDialog();
                if (passwordDlg.ShowDialog() == DialogResult.OK)
                {
                    TestDialog testDlg = new TestDialog();
                    testDlg.Show();
                }
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// The options dialog is told whether position 15 holds a tool. It returns the edited
        /// configuration through its out argument, which replaces UtilityFunctions.m_DataManager,
        /// and ReloadOptions then applies it.
        /// </summary>
        private void optionsMenuItem_Click(object sender, EventArgs e)
        {
            bool isRemovableSlot = m_toolArchive.SearchToolByPosition(15) != -1;
            OptionsDialog options = new OptionsDialog();
            options.SetConfiguration(UtilityFunctions.m_DataManager, isRemovableSlot);
            options.ShowDialog();
            options.GetConfiguration(out UtilityFunctions.m_DataManager);
            ReloadOptions();
        }

        /// <summary>
        /// Applies the new options. It recolours buttons and Tool Type cells from the new palette,
        /// applies the slot lock, and reformats the Work cells and header for the chosen work
        /// display. m_needToSaveXml is set so the options are saved on close.
        /// </summary>
        private void ReloadOptions()
        {

            List<Color> auxColorlist = new List<Color>();

            for (int index = 0; index < UtilityFunctions.m_DataManager.m_ConfigurationItems.ColorList.Count(); index++)
            {
                auxColorlist.Add(UtilityFunctions.m_DataManager.m_ConfigurationItems.ColorList[index]);
            }


            for (int index = 0; index < GuiControlWPFList.Count; index++)
            {
                // A coloured button whose colour sits at index i of the old palette gets entry i
                // of the new palette; gray and white buttons are left alone. Example: a button
                // showing old entry 3 now shows new entry 3, and so does its tool's Tool Type
                // cell.
                if (GuiControlWPFList.At(index).ButtonColor != Color.Gray && GuiControlWPFList.At(index).ButtonColor != Color.White)
                {
                    for (int color = 0; color < colorList.Count; color++)
                    {
                        if (colorList[color] == GuiControlWPFList.At(index).ButtonColor)
                        {
                            GuiControlWPFList.At(index).ButtonColor = auxColorlist[color];
                            GuiControlWPFList.At(index).RoundButtonWPF.SetBackgroundColor(auxColorlist[color].A, auxColorlist[color].R, auxColorlist[color].G, auxColorlist[color].B);
                            int indexOfTool = m_toolArchive.SearchToolByPosition(GuiControlWPFList.At(index).Position);
                            toolTable[toolType_column.Index, indexOfTool].Style.BackColor = auxColorlist[color];
                        }
                    }
                }
            }
            colorList.Clear();
            colorList = new List<Color>(auxColorlist);

            GuiControlWPFList.Last().IsLocked = UtilityFunctions.m_DataManager.m_ConfigurationItems.lockSlot;
            // Turning lockSlot on while position 15 holds a tool removes that tool from the
            // archive and its row from the grid.
            if (m_toolArchive.SearchToolByPosition(15) != -1 && UtilityFunctions.m_DataManager.m_ConfigurationItems.lockSlot == true)
            {
                m_toolArchive.RemoveAt(m_toolArchive.SearchToolByPosition(15));
                for (int row = 0; row < toolTable.Rows.Count; row++)
                {
                    if (toolTable[toolPosition_column.Index, row].Value.ToString() == "15")
                    {
                        toolTable.Rows.RemoveAt(row);
                        toolTable.ClearSelection();
                    }

                }
            }

            // Rewrites each Work cell from the archive entry at the same index, as a two-decimal
            // percentage or "h:m:s" text.
            for (int index = 0; index < m_toolArchive.Count; index++)
            {
                if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
                {
                    toolTable[toolWork_column.Index, index].Value = double.Parse(string.Format("{0:N2}",
                                                                                UtilityFunctions.getPercentageFromWorkTimeByGivenTool(m_toolArchive.At(index))));
                }
                else
                {
                    toolTable[toolWork_column.Index, index].Value = string.Format("{0}:{1}:{2}",
                                                                                m_toolArchive.At(index).WorkTime.Hours,
                                                                                m_toolArchive.At(index).WorkTime.Minutes,
                                                                                m_toolArchive.At(index).WorkTime.Seconds);
                }
            }
            if (UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage == true)
            {
                toolWork_column.HeaderText = StringTables.MainDialog_ToolTable_WorkHeaderText_Percentage;
                toolWork_column.AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader;

            }
            else
            {
                toolWork_column.HeaderText = StringTables.MainDialog_ToolTable_WorkHeaderText_HourMinutes;
                toolWork_column.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            }

            m_needToSaveXml = true;
            this.Refresh();
        }

        /// <summary>
        /// Shared exit. When there are changes and the machine is reachable, it offers to save the
        /// file and update the machine, and Cancel returns without closing. Otherwise the
        /// configuration is written if requested, the timer stopped, the helper thread ended and
        /// the controller released. Finally Application.Exit is called, which also raises
        /// MainForm_FormClosing.
        /// </summary>
        private void CloseDialog(bool saveConfiguration)
        {
            DialogResult result = DialogResult.No;
            if (m_bNeedToSave == true && m_iMachineStatus != Int32.MaxValue &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE) &&
                m_iMachineStatus != UtilityFunctions.m_machineController.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_ERROR))
            {
                result = MessageBox.Show(StringTables.UpdateBeforeExit,
                                         StringTables.WarningMessage, MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    UtilityFunctions.SaveFile(m_sfileName, m_toolArchive, true);
                    UpdateMachine_Button_Click(null, null);
                }
            }
            if (result != DialogResult.Cancel)
            {
                #region Save Xml Config File
                if (saveConfiguration)
                {
                    UtilityFunctions.m_DataManager.ModifyMachineToolArchiveListFromMachineName(m_sMachineName, m_toolArchive);
                    UtilityFunctions.SetTwinToolArchive(ref m_twinToolArchive, m_toolArchive);
                    UtilityFunctions.m_DataManager.ModifiyMachineTwinToolArchiveListFromMachineName(m_sMachineName, m_twinToolArchive);
                    UtilityFunctions.WriteConfigurationFile(UtilityFunctions.m_xmlDataManagerFileName);
                }
                #endregion

                #region Desactivate MachineStatusTimer
                if (MachineStatusTimer != null && MachineStatusThread != null)
                {
                    MachineStatusTimer.Stop();
                    MachineStatusTimer.Enabled = false;
                    MachineStatusThread.Abort();
                    do
                    { } while (MachineStatusThread.IsAlive == true);
                }
                #endregion
                UtilityFunctions.m_machineController.DeleteController();
                UtilityFunctions.m_machineController.FreeDefault();
               
                Application.Exit();
            }
        }

        #region ContextMenu

        /// <summary>
        /// An empty handler stops the DataGridView from showing its default error dialog when a
        /// cell value cannot be formatted or parsed, for example a combo box value missing from
        /// Items.
        /// </summary>
        private void toolTable_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// CheckOnClick has already flipped Checked when Click fires, so the handler reads the new
        /// state. It shows or hides the column, mirrors the state into the header context menu and
        /// stores it in the configuration.
        /// </summary>
        private void diameterToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (diameterToolStripMenuItem.Checked)
            {
                toolDiameter_column.Visible = true;
                diameterContextMenuToolStripMenuItem.Checked = true;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible = true;
            }
            else
            {
                toolDiameter_column.Visible = false;
                diameterContextMenuToolStripMenuItem.Checked = false;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible = false;
            }
        }

        /// <summary>
        /// Mirror of diameterToolStripMenuItem_Click for the header context menu, keeping the Tools
        /// menu item in step.
        /// </summary>
        private void diameterContextMenuToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (diameterContextMenuToolStripMenuItem.Checked)
            {
                toolDiameter_column.Visible = true;
                diameterToolStripMenuItem.Checked = true;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible = true;
            }
            else
            {
                toolDiameter_column.Visible = false;
                diameterToolStripMenuItem.Checked = false;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnDiameterVisible = false;
            }
        }

        /// <summary>
        /// Same pattern for the Name column, starting from the Tools menu item.
        /// </summary>
        private void nameToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (nameToolStripMenuItem.Checked)
            {
                toolName_column.Visible = true;
                nameContextMenuToolStripMenuItem.Checked = true;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible = true;
            }
            else
            {
                toolName_column.Visible = false;
                nameContextMenuToolStripMenuItem.Checked = false;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible = false;
            }
        }
        /// <summary>
        /// Same pattern for the Name column, starting from the header context menu.
        /// </summary>
        private void nameContextMenuToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (nameContextMenuToolStripMenuItem.Checked)
            {
                toolName_column.Visible = true;
                nameToolStripMenuItem.Checked = true;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible = true;
            }
            else
            {
                this.toolName_column.Visible = false;
                nameToolStripMenuItem.Checked = false;
                UtilityFunctions.m_DataManager.m_ConfigurationItems.columnNameVisible = false;
            }
        }
        #endregion
        #endregion


    }
}
