/*
 * Holds the WPF-button variant of a tool slot together with an indexed list for keeping such
 * slots. The list wraps a List and returns null or false for out-of-range indexes instead of
 * throwing, and its enumerator walks the wrapped list directly. ToolGUIControlWPF behaves like the
 * WinForms slot: IsLocked sets State and then IsEnabled, and these set the label text and colours.
 * Unlike the WinForms slot, the button colour is passed as separate alpha, red, green and blue
 * bytes. The hover text of assigned tools is stored on the button itself as ToolTipContent rather
 * than in a separate ToolTip.
 */
using System;
using RoundButtonWPF;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ToolAdministrator
{
    class ToolGUIControlWPFList : IEnumerable
    {
        private List<ToolGUIControlWPF> _toolGuiControls = new List<ToolGUIControlWPF>();


        public void Add(ToolGUIControlWPF toolGuiControl)
        {
            _toolGuiControls.Add(toolGuiControl);
        }


        /// <summary>
        /// A negative index, or one not below Count, returns null instead of throwing. For example,
        /// with 3 items both At(3) and At(-1) give null.
        /// </summary>
        public ToolGUIControlWPF At(int index)
        {
            if (index >= _toolGuiControls.Count)
                return null;

            if (index < 0)
                return null;

            return _toolGuiControls[index];
        }


        /// <summary>
        /// This uses LINQ Last, which throws InvalidOperationException on an empty list instead of
        /// returning null as At does.
        /// </summary>
        public ToolGUIControlWPF Last()
        {
            return _toolGuiControls.Last();
        }


        public void Remove(ToolGUIControlWPF toolGuiControlItem)
        {
            // Only the first equal entry is removed, and an absent item leaves the list unchanged.
            _toolGuiControls.Remove(toolGuiControlItem);
        }


        public bool RemoveAt(int indexToRemove)
        {
            // An index outside 0..Count-1 returns false and leaves the list unchanged.
            if (indexToRemove >= _toolGuiControls.Count)
                return false;


            if (indexToRemove < 0)
                return false;

            _toolGuiControls.RemoveAt(indexToRemove);

            return true;
        }


        public bool InsertAt(int position, ToolGUIControlWPF toolGuiControlItem)
        {
            // The item is inserted before the one at position. Because position must be below
            // Count, inserting at the end (position == Count) returns false, and so does any
            // insert into an empty list; Add covers appending.
            if (position >= _toolGuiControls.Count)
                return false;


            if (position < 0)
                return false;

            _toolGuiControls.Insert(position, toolGuiControlItem);

            return true;

        }


        public bool ModifyAt(int indexToModify, ToolGUIControlWPF toolGuiControlItem)
        {
            // The entry is replaced in place, and an out-of-range index returns false without
            // changing anything.
            if (indexToModify >= _toolGuiControls.Count)
                return false;


            if (indexToModify < 0)
                return false;


            _toolGuiControls[indexToModify] = toolGuiControlItem;


            return true;
        }

        public int Count => _toolGuiControls.Count;


        public void Clear()
        {
            _toolGuiControls.Clear();
        }


        public IEnumerator GetEnumerator()
        {
            // Each call returns a fresh enumerator positioned before the first item, over the live
            // wrapped list.
            return new ControlListEnumerator(_toolGuiControls);
		}

		// Inner class
		private class ControlListEnumerator : IEnumerator
		{
			/// <summary>
			/// This holds a reference to the outer class's list, not a copy, so items added or
			/// removed during iteration affect MoveNext's Count check.
			/// </summary>
			public List<ToolGUIControlWPF> _toolGuiControls;
			/// <summary>
			/// The enumerator starts before the first element, and Current is valid only after
			/// MoveNext has returned true.
			/// </summary>
			private int m_EnurablePosition = -1;

			public ControlListEnumerator(List<ToolGUIControlWPF> list)
			{
				_toolGuiControls = list;
			}

			private IEnumerator getEnumerator()
			{
				return this;
			}

			public bool MoveNext()
			{
				// MoveNext advances first and then compares against the current Count. With 2
				// items, successive calls return true, true, false.
				m_EnurablePosition++;
				return (m_EnurablePosition < _toolGuiControls.Count);
			}

			public void Reset()
			{
				m_EnurablePosition = -1;
			}

			public object Current
			{
				get
				{
					// The list is indexed directly, so reading Current at position -1 or past the
					// end makes the List indexer throw ArgumentOutOfRangeException.
					return _toolGuiControls[m_EnurablePosition];

				}


			}

		} // class - inner
	
	}

      class ToolGUIControlWPF
      {

          private System.Windows.Forms.Label m_LabelInfo;
          public System.Windows.Forms.Label LabelInfo
          {
              get
              {
                  return m_LabelInfo;
              }

              set
              {
                  m_LabelInfo = value;
              }
          }

          private RoundButtonWPF.RoundButtonWPF m_RoundButtonWPF;
          public RoundButtonWPF.RoundButtonWPF RoundButtonWPF
          {
              get
              {
                  return m_RoundButtonWPF;
              }
              set
              {
                  m_RoundButtonWPF = value;
              }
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
                  // The flag is stored first. The label and button background are then recoloured
                  // and the label text rewritten from m_State.
                  m_enabled = value;

                  if (false == m_enabled)
                  {
                      m_LabelInfo.ForeColor = Color.Gray;
                      // Gray's alpha, red, green and blue bytes are passed to the WPF button as
                      // separate arguments.
                      m_RoundButtonWPF.SetBackgroundColor(Color.Gray.A, Color.Gray.R, Color.Gray.G, Color.Gray.B);

                      // Unknown state values show the in-use text here, while the State setter
                      // shows the available text for them.
                      switch (m_State)
                      {
                          case (int) StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                          case (int) StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                          case (int) StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;   break;
                          case (int) StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;      break;
                          default:                        m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                      }
                  }
                  else
                  {
                      m_LabelInfo.ForeColor = Color.Green;
                      // Enabled means green label text on a white background, with the same text
                      // switch as the disabled branch.
                      m_RoundButtonWPF.SetBackgroundColor(Color.White.A, Color.White.R, Color.White.G, Color.White.B);

                      switch (m_State)
                      {
                          case (int)StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                          case (int)StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                          case (int)StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;   break;
                          case (int)StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;      break;
                          default:                       m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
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

                  // The order matches the WinForms slot: State first, then IsEnabled, so the
                  // colours are applied last and the text matches the new state.
                  if (m_locked)
                  {
                      State = (int) StateEnum.IN_USE;
                      IsEnabled = false;
                  }
                  else
                  {
                      State = (int) StateEnum.AVAILABLE;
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
                  // Only the label text changes here. Values outside StateEnum fall back to the
                  // available text.
                  m_State = value;

                  switch (m_State)
                  {
                      case (int) StateEnum.AVAILABLE: m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                      case (int) StateEnum.IN_USE:    m_LabelInfo.Text = Languages.StringTables.SlotText_InUse;     break;
                      case (int) StateEnum.PRIMARY:   m_LabelInfo.Text = Languages.StringTables.SlotText_Primary;   break;
                      case (int) StateEnum.TWIN:      m_LabelInfo.Text = Languages.StringTables.SlotText_Twin;      break;
                      default:                        m_LabelInfo.Text = Languages.StringTables.SlotText_Available; break;
                  }
              }
          }

          private Color m_Color;

          /// <summary>
          /// Set the button color, alpha value supported.
          /// </summary>
          public System.Drawing.Color ButtonColor
          {
              get
              {
                  // A System.Drawing.Color is rebuilt from the channels of the button's
                  // BackgroundBrush colour, so the value reflects the button rather than m_Color.
                  return System.Drawing.Color.FromArgb(
	                  m_RoundButtonWPF.BackgroundBrush.Color.A,
	                  m_RoundButtonWPF.BackgroundBrush.Color.R,
	                  m_RoundButtonWPF.BackgroundBrush.Color.G,
	                  m_RoundButtonWPF.BackgroundBrush.Color.B);
              }
              set
              {
                  // Alpha is forwarded along with the colour channels. m_Color keeps the value,
                  // while IsEnabled later repaints the background gray or white without updating
                  // m_Color.
                  m_RoundButtonWPF.SetBackgroundColor(value.A, value.R, value.G, value.B);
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
                  // Assigning a non-empty list rebuilds the button's hover text. An empty list
                  // leaves the previous hover text in place, because BuildToolTipString skips
                  // empty lists.
                  m_toolList = value;
                  BuildToolTipString();
              }
          }


          /// <summary>
          /// ToolGUIControl Default Constructor
          /// Use this empty constructor for Visual Studio User Control Designer
          /// </summary>
          public ToolGUIControlWPF()
          {
              // No background colour or hover content is set here; the button keeps its own until
              // ButtonColor, IsEnabled or a non-empty tool list changes them.
              m_LabelInfo = new System.Windows.Forms.Label();
              m_RoundButtonWPF = new RoundButtonWPF.RoundButtonWPF();
              m_enabled = false;
              m_locked = false;
              m_State = (int)StateEnum.AVAILABLE;
              m_Color = Color.White;
              // Position starts at -1 until a caller sets it.
              m_position = -1;
              m_toolList = new ToolInformationList();
          }

          /// <summary>
          /// Constructor for programmer
          /// Constructs the control passing all the flags in the parameters
          /// </summary>
          public ToolGUIControlWPF(System.Windows.Forms.Label _labelInfo, 
                                   RoundButtonWPF.RoundButtonWPF _roundButtonWPF, 
                                   bool _enabled, 
                                   bool _locked, 
                                   int _state, 
                                   Color _buttonColor, 
                                   int _position, 
                                   ToolInformationList _toolList)
          {
              m_LabelInfo = _labelInfo;
              m_RoundButtonWPF = _roundButtonWPF;
              // The flags go straight into the fields, bypassing the IsEnabled, IsLocked and State
              // setters, so the label's text and colour stay as passed in. Only the button
              // background is set, from _buttonColor.
              m_enabled = _enabled;
              m_locked = _locked;
              m_State = _state;
              m_Color = _buttonColor;
              m_position = _position;
              m_toolList = _toolList;

              m_RoundButtonWPF.SetBackgroundColor(m_Color.A, m_Color.R, m_Color.G, m_Color.B);

              // With an empty _toolList, the button's existing hover content is kept.
              BuildToolTipString();
          }



          /// <summary>
          /// Adds the specified item to the list of tools assigned to this slot
          /// </summary>
          public bool addTooltoList(ToolInformationItem toolItem)
          {
              bool added = false;

              // A tool whose ID is already assigned is rejected and false is returned. Otherwise
              // the tool is added and the hover text is rebuilt to include it.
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
              // Unlocking moves the slot to AVAILABLE and enables it, giving the available text, a
              // green label and a white button.
              IsLocked = false;

              // The button's hover text is cleared here along with the assigned tools.
              this.ToolList.Clear();
              // The content must be set to null explicitly, because BuildToolTipString does
              // nothing for an empty list and would leave the old tool names on the button.
              m_RoundButtonWPF.ToolTipContent = null;
          }

          private void BuildToolTipString()
          {
              // Only a non-empty list updates the button. Each tool adds a "name - material
              // initials" line after the header, so three tools give four lines.
              if (this.m_toolList.Count > 0)
              {
                  string ToolTipString = "Tools assigned to this slot: \n";

                  foreach (ToolInformationItem t in m_toolList)
                  {
                      ToolTipString += string.Format(
                          "{0} - {1}\n",
                          t.Name,
                          UtilityFunctions.GetMaterialsInitialsFromAlias(t.Material));
                  }
                  m_RoundButtonWPF.ToolTipContent = ToolTipString;
              }
          }
      } // class
}
