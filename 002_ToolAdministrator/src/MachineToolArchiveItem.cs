using System;
using System.Xml.Serialization;

namespace ToolAdministrator
{
    /// <summary>
    /// Class to describe a Tool Archive Item
    /// </summary>
    public class MachineToolArchiveItem
    {
        #region Default constructor
        /// <summary>
        /// The default constructor, by convention for XML class or database serialization 
        /// </summary>
        public MachineToolArchiveItem()
        {
            m_sMachineName = "";
        }
        /// <summary>
        /// Constructor to convert an objeft to a tool archive item
        /// </summary>
        /// <param name="objItem">tool archive item object</param>
        public MachineToolArchiveItem(object objItem)
        {
            // The cast yields null for any other type, and the next line then throws a
            // NullReferenceException.
            var toolArchiveItem = objItem as MachineToolArchiveItem;
            m_sMachineName = toolArchiveItem.m_sMachineName;
            // The arrays are shared with the source item rather than copied, so element changes in
            // one item show up in the other.
            m_ToolInformationList = toolArchiveItem.m_ToolInformationList;
            m_TwinToolsInformationList = toolArchiveItem.m_TwinToolsInformationList;
        }
        /// <summary>
        /// Standard constructor to create an archive element with given machine name
        /// </summary>
        /// <param name="machineName">machine name</param>
        public MachineToolArchiveItem(string machineName)
        {
            m_sMachineName = machineName;
        }

        /// <summary>
        /// Standard constructor to create an archive element with given param
        /// </summary>
        /// <param name="machineName">machine name</param>
        /// <param name="toolList">tool list</param>
        /// <param name="twinToolList">twin tool list</param>
        public MachineToolArchiveItem(string machineName, ToolInformationList toolList, ToolInformationList twinToolList)
        {
            m_sMachineName = machineName;
            // Throws if either list is null; both lists are required here.
            m_ToolInformationList = new ToolInformationItem[toolList.Count];
            for (int i = 0; i < toolList.Count; i++)
            {
                m_ToolInformationList[i] = toolList.At(i);
            }
            m_TwinToolsInformationList = new ToolInformationItem[twinToolList.Count];
            for (int i = 0; i < twinToolList.Count; i++)
            {
                m_TwinToolsInformationList[i] = twinToolList.At(i);
            }
        }
        #endregion
        #region Properties
        private String m_sMachineName;
        #endregion
        #region public property for XMLSerializer
        /// <summary>
        /// This property exists only for support XML Serialization
        /// </summary>
        [XmlAttribute("Name")]
        public string MachineName {
            get { return m_sMachineName; }
            set { m_sMachineName = value; }
        }
        #endregion
        #region Tool list
        /// <summary>
        /// XML-Files doesn't support a list so we must have a normal array
        /// </summary>
        [XmlArray("ToolList", IsNullable = false)]
        public ToolInformationItem[] m_ToolInformationList;


        [XmlIgnore]
        public ToolInformationList Tools
        {
            get {
                var toolList = new ToolInformationList();
                // A null array, which happens after the name-only constructor or when the XML has
                // no ToolList, gives an empty list.
                if (m_ToolInformationList != null)
                {
                    // Items are added with false as the second argument; GetToolInformations
                    // passes true for the same data, so the two ways of reading the tool list can
                    // give different results.
                    foreach (var machineItem in m_ToolInformationList) toolList.Add(machineItem, false);
                }
                return toolList; 
            }
            set
            {
                // Copies item references into a new array, so later adds or removals on the list
                // passed in do not change this item.
                m_ToolInformationList = new ToolInformationItem[value.Count];
                for (int i = 0; i < value.Count; i++)
                {
                    m_ToolInformationList[i] = value.At(i);
                }
            }
        }

        /// <summary>
        /// XML-Files doesn't support a list so we must have a normal array
        /// </summary>
        [XmlArray("TwinToolList", IsNullable = false)]
        public ToolInformationItem[] m_TwinToolsInformationList;
        #endregion

        #region Xml interface method for tool list
        /// <summary>
        /// Get all tool informations from XML-field
        /// </summary>
        /// <param name="toolArchive">Output tool archive list</param>
        public void GetToolInformations(out ToolInformationList toolArchive)
        {
            toolArchive = new ToolInformationList();
            if (m_ToolInformationList != null)
            {
                var myToolArchive = new ToolInformationList();
                // Passes true, unlike the Tools getter and both twin-tool readers, which pass
                // false.
                foreach (var machineItem in m_ToolInformationList) myToolArchive.Add(machineItem, true);
                toolArchive = myToolArchive;
            }
        }
        /// <summary>
        /// Set all tool informations to the Xml-field
        /// </summary>
        /// <param name="toolList">Input tool archive list</param>
        public void SetToolInformations(ToolInformationList toolList)
        {
            m_ToolInformationList = new ToolInformationItem[toolList.Count];
            for (int i = 0; i < toolList.Count; i++)
            {
                m_ToolInformationList[i] = toolList.At(i);
            }
        }
        #endregion

        #region Xml interface method for twin tool list
        /// <summary>
        /// Get all twin tool informations from XML-field
        /// </summary>
        /// <param name="twinToolArchive">Output twin tool archive list</param>
        public void GetTwinToolInformations(out ToolInformationList twinToolArchive)
        {
            twinToolArchive = new ToolInformationList();
            if (m_TwinToolsInformationList != null)
            {
                var myToolArchive = new ToolInformationList();
                // Passes false, matching the TwinTools getter.
                foreach (var machineItem in m_TwinToolsInformationList) myToolArchive.Add(machineItem, false);
                twinToolArchive = myToolArchive;
            }
        }

        /// <summary>
        /// Set all twin tool informations to the Xml-field
        /// </summary>
        /// <param name="toolList">input twin tool archive list</param>
        public void SetTwinToolInformations(ToolInformationList toolList)
        {
            m_TwinToolsInformationList = new ToolInformationItem[toolList.Count];
            for (int i = 0; i < toolList.Count; i++)
            {
                m_TwinToolsInformationList[i] = toolList.At(i);
            }
        }
        #endregion

        [XmlIgnore]
        public ToolInformationList TwinTools
        {
            get
            {
                var toolList = new ToolInformationList();
                if (m_TwinToolsInformationList != null)
                {
                    foreach (var machineItem in m_TwinToolsInformationList) toolList.Add(machineItem, false);
                }
                return toolList;
            }
            set
            {
                m_TwinToolsInformationList = new ToolInformationItem[value.Count];
                for (int i = 0; i < value.Count; i++)
                {
                    m_TwinToolsInformationList[i] = value.At(i);
                }
            }
        }
    }
}
