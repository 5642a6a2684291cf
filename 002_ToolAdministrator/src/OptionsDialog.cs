/*
 * Builds a modal options dialog that edits a shared configuration object: 15 colour slots and two
 * yes/no flags, the slot lock and percentage display. The constructor creates the controls,
 * applies localized texts and orders the colour buttons into a list. The caller must then call
 * SetConfiguration, which keeps the configuration reference and fills the controls from it. Colour
 * picks change only button colours; OK_Button_Click copies the controls back into the same object,
 * and Cancel closes without writing anything.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace ToolAdministrator
{
    public class OptionsDialog : Form
    {
        #region Members
        /// <summary>
        /// Holds ColorButton_1 to ColorButton_15 in that order, so list index i pairs with
        /// ColorList[i] both when loading and when saving.
        /// </summary>
        private List<Button> m_colorButtonList = new List<Button>();
        /// <summary>
        /// Set by SetConfiguration; when true, OK asks for confirmation before the slot lock is
        /// switched on.
        /// </summary>
        private bool m_toolIn15Position = false;
        /// <summary>
        /// Holds lockSlot as it was when SetConfiguration ran, so OK can tell an off-to-on change
        /// from a lock that was already on.
        /// </summary>
        private bool m_lockSlotStartValue;

        /// <summary>
        /// Holds the caller's object rather than a copy, so OK edits it in place; it stays null
        /// until SetConfiguration runs.
        /// </summary>
        private XMLDataManager m_optionsData;

        #endregion

        #region Controls

        private System.ComponentModel.IContainer components = null;
        private Button OK_Button;
        private Button Cancel_Button;
        private GroupBox colorList_groupBox;
        private Button ColorButton_15;
        private Button ColorButton_14;
        private Button ColorButton_13;
        private Button ColorButton_12;
        private Label ColorLabel_15;
        private Label ColorLabel_14;
        private Label ColorLabel_13;
        private Label ColorLabel_12;
        private Label ColorLabel_11;
        private Button ColorButton_11;
        private Button ColorButton_10;
        private Button ColorButton_9;
        private Button ColorButton_8;
        private Button ColorButton_7;
        private Label ColorLabel_10;
        private Label ColorLabel_9;
        private Label ColorLabel_8;
        private Label ColorLabel_7;
        private Label ColorLabel_6;
        private Button ColorButton_6;
        private Button ColorButton_5;
        private Button ColorButton_4;
        private Button ColorButton_3;
        private Button ColorButton_2;
        private Label ColorLabel_5;
        private Label ColorLabel_4;
        private Label ColorLabel_3;
        private Label ColorLabel_2;
        private Label ColorLabel_1;
        private Button ColorButton_1;
        private GroupBox general_groupBox;
        private Panel panel2;
        private RadioButton generalLockSlotNO_radioButton;
        private RadioButton generalLockSlotYES_radioButton;
        private Label generalLockSlot_label;
        private Panel panel1;
        private RadioButton generalShowPercentageNO_radioButton;
        private RadioButton generalShowPercentageYES_radioButton;
        private Label generalShowPercentage_label;

        #endregion

        #region Constructor

        public OptionsDialog()
        {
            // SetUIStrings and SetButtonToList both use controls that exist only after this call.
            InitializeComponent();
            SetUIStrings();
            SetButtonToList();
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Adds to the list without clearing it, so each call appends 15 more entries; the
        /// constructor calls it once.
        /// </summary>
        public void SetButtonToList()
        {
            m_colorButtonList.Add(ColorButton_1);
            m_colorButtonList.Add(ColorButton_2);
            m_colorButtonList.Add(ColorButton_3);
            m_colorButtonList.Add(ColorButton_4);
            m_colorButtonList.Add(ColorButton_5);
            m_colorButtonList.Add(ColorButton_6);
            m_colorButtonList.Add(ColorButton_7);
            m_colorButtonList.Add(ColorButton_8);
            m_colorButtonList.Add(ColorButton_9);
            m_colorButtonList.Add(ColorButton_10);
            m_colorButtonList.Add(ColorButton_11);
            m_colorButtonList.Add(ColorButton_12);
            m_colorButtonList.Add(ColorButton_13);
            m_colorButtonList.Add(ColorButton_14);
            m_colorButtonList.Add(ColorButton_15);
        }

        /// <summary>
        /// Stores the reference before SetUi runs, because SetUi reads every value from
        /// m_optionsData.
        /// </summary>
        public void SetConfiguration(XMLDataManager inConfiguration, bool toolIn15Position = false)
        {
            m_optionsData = inConfiguration;
            m_toolIn15Position = toolIn15Position;
            m_lockSlotStartValue = m_optionsData.m_ConfigurationItems.lockSlot;
            SetUi();
        }

        /// <summary>
        /// Returns the same object that SetConfiguration received, so the caller already sees OK's
        /// changes through its own reference.
        /// </summary>
        public void GetConfiguration(out XMLDataManager outConfiguration)
        {
            outConfiguration = m_optionsData;
        }

        #endregion

        #region Private methods

        private void SetUi()
        {
            List<System.Drawing.Color> colorList = new List<System.Drawing.Color>();
            UtilityFunctions.AddColorToList(ref colorList);

            // The loop count comes from the list that AddColorToList fills, so ColorList and
            // m_colorButtonList each need at least that many entries.
            for (int i = 0; i < colorList.Count; ++i)
            {
                m_colorButtonList[i].BackColor = m_optionsData.m_ConfigurationItems.ColorList[i];
            }

            // Both radio buttons are set explicitly, so the pair always matches the stored flag.
            if (m_optionsData.m_ConfigurationItems.lockSlot == true)
            {
                generalLockSlotYES_radioButton.Checked = true;
                generalLockSlotNO_radioButton.Checked = false;
            }
            else
            {
                generalLockSlotYES_radioButton.Checked = false;
                generalLockSlotNO_radioButton.Checked = true;
            }

            if (m_optionsData.m_ConfigurationItems.showPercentage == true)
            {
                generalShowPercentageYES_radioButton.Checked = true;
                generalShowPercentageNO_radioButton.Checked = false;
            }
            else
            {
                generalShowPercentageYES_radioButton.Checked = false;
                generalShowPercentageNO_radioButton.Checked = true;
            }
        }

        /// <summary>
        /// Replaces the designer texts with localized ones; the OK text and the numbered colour
        /// labels keep their designer text.
        /// </summary>
        private void SetUIStrings()
        {
            this.Text = Languages.StringTables.OptionsPage_Title;
            colorList_groupBox.Text = Languages.StringTables.OptionsPage_ColorListGroupBox;
            Cancel_Button.Text = Languages.StringTables.CancelString;
            general_groupBox.Text = Languages.StringTables.OptionsPage_GeneralString;
            generalLockSlot_label.Text = Languages.StringTables.OptionsPage_LockSlotLabel;
            generalLockSlotYES_radioButton.Text = Languages.StringTables.YesString;
            generalLockSlotNO_radioButton.Text = Languages.StringTables.NoString;
            generalShowPercentage_label.Text = Languages.StringTables.OptionsPage_ShowPercentageLabel;
            generalShowPercentageYES_radioButton.Text = Languages.StringTables.YesString;
            generalShowPercentageNO_radioButton.Text = Languages.StringTables.NoString;
        }

        /// <summary>
        /// Example: lockSlot starts false, m_toolIn15Position is true and the user picks Yes, so a
        /// Yes/No box appears. Answering No returns before anything is saved or DialogResult is
        /// set, so the dialog stays open and the user can change the choice.
        /// </summary>
        private void OK_Button_Click(object sender, EventArgs e)
        {
            if (m_toolIn15Position)
            {
                if (generalLockSlotYES_radioButton.Checked && m_lockSlotStartValue != generalLockSlotYES_radioButton.Checked)
                {
                    if (MessageBox.Show(Languages.StringTables.OptionsPage_ToolIn15Position_ConfirmRemoveTool, "", MessageBoxButtons.YesNo) == DialogResult.No)
                    {
                        return;
                    }
                }
            }

            // The bound here is the button count, 15, so ColorList needs at least 15 entries.
            for (int i = 0; i < m_colorButtonList.Count; ++i)
            {
                m_optionsData.m_ConfigurationItems.ColorList[i] = m_colorButtonList[i].BackColor;
            }

            m_optionsData.m_ConfigurationItems.lockSlot = generalLockSlotYES_radioButton.Checked;
            m_optionsData.m_ConfigurationItems.showPercentage = generalShowPercentageYES_radioButton.Checked;
            // Setting DialogResult closes a modal form, so the close happens only after all values
            // are written.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// All fifteen colour buttons share this handler, and sender identifies which one was
        /// clicked. The picker opens on the button's current colour, and cancelling it leaves that
        /// colour unchanged.
        /// </summary>
        private void ColorButton_Click(object sender, EventArgs e)
        {
            System.Drawing.Color color;

            Button button = sender as Button;
            color = button.BackColor;

            ColorDialog colorDialog = new ColorDialog();
            colorDialog.Color = color;
            colorDialog.FullOpen = true;

            if (colorDialog.ShowDialog() == DialogResult.OK)
            {
                button.BackColor = colorDialog.Color;
            }
        }

        #endregion

        #region Designer

        /// <summary>
        /// Standard Windows Forms disposal of designer components.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout; Cancel_Button's DialogResult of Cancel closes the dialog without
        /// running any of this class's save code.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OptionsDialog));
            this.OK_Button = new Button();
            this.Cancel_Button = new Button();
            this.colorList_groupBox = new GroupBox();
            this.ColorButton_15 = new Button();
            this.ColorButton_14 = new Button();
            this.ColorButton_13 = new Button();
            this.ColorButton_12 = new Button();
            this.ColorLabel_15 = new Label();
            this.ColorLabel_14 = new Label();
            this.ColorLabel_13 = new Label();
            this.ColorLabel_12 = new Label();
            this.ColorLabel_11 = new Label();
            this.ColorButton_11 = new Button();
            this.ColorButton_10 = new Button();
            this.ColorButton_9 = new Button();
            this.ColorButton_8 = new Button();
            this.ColorButton_7 = new Button();
            this.ColorLabel_10 = new Label();
            this.ColorLabel_9 = new Label();
            this.ColorLabel_8 = new Label();
            this.ColorLabel_7 = new Label();
            this.ColorLabel_6 = new Label();
            this.ColorButton_6 = new Button();
            this.ColorButton_5 = new Button();
            this.ColorButton_4 = new Button();
            this.ColorButton_3 = new Button();
            this.ColorButton_2 = new Button();
            this.ColorLabel_5 = new Label();
            this.ColorLabel_4 = new Label();
            this.ColorLabel_3 = new Label();
            this.ColorLabel_2 = new Label();
            this.ColorLabel_1 = new Label();
            this.ColorButton_1 = new Button();
            this.general_groupBox = new GroupBox();
            this.panel2 = new Panel();
            this.generalLockSlotNO_radioButton = new RadioButton();
            this.generalLockSlotYES_radioButton = new RadioButton();
            this.generalLockSlot_label = new Label();
            this.panel1 = new Panel();
            this.generalShowPercentageNO_radioButton = new RadioButton();
            this.generalShowPercentageYES_radioButton = new RadioButton();
            this.generalShowPercentage_label = new Label();
            this.colorList_groupBox.SuspendLayout();
            this.general_groupBox.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // OK_Button
            // 
            this.OK_Button.Location = new System.Drawing.Point(269, 210);
            this.OK_Button.Name = "OK_Button";
            this.OK_Button.Size = new System.Drawing.Size(60, 23);
            this.OK_Button.TabIndex = 0;
            this.OK_Button.Text = "OK";
            this.OK_Button.UseVisualStyleBackColor = true;
            this.OK_Button.Click += new EventHandler(this.OK_Button_Click);
            // 
            // Cancel_Button
            // 
            this.Cancel_Button.DialogResult = DialogResult.Cancel;
            this.Cancel_Button.Location = new System.Drawing.Point(335, 210);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new System.Drawing.Size(59, 23);
            this.Cancel_Button.TabIndex = 1;
            this.Cancel_Button.Text = "Cancel";
            this.Cancel_Button.UseVisualStyleBackColor = true;
            // 
            // colorList_groupBox
            // 
            this.colorList_groupBox.Controls.Add(this.ColorButton_15);
            this.colorList_groupBox.Controls.Add(this.ColorButton_14);
            this.colorList_groupBox.Controls.Add(this.ColorButton_13);
            this.colorList_groupBox.Controls.Add(this.ColorButton_12);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_15);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_14);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_13);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_12);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_11);
            this.colorList_groupBox.Controls.Add(this.ColorButton_11);
            this.colorList_groupBox.Controls.Add(this.ColorButton_10);
            this.colorList_groupBox.Controls.Add(this.ColorButton_9);
            this.colorList_groupBox.Controls.Add(this.ColorButton_8);
            this.colorList_groupBox.Controls.Add(this.ColorButton_7);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_10);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_9);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_8);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_7);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_6);
            this.colorList_groupBox.Controls.Add(this.ColorButton_6);
            this.colorList_groupBox.Controls.Add(this.ColorButton_5);
            this.colorList_groupBox.Controls.Add(this.ColorButton_4);
            this.colorList_groupBox.Controls.Add(this.ColorButton_3);
            this.colorList_groupBox.Controls.Add(this.ColorButton_2);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_5);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_4);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_3);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_2);
            this.colorList_groupBox.Controls.Add(this.ColorLabel_1);
            this.colorList_groupBox.Controls.Add(this.ColorButton_1);
            this.colorList_groupBox.Location = new System.Drawing.Point(12, 92);
            this.colorList_groupBox.Name = "colorList_groupBox";
            this.colorList_groupBox.Size = new System.Drawing.Size(382, 112);
            this.colorList_groupBox.TabIndex = 7;
            this.colorList_groupBox.TabStop = false;
            this.colorList_groupBox.Text = "Color List";
            // 
            // ColorButton_15
            // 
            this.ColorButton_15.Location = new System.Drawing.Point(337, 77);
            this.ColorButton_15.Name = "ColorButton_15";
            this.ColorButton_15.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_15.TabIndex = 33;
            this.ColorButton_15.UseVisualStyleBackColor = true;
            this.ColorButton_15.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_14
            // 
            this.ColorButton_14.Location = new System.Drawing.Point(264, 77);
            this.ColorButton_14.Name = "ColorButton_14";
            this.ColorButton_14.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_14.TabIndex = 32;
            this.ColorButton_14.UseVisualStyleBackColor = true;
            this.ColorButton_14.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_13
            // 
            this.ColorButton_13.Location = new System.Drawing.Point(183, 77);
            this.ColorButton_13.Name = "ColorButton_13";
            this.ColorButton_13.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_13.TabIndex = 31;
            this.ColorButton_13.UseVisualStyleBackColor = true;
            this.ColorButton_13.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_12
            // 
            this.ColorButton_12.Location = new System.Drawing.Point(105, 77);
            this.ColorButton_12.Name = "ColorButton_12";
            this.ColorButton_12.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_12.TabIndex = 30;
            this.ColorButton_12.UseVisualStyleBackColor = true;
            this.ColorButton_12.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorLabel_15
            // 
            this.ColorLabel_15.AutoSize = true;
            this.ColorLabel_15.Location = new System.Drawing.Point(309, 82);
            this.ColorLabel_15.Name = "ColorLabel_15";
            this.ColorLabel_15.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_15.TabIndex = 29;
            this.ColorLabel_15.Text = "15:";
            // 
            // ColorLabel_14
            // 
            this.ColorLabel_14.AutoSize = true;
            this.ColorLabel_14.Location = new System.Drawing.Point(236, 82);
            this.ColorLabel_14.Name = "ColorLabel_14";
            this.ColorLabel_14.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_14.TabIndex = 28;
            this.ColorLabel_14.Text = "14:";
            // 
            // ColorLabel_13
            // 
            this.ColorLabel_13.AutoSize = true;
            this.ColorLabel_13.Location = new System.Drawing.Point(155, 82);
            this.ColorLabel_13.Name = "ColorLabel_13";
            this.ColorLabel_13.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_13.TabIndex = 27;
            this.ColorLabel_13.Text = "13:";
            // 
            // ColorLabel_12
            // 
            this.ColorLabel_12.AutoSize = true;
            this.ColorLabel_12.Location = new System.Drawing.Point(77, 82);
            this.ColorLabel_12.Name = "ColorLabel_12";
            this.ColorLabel_12.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_12.TabIndex = 26;
            this.ColorLabel_12.Text = "12:";
            // 
            // ColorLabel_11
            // 
            this.ColorLabel_11.AutoSize = true;
            this.ColorLabel_11.Location = new System.Drawing.Point(6, 82);
            this.ColorLabel_11.Name = "ColorLabel_11";
            this.ColorLabel_11.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_11.TabIndex = 25;
            this.ColorLabel_11.Text = "11:";
            // 
            // ColorButton_11
            // 
            this.ColorButton_11.Location = new System.Drawing.Point(29, 77);
            this.ColorButton_11.Name = "ColorButton_11";
            this.ColorButton_11.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_11.TabIndex = 24;
            this.ColorButton_11.UseVisualStyleBackColor = true;
            this.ColorButton_11.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_10
            // 
            this.ColorButton_10.Location = new System.Drawing.Point(337, 48);
            this.ColorButton_10.Name = "ColorButton_10";
            this.ColorButton_10.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_10.TabIndex = 23;
            this.ColorButton_10.UseVisualStyleBackColor = true;
            this.ColorButton_10.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_9
            // 
            this.ColorButton_9.Location = new System.Drawing.Point(264, 48);
            this.ColorButton_9.Name = "ColorButton_9";
            this.ColorButton_9.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_9.TabIndex = 22;
            this.ColorButton_9.UseVisualStyleBackColor = true;
            this.ColorButton_9.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_8
            // 
            this.ColorButton_8.Location = new System.Drawing.Point(183, 48);
            this.ColorButton_8.Name = "ColorButton_8";
            this.ColorButton_8.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_8.TabIndex = 21;
            this.ColorButton_8.UseVisualStyleBackColor = true;
            this.ColorButton_8.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_7
            // 
            this.ColorButton_7.Location = new System.Drawing.Point(105, 48);
            this.ColorButton_7.Name = "ColorButton_7";
            this.ColorButton_7.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_7.TabIndex = 20;
            this.ColorButton_7.UseVisualStyleBackColor = true;
            this.ColorButton_7.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorLabel_10
            // 
            this.ColorLabel_10.AutoSize = true;
            this.ColorLabel_10.Location = new System.Drawing.Point(309, 53);
            this.ColorLabel_10.Name = "ColorLabel_10";
            this.ColorLabel_10.Size = new System.Drawing.Size(22, 13);
            this.ColorLabel_10.TabIndex = 19;
            this.ColorLabel_10.Text = "10:";
            // 
            // ColorLabel_9
            // 
            this.ColorLabel_9.AutoSize = true;
            this.ColorLabel_9.Location = new System.Drawing.Point(242, 53);
            this.ColorLabel_9.Name = "ColorLabel_9";
            this.ColorLabel_9.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_9.TabIndex = 18;
            this.ColorLabel_9.Text = "9:";
            // 
            // ColorLabel_8
            // 
            this.ColorLabel_8.AutoSize = true;
            this.ColorLabel_8.Location = new System.Drawing.Point(161, 53);
            this.ColorLabel_8.Name = "ColorLabel_8";
            this.ColorLabel_8.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_8.TabIndex = 17;
            this.ColorLabel_8.Text = "8:";
            // 
            // ColorLabel_7
            // 
            this.ColorLabel_7.AutoSize = true;
            this.ColorLabel_7.Location = new System.Drawing.Point(83, 53);
            this.ColorLabel_7.Name = "ColorLabel_7";
            this.ColorLabel_7.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_7.TabIndex = 16;
            this.ColorLabel_7.Text = "7:";
            // 
            // ColorLabel_6
            // 
            this.ColorLabel_6.AutoSize = true;
            this.ColorLabel_6.Location = new System.Drawing.Point(12, 53);
            this.ColorLabel_6.Name = "ColorLabel_6";
            this.ColorLabel_6.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_6.TabIndex = 15;
            this.ColorLabel_6.Text = "6:";
            // 
            // ColorButton_6
            // 
            this.ColorButton_6.Location = new System.Drawing.Point(29, 48);
            this.ColorButton_6.Name = "ColorButton_6";
            this.ColorButton_6.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_6.TabIndex = 14;
            this.ColorButton_6.UseVisualStyleBackColor = true;
            this.ColorButton_6.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_5
            // 
            this.ColorButton_5.Location = new System.Drawing.Point(337, 19);
            this.ColorButton_5.Name = "ColorButton_5";
            this.ColorButton_5.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_5.TabIndex = 13;
            this.ColorButton_5.UseVisualStyleBackColor = true;
            this.ColorButton_5.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_4
            // 
            this.ColorButton_4.Location = new System.Drawing.Point(264, 19);
            this.ColorButton_4.Name = "ColorButton_4";
            this.ColorButton_4.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_4.TabIndex = 12;
            this.ColorButton_4.UseVisualStyleBackColor = true;
            this.ColorButton_4.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_3
            // 
            this.ColorButton_3.Location = new System.Drawing.Point(183, 19);
            this.ColorButton_3.Name = "ColorButton_3";
            this.ColorButton_3.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_3.TabIndex = 11;
            this.ColorButton_3.UseVisualStyleBackColor = true;
            this.ColorButton_3.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorButton_2
            // 
            this.ColorButton_2.Location = new System.Drawing.Point(105, 19);
            this.ColorButton_2.Name = "ColorButton_2";
            this.ColorButton_2.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_2.TabIndex = 10;
            this.ColorButton_2.UseVisualStyleBackColor = true;
            this.ColorButton_2.Click += new EventHandler(this.ColorButton_Click);
            // 
            // ColorLabel_5
            // 
            this.ColorLabel_5.AutoSize = true;
            this.ColorLabel_5.Location = new System.Drawing.Point(315, 24);
            this.ColorLabel_5.Name = "ColorLabel_5";
            this.ColorLabel_5.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_5.TabIndex = 9;
            this.ColorLabel_5.Text = "5:";
            // 
            // ColorLabel_4
            // 
            this.ColorLabel_4.AutoSize = true;
            this.ColorLabel_4.Location = new System.Drawing.Point(242, 24);
            this.ColorLabel_4.Name = "ColorLabel_4";
            this.ColorLabel_4.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_4.TabIndex = 7;
            this.ColorLabel_4.Text = "4:";
            // 
            // ColorLabel_3
            // 
            this.ColorLabel_3.AutoSize = true;
            this.ColorLabel_3.Location = new System.Drawing.Point(161, 24);
            this.ColorLabel_3.Name = "ColorLabel_3";
            this.ColorLabel_3.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_3.TabIndex = 5;
            this.ColorLabel_3.Text = "3:";
            // 
            // ColorLabel_2
            // 
            this.ColorLabel_2.AutoSize = true;
            this.ColorLabel_2.Location = new System.Drawing.Point(83, 24);
            this.ColorLabel_2.Name = "ColorLabel_2";
            this.ColorLabel_2.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_2.TabIndex = 3;
            this.ColorLabel_2.Text = "2:";
            // 
            // ColorLabel_1
            // 
            this.ColorLabel_1.AutoSize = true;
            this.ColorLabel_1.Location = new System.Drawing.Point(12, 24);
            this.ColorLabel_1.Name = "ColorLabel_1";
            this.ColorLabel_1.Size = new System.Drawing.Size(16, 13);
            this.ColorLabel_1.TabIndex = 1;
            this.ColorLabel_1.Text = "1:";
            // 
            // ColorButton_1
            // 
            this.ColorButton_1.Location = new System.Drawing.Point(29, 19);
            this.ColorButton_1.Name = "ColorButton_1";
            this.ColorButton_1.Size = new System.Drawing.Size(36, 23);
            this.ColorButton_1.TabIndex = 0;
            this.ColorButton_1.UseVisualStyleBackColor = true;
            this.ColorButton_1.Click += new EventHandler(this.ColorButton_Click);
            // 
            // general_groupBox
            // 
            this.general_groupBox.Controls.Add(this.panel2);
            this.general_groupBox.Controls.Add(this.panel1);
            this.general_groupBox.Location = new System.Drawing.Point(12, 13);
            this.general_groupBox.Name = "general_groupBox";
            this.general_groupBox.Size = new System.Drawing.Size(382, 73);
            this.general_groupBox.TabIndex = 8;
            this.general_groupBox.TabStop = false;
            this.general_groupBox.Text = "General";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.generalLockSlotNO_radioButton);
            this.panel2.Controls.Add(this.generalLockSlotYES_radioButton);
            this.panel2.Controls.Add(this.generalLockSlot_label);
            this.panel2.Location = new System.Drawing.Point(0, 18);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(382, 26);
            this.panel2.TabIndex = 9;
            // 
            // generalLockSlotNO_radioButton
            // 
            this.generalLockSlotNO_radioButton.AutoSize = true;
            this.generalLockSlotNO_radioButton.Location = new System.Drawing.Point(337, 5);
            this.generalLockSlotNO_radioButton.Name = "generalLockSlotNO_radioButton";
            this.generalLockSlotNO_radioButton.Size = new System.Drawing.Size(39, 17);
            this.generalLockSlotNO_radioButton.TabIndex = 5;
            this.generalLockSlotNO_radioButton.TabStop = true;
            this.generalLockSlotNO_radioButton.Text = "No";
            this.generalLockSlotNO_radioButton.UseVisualStyleBackColor = true;
            // 
            // generalLockSlotYES_radioButton
            // 
            this.generalLockSlotYES_radioButton.AutoSize = true;
            this.generalLockSlotYES_radioButton.Location = new System.Drawing.Point(288, 5);
            this.generalLockSlotYES_radioButton.Name = "generalLockSlotYES_radioButton";
            this.generalLockSlotYES_radioButton.Size = new System.Drawing.Size(43, 17);
            this.generalLockSlotYES_radioButton.TabIndex = 4;
            this.generalLockSlotYES_radioButton.TabStop = true;
            this.generalLockSlotYES_radioButton.Text = "Yes";
            this.generalLockSlotYES_radioButton.UseVisualStyleBackColor = true;
            // 
            // generalLockSlot_label
            // 
            this.generalLockSlot_label.AutoSize = true;
            this.generalLockSlot_label.Location = new System.Drawing.Point(12, 7);
            this.generalLockSlot_label.Name = "generalLockSlot_label";
            this.generalLockSlot_label.Size = new System.Drawing.Size(161, 13);
            this.generalLockSlot_label.TabIndex = 3;
            this.generalLockSlot_label.Text = "Lock slot #15 for calibration tool:";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.generalShowPercentageNO_radioButton);
            this.panel1.Controls.Add(this.generalShowPercentageYES_radioButton);
            this.panel1.Controls.Add(this.generalShowPercentage_label);
            this.panel1.Location = new System.Drawing.Point(0, 41);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(382, 26);
            this.panel1.TabIndex = 3;
            // 
            // generalShowPercentageNO_radioButton
            // 
            this.generalShowPercentageNO_radioButton.AutoSize = true;
            this.generalShowPercentageNO_radioButton.Location = new System.Drawing.Point(337, 4);
            this.generalShowPercentageNO_radioButton.Name = "generalShowPercentageNO_radioButton";
            this.generalShowPercentageNO_radioButton.Size = new System.Drawing.Size(39, 17);
            this.generalShowPercentageNO_radioButton.TabIndex = 8;
            this.generalShowPercentageNO_radioButton.TabStop = true;
            this.generalShowPercentageNO_radioButton.Text = "No";
            this.generalShowPercentageNO_radioButton.UseVisualStyleBackColor = true;
            // 
            // generalShowPercentageYES_radioButton
            // 
            this.generalShowPercentageYES_radioButton.AutoSize = true;
            this.generalShowPercentageYES_radioButton.Location = new System.Drawing.Point(288, 4);
            this.generalShowPercentageYES_radioButton.Name = "generalShowPercentageYES_radioButton";
            this.generalShowPercentageYES_radioButton.Size = new System.Drawing.Size(43, 17);
            this.generalShowPercentageYES_radioButton.TabIndex = 7;
            this.generalShowPercentageYES_radioButton.TabStop = true;
            this.generalShowPercentageYES_radioButton.Text = "Yes";
            this.generalShowPercentageYES_radioButton.UseVisualStyleBackColor = true;
            // 
            // generalShowPercentage_label
            // 
            this.generalShowPercentage_label.AutoSize = true;
            this.generalShowPercentage_label.Location = new System.Drawing.Point(12, 6);
            this.generalShowPercentage_label.Name = "generalShowPercentage_label";
            this.generalShowPercentage_label.Size = new System.Drawing.Size(173, 13);
            this.generalShowPercentage_label.TabIndex = 6;
            this.generalShowPercentage_label.Text = "Show percentage in tool work time:";
            // 
            // OptionsDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(406, 245);
            this.Controls.Add(this.general_groupBox);
            this.Controls.Add(this.colorList_groupBox);
            this.Controls.Add(this.Cancel_Button);
            this.Controls.Add(this.OK_Button);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "OptionsDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Options";
            this.TopMost = true;
            this.colorList_groupBox.ResumeLayout(false);
            this.colorList_groupBox.PerformLayout();
            this.general_groupBox.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
