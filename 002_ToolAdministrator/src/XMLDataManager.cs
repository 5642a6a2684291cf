/*
 * Holds the program's saved data: configuration, per-machine tool and twin-tool archives, and a
 * last-modified stamp, all written to and read from XML through XmlSerializer, with this class as
 * the root type. ReadFile deserializes a temporary instance and copies only parts of it into this
 * one. It fills missing or short colour lists from UtilityFunctions.m_DefaultColorList. CreateFile
 * stamps the current time and writes the whole object. The two Modify methods first make sure a
 * machine entry exists, growing the array by one if needed, then attach a tool list or a twin-tool
 * list. The Get and Set methods convert the array to and from a MachineToolArchiveList.
 */
using System;
using System.Xml.Serialization;
using System.IO;

using System.Diagnostics.CodeAnalysis;

namespace ToolAdministrator
{
    /// <summary>
    /// XmlSerializer writes the public fields of this class, under a fixed root element name and
    /// namespace.
    /// </summary>
    [Serializable()]
    [XmlRoot(ElementName = "ToolAdministrator", Namespace = "http://www.belbevia.com", IsNullable = false)]
    public class XMLDataManager
    {
        /// <summary>
        /// Created in the constructor, so it stays non-null after deserializing a file that lacks
        /// the element. ReadFile relies on this when it reads the temporary copy's settings.
        /// </summary>
        [XmlElement("Configuration")]
        public ConfigurationItems m_ConfigurationItems;

        /// <summary>
        /// Each entry becomes its own repeated Machine element, with no wrapper element. The field
        /// is null when there are no machines.
        /// </summary>
        [XmlElement("Machine", IsNullable = false)]
        public MachineToolArchiveItem[] m_machineToolArchives;

        public string LastModifiedDate;

        public XMLDataManager()
        {
            m_ConfigurationItems = new ConfigurationItems();
        }

        #region Auxiliary  methods

