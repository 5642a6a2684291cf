/*
 * Holds the program's tool records in a list and provides the lookups and checks built on them.
 * Items are reached by list index, and SearchToolByID and SearchToolByPosition map an ID or a
 * position back to that index, returning -1 when absent. Twins are tools with different IDs whose
 * names and materials match under ToolInformationItem's ==, and several methods count or list them
 * or find the primary tool among them. Sort replaces the inner list with a newly ordered one, so
 * an index obtained earlier may point to another item afterwards, and an enumerator created
 * earlier keeps walking the old list.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

namespace ToolAdministrator
{
    [Serializable]
    public class ToolInformationList : IEnumerable
    {
        private List<ToolInformationItem> _toolInformations = new List<ToolInformationItem>();

        /// <summary>
        /// Appends a default item with a fresh ID and position -1 and returns its index, which is
        /// Count - 1 after the add.
        /// </summary>
        public int AddNew()
        {
            //Create tool at index
            _toolInformations.Add(new ToolInformationItem());

            //return index
            return (_toolInformations.Count - 1);
        }

        public void Add(Object toolObject)
        {
        }

        /// <summary>
        /// A call with an object-typed argument and no flag binds to the one-parameter overload
        /// above, because that overload needs no default argument. If the cast fails, toolInfo is
        /// null: with duplicated true a null entry is added, otherwise reading its ID throws.
        /// </summary>
        public void Add(Object toolObject, Boolean duplicated = false)
        {
            //cast toolObject into tool item
            ToolInformationItem toolInfo = toolObject as ToolInformationItem;

            //verify if there's no duplicated ID 
            if (((duplicated == true) || ((duplicated == false) && (this.SearchToolByID(toolInfo.ID) == -1))))
                //Add tool information
                _toolInformations.Add(toolInfo);
        }

        public void Add(ToolInformationItem toolInfo, Boolean duplicated = false)
        {
            //verify if there's no duplicated ID 
            if (((duplicated == true) || ((duplicated == false) && (this.SearchToolByID(toolInfo.ID) == -1))))
                //Add tool information
                _toolInformations.Add(toolInfo);
        }

        /// <summary>
        /// inPreviousPosition is never used.
        /// </summary>
        public void Add(int inPos, int inPreviousPosition, ToolLife inToolLife, Boolean inPrimary, String inMaterial, String inName, Double inDiameter, Boolean inNewTool, Boolean inChangedTool, ToolLife inWorkTime, List<long> in_sameToolIDsInFile)
        {
            // Does no duplicate check, but the new item always gets a fresh ID from its
            // constructor.
            _toolInformations.Add(new ToolInformationItem(inPos, inToolLife, inPrimary, inMaterial, inName, inDiameter, inNewTool, inChangedTool, inWorkTime, in_sameToolIDsInFile));
        }

        public ToolInformationItem At(int index)
        {
            if ((index >= _toolInformations.Count) || (index < 0))
                return null;

            return _toolInformations[index];
        }

        public ToolInformationItem Last()
        {
            return _toolInformations.Last();
        }

        public void Remove(ToolInformationItem toolInfoItem)
        {
            _toolInformations.Remove(toolInfoItem);
        }

        public Boolean RemoveAt(int indexToRemove)
        {
            //verify if indexToRemove is valid
            if ((indexToRemove >= _toolInformations.Count) || (indexToRemove < 0))
                return false;

            //remove at index
            _toolInformations.RemoveAt(indexToRemove);

            return true;
        }

        /// <summary>
        /// As with ModifyAt, the position must be an existing index, so an item can be inserted
        /// before an entry but never appended here.
        /// </summary>
        public Boolean InsertAt(int position, ToolInformationItem toolInfoItem)
        {
            //verify if position is valid
            if ((position >= _toolInformations.Count) || (position < 0))
                return false;

            //insert at importer index
            _toolInformations.Insert(position, toolInfoItem);

            return true;
        }

        public Boolean ModifyAt(int indexToModify, ToolInformationItem toolInfoItem)
        {
            //verify if indexToModify is valid
            if ((indexToModify >= _toolInformations.Count) || (indexToModify < 0))
                return false;
            
            //modify tool item
            _toolInformations[indexToModify] = toolInfoItem;

            return true;
        }

        /// <summary>
        /// A linear scan that returns the first index whose ID matches, or -1.
        /// </summary>
        public int SearchToolByID(long inID)
        {
            int returnedIndex = -1;

            //search the tool with this ID
            for (int index = 0; index < _toolInformations.Count; index++)
            {
                if (_toolInformations[index].ID == inID)
                {
                    returnedIndex = index;
                    break;
                }
            }
            
            return returnedIndex;
        }

        /// <summary>
        /// Returns the first match. Several items may share a position, including the default -1.
        /// </summary>
        public int SearchToolByPosition(int inPosition)
        {
            int returnedIndex = -1;

            //search the tool at this position
            for (int index = 0; index < _toolInformations.Count; index++)
            {
                if (_toolInformations[index].Position == inPosition)
                {
                    returnedIndex = index;
                    break;
                }
            }

            return returnedIndex;
        }

        public int Count { get { return _toolInformations.Count; } }

        public void Clear()
        {
            _toolInformations.Clear();
        }

        /// <summary>
        /// These numeric values are what Sort expects as its int argument.
        /// </summary>
        public enum SortEnum
        {
            SORT_BY_ID = 0,
            SORT_BY_POSITION = 1,
            SORT_BY_TYPE = 3,
            SORT_BY_PROGRAMMEDLIFE = 4,
            SORT_BY_MATERIAL = 5,
            SORT_BY_NAME = 6,
            SORT_BY_WORKTIME = 7
        }

        /// <summary>
        /// Sort the tool list
        /// </summary>
        /// <param name="sortType"> Sort the list with a selected type </param>
        /// <param name="sortAscending"> Change the way of sorting</param>
        public void Sort(int sortType, Boolean sortAscending)
        {
            // A value matching no case leaves the order unchanged. Each case builds a new list
            // with LINQ's stable ordering, so ties keep their previous relative order.
            switch (sortType)
            {
                case (int)SortEnum.SORT_BY_ID:
                    {
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => toolInfo.ID).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => toolInfo.ID).ToList();
                    } break;
                case (int)SortEnum.SORT_BY_POSITION:
                    {
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => toolInfo.Position).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => toolInfo.Position).ToList();
                    } break;
                case (int)SortEnum.SORT_BY_TYPE:
                    {
                        // Orders by the primary flag, so ascending puts non-primary tools first.
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => toolInfo.isPrimary).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => toolInfo.isPrimary).ToList();

                    } break;
                case (int)SortEnum.SORT_BY_PROGRAMMEDLIFE:
                    {
                        // A missing ProgrammedLife is ranked as -1, below any zero or positive
                        // duration, so it comes first ascending and last descending.
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => (toolInfo.ProgrammedLife == null) ? -1 : toolInfo.ProgrammedLife.TotalSeconds).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => (toolInfo.ProgrammedLife == null) ? -1 : toolInfo.ProgrammedLife.TotalSeconds).ToList();

                    } break;
                case (int)SortEnum.SORT_BY_MATERIAL:
                    {
                        // The default string comparer is culture-sensitive, and a null Material
                        // sorts before any text; Name below behaves the same.
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => toolInfo.Material).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => toolInfo.Material).ToList();
                    } break;
                case (int)SortEnum.SORT_BY_NAME:
                    {
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => toolInfo.Name).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => toolInfo.Name).ToList();
                    } break;
                case (int)SortEnum.SORT_BY_WORKTIME:
                    {
                        if (sortAscending == true)
                            _toolInformations = _toolInformations.OrderBy(toolInfo => (toolInfo.WorkTime == null) ? -1 : toolInfo.WorkTime.TotalSeconds).ToList();
                        else
                            _toolInformations = _toolInformations.OrderByDescending(toolInfo => (toolInfo.WorkTime == null) ? -1 : toolInfo.WorkTime.TotalSeconds).ToList();

                    } break;
                
            }
        }

        public int numberOfNewToolInArchive()
        {
            int numOfNewTool = 0;

            for (int index = 0; index < _toolInformations.Count; index++)
            {
                // Counts only by the New flag; changed state and position do not matter here.
                if (_toolInformations[index].New == true)
                {
                    numOfNewTool++;
                }
            }

            return numOfNewTool;
        }

        /// <summary>
        /// Counts items flagged IsChanged, skips position 16, and skips new items unless
        /// checkNewTools is true. Example: a changed new tool at position 3 counts only when
        /// checkNewTools is true; a changed tool at position 16 never counts.
        /// </summary>
        public int numberOfChangedTools(Boolean checkNewTools)
        {
            int numOfChangedTools = 0;

            for (int index = 0; index < _toolInformations.Count; index++)
            {
                if (_toolInformations[index].IsChanged == true)
                {
                    //only if we have to check new tools
                    if ((_toolInformations[index].New == false) || (checkNewTools == true))
                    {
                        //The tool at position 16 is not counted
                        if (_toolInformations[index].Position != 16)
                        {
                            numOfChangedTools++;
                        }
                    }

                    
                }
            }

            return numOfChangedTools;
        }

        /// <summary>
        /// Looks only at items with the same ID and returns true at the first whose position
        /// differs; if no item has that ID, the result is false.
        /// </summary>
        public Boolean checkIfToolPositionIsChanged(ToolInformationItem toolInformationToCheck)
        {
            Boolean ret = false;
            for (int index = 0; index < _toolInformations.Count; index++)
            {
                //Verify if position is different
                if((_toolInformations[index].ID == toolInformationToCheck.ID) && (_toolInformations[index].Position != toolInformationToCheck.Position))
                {
                    ret = true;
                    break;
                }
            }
            return ret;
        }

        /// <summary>
        /// For each item sharing the ID, compares position, then material and name ignoring case,
        /// then ProgrammedLife by total seconds through ToolLife's !=. Diameter, primary flag, work
        /// time and the New and changed flags are not compared. The loop continues past an item
        /// that matches on all four, so every item with that ID is checked.
        /// </summary>
        public Boolean checkIfToolIsChanged(ToolInformationItem toolInformationToCheck)
        {
            Boolean ret = false;

            for (int index = 0; index < _toolInformations.Count; index++)
                {
                    if (_toolInformations[index].ID == toolInformationToCheck.ID)
                    {
                        //Verify if position is different
                        if (_toolInformations[index].Position != toolInformationToCheck.Position)
                        {
                            ret = true;
                            break;
                        }
                        //Verify if material is different
                        if(String.Compare(_toolInformations[index].Material, toolInformationToCheck.Material, true) != 0)
                        {
                            ret = true;
                            break;
                        }
                        //Verify if name is different
                        if (String.Compare(_toolInformations[index].Name, toolInformationToCheck.Name, true) != 0)
                        {
                            ret = true;
                            break;
                        }
                        //Verify if programmed life is different
                        if (_toolInformations[index].ProgrammedLife != toolInformationToCheck.ProgrammedLife)
                        {
                            ret = true;
                            break;
                        }
                    }
                }
            

            return ret;
        }

        public Boolean isTwin(ToolInformationItem toolInformation)
        {
            Boolean bRet = false;

            //Verify if material is unknown
            //if yes than tool twin doesn't exist by rule
            if (String.Compare(toolInformation.Material, Languages.StringTables.MaterialName_Unknown, true) == 0)
            {
                return bRet;
            }


            // A twin is another item with a different ID whose name and material match ignoring
            // case, so the item itself, or a copy that keeps its ID, never counts.
            for (int index = 0; index < _toolInformations.Count; index++)
            {
                //ID must be different
                //Check equality without ID

                if ((toolInformation.ID != _toolInformations[index].ID) && (toolInformation == _toolInformations[index]))
                {
                    bRet = true;
                    break;
                }
            }
            return bRet;
        }

        /// <summary>
        /// Both indexes must be existing positions. The first item is duplicated with the copy
        /// constructor before it is overwritten, so the second slot receives a new object with the
        /// same ID and values, sharing its ToolLife objects, not the original instance. Swapping an
        /// index with itself likewise replaces the item with a copy.
        /// </summary>
        public Boolean swapTools(int firstToolIndex, int secondToolIndex)
        {

            //verify if indexes are valid
             if (
                (firstToolIndex < 0) ||
                (secondToolIndex < 0) ||
                (firstToolIndex >= _toolInformations.Count) ||
                (secondToolIndex >= _toolInformations.Count)
                )
                return false;

            //copy first tool Item
            ToolInformationItem firstToolCopy = new ToolInformationItem(_toolInformations[firstToolIndex]);

            //insert second tool in first
            _toolInformations[firstToolIndex] = _toolInformations[secondToolIndex];


                //insert first tool Item in second
            _toolInformations[secondToolIndex] = firstToolCopy;


            return true;

        }

        /// <summary>
        /// Counts twins by the same test as isTwin, but without its rule for the unknown material.
        /// </summary>
        public int GetNumberOfTwinToolByGivenTool(ToolInformationItem tool)
        {
            int nbr = 0;
            for (int i = 0; i < _toolInformations.Count; i++)
            {
                if ((tool.ID != _toolInformations[i].ID) && (tool == _toolInformations[i]))
                {
                    nbr++;
                }
            }
            return nbr;
        }

        /// <summary>
        /// Get list Indexes of Twin Tools
        /// </summary>
        /// <param name="toolInformation"></param>
        /// <returns></returns>
        public List<int> GetIndexesOfTwinToolsByGivenTool(ToolInformationItem toolInformation)
        {
            // There is no ID check here, so the result includes the given tool's own index when it
            // is in the list: for A, B and C where A and C share name and material, passing A
            // gives 0 and 2.
            List<int> returnedList = new List<int>();
            
            for (int i = 0; i < _toolInformations.Count; i++)
            {
                if (toolInformation == _toolInformations[i])
                {
                    returnedList.Add(i);
                }
            }
            
            return returnedList;
        }

        public ToolInformationItem GetToolInformationByGivenPosition(int _position)
        {
            // Returns the first item at _position, or null when there is none.
            int itemIndex = SearchToolByPosition(_position);

            if (itemIndex != -1)
            {
                return this._toolInformations[itemIndex];
            }
            else return null;
        }

        /// <summary>
        /// Return the LOCAL index of the primary Tool twin of _Item
        /// Return -1 if _Item is primary or no primary twin is found in the list
        /// </summary>
        /// <param name="_Item"> Tool whose primary twin is searched</param>
        /// <returns></returns>
        public int GetPrimaryToolIndexFromTwin(ToolInformationItem _Item)
        {
            // A primary tool gets -1 here, while the method below returns such a tool itself.
            // Otherwise the result is the index of the first primary item matching _Item by name
            // and material.
            if (_Item.isPrimary == true)
            {
                return -1;
            }

            for(int i = 0; i < _toolInformations.Count; i++)
            {
                if ((_toolInformations[i] == _Item) && (_toolInformations[i].isPrimary == true))
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// Return the primary Tool twin of _Item (or _Item itself if it is primary)
        /// Return null if no primary twin is found in the list
        /// </summary>
        /// <param name="_Item"> Tool whose primary twin is searched</param>
        /// <returns></returns>
        public ToolInformationItem GetPrimaryToolFromTwin(ToolInformationItem _Item)
        {
            // Same search as above, but it returns the item; a primary _Item is returned without
            // checking that it is in the list.
            if (_Item.isPrimary == true)
            {
                return _Item;
            }

            for (int i = 0; i < _toolInformations.Count; i++)
            {
                if ((_toolInformations[i] == _Item) && (_toolInformations[i].isPrimary == true))
                {
                    return _toolInformations[i];
                }
            }
            return null;
        }

        public IEnumerator GetEnumerator()
        {
            // As in the GUI list, the enumerator shares the current inner list, and after a Sort
            // it keeps the list it was given.
            return new ToolListEnumerator(this._toolInformations);
        }

        private class ToolListEnumerator : IEnumerator
        {
            /// <summary>
            /// The initializer's empty list is replaced straight away by the constructor argument.
            /// </summary>
            public List<ToolInformationItem> _toolInformations = new List<ToolInformationItem>();

            // Enumerators are positioned before the first element
            // until the first MoveNext() call.
            private int m_EnurablePosition = -1;

            public ToolListEnumerator(List<ToolInformationItem> list)
            {
                this._toolInformations = list;
            }

            private IEnumerator getEnumerator()
            {
                return this;
            }

            public Boolean MoveNext()
            {
                this.m_EnurablePosition++;
                return (this.m_EnurablePosition < this._toolInformations.Count);
            }

            public void Reset()
            {
                this.m_EnurablePosition = -1;
            }

            public object Current
            {
                get
                {
                    // The List indexer throws when this is read before the first MoveNext or after
                    // the end.
                    return (_toolInformations[this.m_EnurablePosition]);
                }
            }
        }
    }
}
