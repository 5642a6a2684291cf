using System;
using System.Xml.Serialization;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

namespace ToolAdministrator
{
    /// <summary>
    /// List of machine tool archive items
    /// </summary>
    [Serializable()]
    public class MachineToolArchiveList : IEnumerable
    {
        #region Public properties
        /// <summary>
        /// Count property of list
        /// </summary>
        public int Count
        {
            get
            {
                return m_machineToolArchive.Count;
            }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Add a machine archive Item to the list
        /// </summary>
        /// <param name="archiveObject">Machine archive item object</param>
        public void Add(object archiveObject)
        {
            // When the argument is not a MachineToolArchiveItem the cast yields null, and that
            // null is still added to the list, so Count grows and later lookups by machine name
            // will meet a null entry.
            m_machineToolArchive.Add(archiveObject as MachineToolArchiveItem);
        }
        /// <summary>
        /// Add a machine archive Item to the list
        /// </summary>
        /// <param name="toolArchiveItem">Machine archive item</param>
        public void Add(MachineToolArchiveItem toolArchiveItem)
        {
            m_machineToolArchive.Add(toolArchiveItem);
        }

        /// <summary>
        /// Get the machine archive info item at specific index
        /// </summary>
        /// <param name="index">index to search</param>
        /// <returns>Machine archive Item to select</returns>
        public MachineToolArchiveItem At(int index)
        {
            // List is smaller or given index is smaller than 0
            if (index >= m_machineToolArchive.Count || index < 0)
            {
                // Out of range gives null instead of an exception; callers must check the result.
                return null;
            }
            return m_machineToolArchive[index];
        }

        /// <summary>
        /// Get the last machine archive item
        /// </summary>
        /// <returns>Last machine archive item</returns>
        public MachineToolArchiveItem Last()
        {
            // Throws on an empty list, unlike At, which returns null for a bad index.
            return m_machineToolArchive.Last();
        }

        public void Remove(MachineToolArchiveItem toolInfoItem)
        {
            m_machineToolArchive.Remove(toolInfoItem);
        }

        /// <summary>
        /// Remove the input tool item
        /// </summary>
        /// <param name="indexToRemove">Index of element that should be removed</param>
        /// <returns>true if at tool number was removed, otherwise false</returns>
        public Boolean RemoveAt(int indexToRemove)
        {
            // List is smaller or given index is smaller than 0
            if (indexToRemove >= m_machineToolArchive.Count || indexToRemove < 0)
            {
                return false;
            }

            m_machineToolArchive.RemoveAt(indexToRemove);
            return true;
        }

        /// <summary>
        /// Insert the input tool item at given position
        /// </summary>
        /// <param name="position">Position until new tool should be inserted</param>
        /// <param name="toolInfoItem">toolInfoItem</param>
        /// <returns>true if the item was inserted, otherwise false</returns>
        public Boolean InsertAt(int position, MachineToolArchiveItem toolInfoItem)
        {
            // List is smaller or given index is smaller than 0
            if (position >= m_machineToolArchive.Count || position < 0)
            {
                return false;
            }

            m_machineToolArchive.Insert(position, toolInfoItem);
            return true;
        }

        /// <summary>
        /// Replace the input tool item at given position
        /// </summary>
        /// <param name="indexToModify">Position until new tool should be modified</param>
        /// <param name="toolInfoItem">toolInfoItem</param>
        /// <returns>true if the item was replaced, otherwise false</returns>
        public Boolean ModifyAt(int indexToModify, MachineToolArchiveItem toolInfoItem)
        {
            // List is smaller or given index is smaller than 0
            if (indexToModify >= m_machineToolArchive.Count || indexToModify < 0)
            {
                return false;
            }
            m_machineToolArchive[indexToModify] = toolInfoItem;
            return true;
        }

        /// <summary>
        /// Method to get the tool informations about a special machine
        /// </summary>
        /// <param name="machineName">name of machine to get tool infos</param>
        /// <returns>List of tool infos</returns>
        public ToolInformationList GetToolListFromMachineName(string machineName)
        {
            // An unknown machine name gives an empty list rather than null, so callers need no
            // null check.
            var toolList = new ToolInformationList();
            foreach (var machineItem in m_machineToolArchive)
            {
                // Ordinal, case-sensitive match; only the first item with this name is used, so
                // duplicate machine names after the first are never reached.
                if (string.Compare(machineItem.MachineName, machineName) == 0)
                {
                    // Tools builds a fresh ToolInformationList from the stored array, so changes
                    // to the returned list do not reach the archive until written back through the
                    // Tools setter.
                    toolList = machineItem.Tools;
                    break;
                }
            }
            return toolList;
        }

        /// <summary>
        /// Method to get the twin tool informations about a special machine
        /// </summary>
        /// <param name="machineName">name of machine to get tool infos</param>
        /// <returns>List of twin tool infos</returns>
        public ToolInformationList GetTwinToolListFromMachineName(string machineName)
        {
            // Same lookup as for tools: first exact name match wins, and an unknown name gives an
            // empty list.
            var toolList = new ToolInformationList();
            foreach (var machineItem in m_machineToolArchive)
            {
                if (string.Compare(machineItem.MachineName, machineName) == 0)
                {
                    toolList = machineItem.TwinTools;
                    break;
                }
            }
            return toolList;
        }
        #endregion
        #region Properties
        List<MachineToolArchiveItem> m_machineToolArchive = new List<MachineToolArchiveItem>();
        #endregion
        #region interface(s)
        /// <summary>
        /// Get enumerator to make this class forech loop compatible
        /// </summary>
        /// <returns>Enumerator</returns>
        public IEnumerator GetEnumerator()
        {
            // The enumerator shares the live list, so adding or removing items during a foreach
            // shifts positions without any error being raised.
            return new MachineListEnumerator(m_machineToolArchive);
        }

        /// <summary>
        /// List enumerator
        /// </summary>
        private class MachineListEnumerator : IEnumerator
        {
            #region Properties
            public List<MachineToolArchiveItem> _machineArchiveList = new List<MachineToolArchiveItem>();
            /// <summary>
            /// Starts before the first element; MoveNext must be called before Current is read.
            /// </summary>
            private int m_EnurablePosition = -1;
            #endregion
            #region public methods
            public MachineListEnumerator(List<MachineToolArchiveItem> archive)
            {
                _machineArchiveList = archive;
            }
            #endregion
            #region Helper
            private IEnumerator getEnumerator()
            {
                return this;
            }
            #endregion
            #region interface(s)
            /// <summary>
            /// Get next element in enumration list
            /// </summary>
            /// <returns>true if enumrating is success full, otherwise false</returns>
            public bool MoveNext()
            {
                m_EnurablePosition++;
                return (m_EnurablePosition < _machineArchiveList.Count);
            }
            /// <summary>
            /// Reset the enumeration list
            /// </summary>
            public void Reset()
            {
                m_EnurablePosition = -1;
            }
            /// <summary>
            /// Property to get the current enumeration list
            /// </summary>
            public object Current
            {
                get
                {
                    // Reading Current before MoveNext or after the end indexes out of range and
                    // throws.
                    return _machineArchiveList[m_EnurablePosition];
                }
            }
        }
        #endregion
        #endregion
    }
}