        /// <summary>
        /// The comparison is case-sensitive; a null array counts as no machines.
        /// </summary>
        public bool IsMachinePresent(string machineName)
        {
            if (m_machineToolArchives == null)
                return false;

            foreach (MachineToolArchiveItem item in m_machineToolArchives)
            {
                if (String.Compare(item.MachineName, machineName) == 0)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Replaces the Tools of the named machine, adding the machine first if it is missing, and
        /// returns true once the list is attached.
        /// </summary>
        public bool ModifyMachineToolArchiveListFromMachineName(string machineName, ToolInformationList toolList)
        {
            // while reading the file of a machine that beeing not into the xml it will create a new one
            if (m_machineToolArchives == null)
                m_machineToolArchives = new MachineToolArchiveItem[] { new MachineToolArchiveItem(machineName) };
            // if the machine is not present into the file it will add it
            else if (!IsMachinePresent(machineName))
            {
                // Grows the array by one. For example, with 2 machines the existing items are
                // copied into a new array of length 3, and the new machine goes at index 2.
                int numMachines = m_machineToolArchives.Length;
                MachineToolArchiveList tempMachineToolList = new MachineToolArchiveList();
                for (int i = 0; i < numMachines; i++)
                    tempMachineToolList.Add(m_machineToolArchives[i]);

                m_machineToolArchives = new MachineToolArchiveItem[numMachines + 1];
                for (int i = 0; i < numMachines; i++)
                    m_machineToolArchives[i] = tempMachineToolList.At(i);
                m_machineToolArchives[numMachines] = new MachineToolArchiveItem(machineName);
            }

            //Assigns the toollist to the machine
            foreach (MachineToolArchiveItem item in m_machineToolArchives)
            {
                if (String.Compare(item.MachineName, machineName) == 0)
                {
                    item.Tools = toolList;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Does the same as the method above, but sets TwinTools, so a machine can be created by
        /// either method.
        /// </summary>
        public bool ModifiyMachineTwinToolArchiveListFromMachineName(string machineName, ToolInformationList twinToolList)
        {
            // while reading the file of a machine that beeing not into the xml it will create a new one
            if (m_machineToolArchives == null)
                m_machineToolArchives = new MachineToolArchiveItem[] { new MachineToolArchiveItem(machineName) };
            // if the machine is not present into the file it will add it
            else if (!IsMachinePresent(machineName))
            {
                int numMachines = m_machineToolArchives.Length;
                MachineToolArchiveList tempMachineToolList = new MachineToolArchiveList();
                for (int i = 0; i < numMachines; i++)
                    tempMachineToolList.Add(m_machineToolArchives[i]);

                m_machineToolArchives = new MachineToolArchiveItem[numMachines + 1];
                for (int i = 0; i < numMachines; i++)
                    m_machineToolArchives[i] = tempMachineToolList.At(i);
                m_machineToolArchives[numMachines] = new MachineToolArchiveItem(machineName);
            }

            //Assigns the totalToollist to the machine
            foreach (MachineToolArchiveItem item in m_machineToolArchives)
            {
                if (String.Compare(item.MachineName, machineName) == 0)
                {
                    item.TwinTools = twinToolList;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The list is always created, so a data set with no machines gives an empty list rather
        /// than null.
        /// </summary>
        public void GetMachineToolArchiveList(out MachineToolArchiveList machineToolArchive)
        {
            machineToolArchive = new MachineToolArchiveList();
            if (m_machineToolArchives != null)
            {
                foreach (MachineToolArchiveItem item in m_machineToolArchives)
                    machineToolArchive.Add(item);
            }
        }

        /// <summary>
        /// The array is replaced outright, so machines missing from the list are dropped.
        /// </summary>
        public void SetMachineToolArchiveList(MachineToolArchiveList machineToolArchive)
        {
            m_machineToolArchives = new MachineToolArchiveItem[machineToolArchive.Count];
            for (int i = 0; i < machineToolArchive.Count; i++)
                m_machineToolArchives[i] = machineToolArchive.At(i);
        }

        #endregion

        #region Read/Create file methods

        /// <summary>
        /// FileMode.Open requires the file to already exist. An empty file skips deserialization,
        /// so defaults are used: default colours, the settings of a fresh ConfigurationItems, and
        /// the current time. Machines are replaced only when the file has some.
        /// </summary>
        public void ReadFile(string filename)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XMLDataManager));
            // Unknown elements and attributes are printed to the console instead of stopping the
            // read.
            serializer.UnknownNode += new XmlNodeEventHandler(serializer_UnknownNode);
            serializer.UnknownAttribute += new XmlAttributeEventHandler(serializer_UnknownAttribute);

            XMLDataManager tempData = new XMLDataManager();
            FileStream fs = new FileStream(filename, FileMode.Open);
            if (fs.Length != 0)
                tempData = (XMLDataManager)serializer.Deserialize(fs);
            fs.Close();
            if (tempData.m_machineToolArchives != null)
                m_machineToolArchives = tempData.m_machineToolArchives;
            //--------//
            if (tempData.m_ConfigurationItems.ColorList == null)
            {
                m_ConfigurationItems.ColorList = new ColorEx[UtilityFunctions.m_DefaultColorList.Count];
                for (int i = 0; i < UtilityFunctions.m_DefaultColorList.Count; i++)
                    m_ConfigurationItems.ColorList[i] = UtilityFunctions.m_DefaultColorList[i];
            }
            else
            {
                // The new array always has as many entries as there are default colours. For
                // example, 3 saved and 5 defaults gives 3 from the file plus 2 defaults, while 7
                // saved and 5 defaults drops the last 2 saved colours.
                int savedCount = tempData.m_ConfigurationItems.ColorList.Length;
                m_ConfigurationItems.ColorList = new ColorEx[UtilityFunctions.m_DefaultColorList.Count];
                // The saved colours are copied, one for each default colour; entries past the
                // file's count take the default colours.
                for (int i = 0; i < m_ConfigurationItems.ColorList.Length; i++)
                    m_ConfigurationItems.ColorList[i] = i < savedCount ? tempData.m_ConfigurationItems.ColorList[i] : (ColorEx)UtilityFunctions.m_DefaultColorList[i];
            }
            
            // These four settings always take the file's values, or a fresh ConfigurationItems'
            // values when the file is empty or has no Configuration element.
            m_ConfigurationItems.lockSlot = tempData.m_ConfigurationItems.lockSlot;
            m_ConfigurationItems.columnNameVisible = tempData.m_ConfigurationItems.columnNameVisible;
            m_ConfigurationItems.columnDiameterVisible = tempData.m_ConfigurationItems.columnDiameterVisible;
            m_ConfigurationItems.showPercentage = tempData.m_ConfigurationItems.showPercentage;
            //----------//

            if (tempData.LastModifiedDate != null)
                LastModifiedDate = tempData.LastModifiedDate;
            else
                LastModifiedDate = DateTime.Now.ToLongDateString() + " " + DateTime.Now.ToLongTimeString(); 

        }

        /// <summary>
        /// Overwrites any existing file as UTF-8, and sets the stamp just before serializing so the
        /// file records its own save time.
        /// </summary>
        public void CreateFile(string filename)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(XMLDataManager));
            TextWriter textWriter = new StreamWriter(filename, false, System.Text.Encoding.UTF8);
            LastModifiedDate = DateTime.Now.ToLongDateString() + " " + DateTime.Now.ToLongTimeString(); 
            serializer.Serialize(textWriter, this);
            textWriter.Close();
        }

        #endregion

        void serializer_UnknownNode(object sender, XmlNodeEventArgs e)
        {
            // Unknown elements are only logged to the console; reading goes on.
            Console.WriteLine("Unknown Node:" + e.Name + "\t" + e.Text);
        }

        void serializer_UnknownAttribute(object sender, XmlAttributeEventArgs e)
        {
            System.Xml.XmlAttribute attr = e.Attr;
            // Unknown attributes are only logged to the console, as name='value'; reading goes on.
            Console.WriteLine("Unknown attribute " + attr.Name + "='" + attr.Value + "'");
        }

    }
}
