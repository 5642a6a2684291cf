/*
 * Keeps an ordered list of ToolGUIControl entries and coordinates their tooltips by index. The
 * index-based accessors return null or false for an out-of-range index instead of throwing, while
 * Last relies on Enumerable.Last, which throws on an empty list. The tooltip methods read each
 * entry's ToolTip.Active flag. GetCurrentActiveToolTipIndex finds the first active entry and
 * isToolTipActive builds on it. The two HideAllActiveToolTip overloads hide the active tooltips;
 * the second also clears their flag and spares one index. Enumeration goes through a private
 * enumerator that walks the live list rather than a snapshot.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;

namespace ToolAdministrator
{
    class ToolGUIControlList : IEnumerable
    {
        private List<ToolGUIControl> _toolGuiControls = new List<ToolGUIControl>();

        public void Add(ToolGUIControl toolGuiControl)
        {
            _toolGuiControls.Add(toolGuiControl);
        }

        public ToolGUIControl At(int index)
        {
            if ((index >= _toolGuiControls.Count) || (index < 0))
                return null;

            return _toolGuiControls[index];
        }

        public ToolGUIControl Last()
        {
            return _toolGuiControls.Last();
        }

        public void Remove(ToolGUIControl toolGuiControlItem)
        {
            _toolGuiControls.Remove(toolGuiControlItem);
        }

        public Boolean RemoveAt(int indexToRemove)
        {
            //verify if indexToRemove is valid
            if ((indexToRemove >= _toolGuiControls.Count) || (indexToRemove < 0))
                return false;

            //remove at index
            _toolGuiControls.RemoveAt(indexToRemove);

            return true;
        }

        /// <summary>
        /// A position equal to Count is rejected, so this only inserts before an existing entry and
        /// cannot append: with 3 entries, positions 0 to 2 succeed and 3 returns false.
        /// </summary>
        public Boolean InsertAt(int position, ToolGUIControl toolGuiControlItem)
        {
            //verify if position is valid
            if ((position >= _toolGuiControls.Count) || (position < 0))
                return false;

            //insert at importer index
            _toolGuiControls.Insert(position, toolGuiControlItem);

            return true;
        }

        public Boolean ModifyAt(int indexToModify, ToolGUIControl toolGuiControlItem)
        {
            //verify if indexToModify is valid
            if ((indexToModify >= _toolGuiControls.Count) || (indexToModify < 0))
                return false;


            //modify tool item
            _toolGuiControls[indexToModify] = toolGuiControlItem;


            return true;
        }




        public int Count
        {
            get { return _toolGuiControls.Count; }
        }

        public void Clear()
        {
            _toolGuiControls.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            // The enumerator gets the same list instance, so entries added or removed during a
            // foreach change what it walks, and it does not detect such changes.
            return new ControlListEnumerator(this._toolGuiControls);
        }


        private class ControlListEnumerator : IEnumerator
        {
            public List<ToolGUIControl> _toolGuiControls;

            // Enumerators are positioned before the first element
            // until the first MoveNext() call.
            private int m_EnurablePosition = -1;

            public ControlListEnumerator(List<ToolGUIControl> list)
            {
                this._toolGuiControls = list;
            }

            private IEnumerator getEnumerator()
            {
                return this;
            }

            public Boolean MoveNext()
            {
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
                    // Reading before the first MoveNext (position -1), or after MoveNext has
                    // returned false, indexes out of range and the List indexer throws.
                    return (_toolGuiControls[m_EnurablePosition]);
                }
            }

        }

        /// <summary>
        /// Hides every tooltip whose Active flag is set but leaves the flag true, so
        /// GetCurrentActiveToolTipIndex still reports that entry afterwards.
        /// </summary>
        public void HideAllActiveToolTip(IWin32Window Window)
        {
            for (int index = 0; index < _toolGuiControls.Count(); index++)
            {
                if (_toolGuiControls[index].ToolTip.Active == true)
                {
                    _toolGuiControls[index].ToolTip.Hide(Window);
                }
            }
        }

        /// <summary>
        /// Unlike the overload above, this clears Active before hiding and leaves the entry at
        /// _indexException untouched. An exception index outside the list spares nothing.
        /// </summary>
        public void HideAllActiveToolTip(IWin32Window Window, int _indexException)
        {
            for (int index = 0; index < _toolGuiControls.Count(); index++)
            {
                if ((_toolGuiControls[index].ToolTip.Active == true) && (_indexException != index))
                {
                    _toolGuiControls[index].ToolTip.Active = false;
                    _toolGuiControls[index].ToolTip.Hide(Window);
                }
            }
        }

        public void HideToolTip(int _index, IWin32Window Window)
        {
            if ((_index >= _toolGuiControls.Count) || (_index < 0))
            {
                return;
            }
            // An out-of-range index is ignored silently, as in ShowToolTip below.
            _toolGuiControls[_index].HideToolTip(Window);
        }

        public void ShowToolTip(int _index, IWin32Window Window, Point _pointPosition, int duration)
        {
            if ((_index >= _toolGuiControls.Count) || (_index < 0))
            {
                return;
            }
            _toolGuiControls[_index].ShowToolTip(Window, _pointPosition, duration);
        }

        /// <summary>
        /// True only when _index is the first active entry: with entries 1 and 3 active, index 3
        /// gives false. Passing -1 gives true when no tooltip is active.
        /// </summary>
        public Boolean isToolTipActive(int _index)
        {
            if (GetCurrentActiveToolTipIndex() == _index)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Scans from the front, stops at the first entry whose ToolTip is active and returns -1 if
        /// none is.
        /// </summary>
        public int GetCurrentActiveToolTipIndex()
        {
            int activeIndex = -1;
            for (int index = 0; index < _toolGuiControls.Count(); index++)
            {
                if (_toolGuiControls[index].ToolTip.Active == true)
                {
                    activeIndex = index;
                    break;
                }
            }
            return activeIndex;
        }
    }
}
