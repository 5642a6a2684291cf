/*
 * Combines a WinForms label and a RoundButton into one tool slot whose state, lock and enabled
 * flags drive the label's text and colour and the button's colour. IsLocked is the main switch: it
 * writes State, which picks a localized slot text, and then IsEnabled, which recolours both parts
 * and rewrites the text. The slot's assigned tools are kept in a ToolInformationList. A hover
 * string listing them is rebuilt whenever the list is replaced, a new tool is added, or
 * FreePosition clears it. ShowToolTip and HideToolTip display that string through a ToolTip whose
 * Active flag records whether it is showing.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
	/// <summary>
	/// Represents a GUI control div used in Administrator GUI
	/// Contains a label
	/// A OK button
	/// A Not Available Button
	/// </summary>
	class ToolGUIControl
	{
        private System.Windows.Forms.Label m_LabelInfo;
        public System.Windows.Forms.Label LabelInfo
        {
            get { return m_LabelInfo; }
            set { m_LabelInfo = value; } 
        }

		private RoundButton m_RoundButton;
		public RoundButton RoundButton
		{
			get { return m_RoundButton; }
			set { m_RoundButton = value; }
		}

		/// <summary>
		/// Set button color, text and state to System.Drawing.Color.Gray (Alpha opacity not supported).
		/// </summary>
		public bool IsEnabled
		{
			get
			{
				return m_enabled;
			}
			set
			{
				// The flag is stored first. The branch below then recolours the label and button
				// and rewrites the label text from m_State, so setting IsEnabled also refreshes
				// the text after State has changed.
				m_enabled = value;

                // Disabled means a gray label and a gray button. An unknown state value falls back
                // to the in-use text here, unlike the State setter, which falls back to the
                // available text; for example, m_State = 9 shows the in-use text in this branch.
                if (false == m_enabled)
				{
                    m_LabelInfo.ForeColor = Color.Gray;
                    m_RoundButton.SetColors(Color.Gray);

                    switch (m_State)
                    {
                        case (int)ToolGUIControl.StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available;  break;
                        case (int)ToolGUIControl.StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;      break;
                        case (int)ToolGUIControl.StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;    break;
                        case (int)ToolGUIControl.StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;       break;
                        default:                                      m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;      break;
                    }
                }
				else
				{
                    // Enabled means green label text on a white button. The text switch matches
                    // the disabled branch, including its in-use fallback.
                    m_LabelInfo.ForeColor = Color.Green;
                    m_RoundButton.SetColors(Color.White);

                    switch (m_State)
                    {
                        case (int)ToolGUIControl.StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                        case (int)ToolGUIControl.StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                        case (int)ToolGUIControl.StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;   break;
                        case (int)ToolGUIControl.StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;      break;
                        default:                                      m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                    }
				}
			}
		}
		private bool m_locked;
        public bool IsLocked
        {
            get
            {
                return m_locked;
            }
            set
            {
                m_locked = value;

                // Locking forces IN_USE and disables the slot; unlocking forces AVAILABLE and
                // enables it. State is written before IsEnabled, so the enabled setter's switch
                // sees the new state and its colours are the last ones applied.
                if (m_locked)
                {
                    State = (int)ToolGUIControl.StateEnum.IN_USE;
                    IsEnabled = false;
                }
                else
                {
                    State = (int)ToolGUIControl.StateEnum.AVAILABLE;
                    IsEnabled = true;
                }
            }
        }
        private bool m_enabled;
        private int m_State;
        public enum StateEnum { AVAILABLE, IN_USE, PRIMARY, TWIN }
        public int State
        {
            get
            {
                return m_State;
            }
            set
            {
                // Only the label text changes here, and colours are left to IsEnabled. Values
                // outside StateEnum show the available text.
                m_State = value;

                switch (m_State)
                {
                    case (int)ToolGUIControl.StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                    case (int)ToolGUIControl.StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                    case (int)ToolGUIControl.StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;   break;
                    case (int)ToolGUIControl.StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;      break;
                    default:                                      m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                }   
            }
        }
        private Color m_Color;

		/// <summary>
		/// Set the button color, alpha value supported.
		/// </summary>
		public Color ButtonColor
		{
			get
			{
				// The colour is read back from the button rather than from m_Color, so it reflects
				// whatever SetColors last applied, including the gray or white set by IsEnabled.
				return this.RoundButton.ButtonColor;
			}
			set
			{
				// Both the button and m_Color are updated. IsEnabled later repaints the button
				// gray or white without touching m_Color.
				this.RoundButton.SetColors(value);
				m_Color = value;
			}
		}

        private int m_position;
        public int Position
        {
            get
            {
                return m_position;
            }
            set
            {
                m_position = value;
            }
        }

        private ToolTip m_toolTip;
        public ToolTip ToolTip
        {
            get { return m_toolTip; }
            set { m_toolTip = value; }
        }

		/// <summary>
		/// Assign a list of tools to this control
		/// </summary>
        private ToolInformationList m_toolList;
        public ToolInformationList ToolList
        {
            get
            {
                return m_toolList;
            }
            set
            {
                // Replacing the list rebuilds the hover text at once. Items added to the list
                // object directly afterwards are not shown until the next rebuild.
                m_toolList = value;
                BuildToolTipString();
            }
        }

        private string m_ToolTipString;

        /// <summary>
        /// ToolGUIControl Default Constructor
        /// Use this empty constructor for Visual Studio User Control Designer
        /// </summary>
        public ToolGUIControl()
        {
            // The label text and button colour are left untouched and no hover text is built, so
            // m_ToolTipString stays null until ToolList is set, a tool is added or FreePosition
            // runs.
            m_LabelInfo = new Label();
            m_RoundButton = new RoundButton();
            m_enabled = false;
            m_locked = false;
            m_State = (int)ToolGUIControl.StateEnum.AVAILABLE;
            m_Color = Color.White;
            // Position starts at -1 until a caller sets it.
            m_position = -1;
            m_toolTip = new ToolTip();
            m_toolList = new ToolInformationList();

            // The tooltip starts inactive, and ShowToolTip activates it.
            m_toolTip.Active = false;
        }

        /// <summary>
        /// Constructor for programmer
        /// Constructs the control passing all the flags in the parameters
        /// </summary>
        public ToolGUIControl(System.Windows.Forms.Label _labelInfo, RoundButton _roundButton, bool _enabled, bool _locked, int _state, Color _buttonColor, int _position, ToolTip _toolTip, ToolInformationList _toolList)
        {
            m_LabelInfo = _labelInfo;
            m_RoundButton = _roundButton;
            // The flags go straight into the fields rather than through the IsEnabled, IsLocked
            // and State setters, so the label's text and colour are not updated here. Only the
            // button colour is applied, from _buttonColor.
            m_enabled = _enabled;
            m_locked = _locked;
            m_State = _state;
            m_Color = _buttonColor;
            m_position = _position;
            m_toolTip = _toolTip;
            m_toolList = _toolList;
            // Any tooltip passed in is made inactive, so HideToolTip does nothing until
            // ShowToolTip has been called.
            m_toolTip.Active = false;
            
            m_RoundButton.SetColors(m_Color);

            BuildToolTipString();
        }

        /// <summary>
        /// The tool is added only if no tool with the same ID is already assigned, which
        /// SearchToolByID reports by returning -1; the hover text is then rebuilt. A duplicate
        /// returns false and leaves both the list and the text unchanged.
        /// </summary>
        public bool addTooltoList(ToolInformationItem toolItem)
        {
            bool added = false;

            if (-1 == m_toolList.SearchToolByID(toolItem.ID))
            {
                m_toolList.Add(toolItem, false);
                BuildToolTipString();
                added = true;

            }
            return added;
        }

        /// <summary>
        /// This is called to free a position (usually after a refill
        /// Set lock to false
        /// Clear all the tools assigned
        /// </summary>
        public void FreePosition()
        {
            // Unlocking sets the state to AVAILABLE and enables the slot, giving the available
            // text, a green label and a white button.
            IsLocked = false;
            // The hover text is rebuilt after clearing, so it no longer lists the previous tools.
            this.ToolList.Clear();
            BuildToolTipString();
        }

        private void BuildToolTipString()
        {
            // The hover text is a header line followed by one "name - material initials" line per
            // tool, each ending in a newline. With two tools it has three lines; an empty list
            // leaves only the header.
            string ToolTipString = "Tools assigned to this slot: \n";

            foreach (ToolInformationItem t in m_toolList)
            {
                ToolTipString += string.Format(
                    "{0} - {1}\n",
                    t.Name,
                    UtilityFunctions.GetMaterialsInitialsFromAlias(t.Material));
            }
            m_ToolTipString = ToolTipString;
        }

        public void HideToolTip(IWin32Window Window)
        {
            // The tooltip is hidden only when active and is then deactivated, so a second call
            // does nothing.
            if (m_toolTip.Active)
            {
                m_toolTip.Hide(Window);
                m_toolTip.Active = false;
            }
        }

        public void ShowToolTip(IWin32Window Window, System.Drawing.Point _pointPosition, int duration)
        {
            // Activation comes first because an inactive ToolTip is not displayed. The text shown
            // is the last string BuildToolTipString produced, placed at the given point for
            // duration milliseconds.
            m_toolTip.Active = true;
            m_toolTip.Show(m_ToolTipString, Window, _pointPosition, duration);
        }
    } // class
}
