/*
 * Saves and reloads the program's XML configuration through UtilityFunctions. Both tests reset its
 * static m_xmlDataManagerFileName and m_DataManager before use. ReadConfigurationFile returns
 * false for a file that is not there and writes one with 15 default colours. After changes,
 * WriteConfigurationFile saves the file, and a fresh XMLDataManager read back shows what was kept,
 * including a palette cut short in the file.
 */
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace ToolAdministrator.Tests
{
    /// <summary>
    /// The XML configuration kept beside the program: colours and options, and per machine its
    /// tool list and twin list.
    /// </summary>
    public class ConfigurationTests
    {
        /// <summary>
        /// Builds a tool with programmed life ToolLife(0, 30, 10) and work time ToolLife(0, 0, 4).
        /// Read back, these give 37800 s (10 h 30 min) and 14400 s (4 h), so the arguments run
        /// seconds, minutes, hours.
        /// </summary>
        private static ToolInformationItem Tool(long id, int position, string name, bool primary)
        {
            ToolInformationItem tool = new ToolInformationItem(position, new ToolLife(0, 30, 10), primary, UtilityFunctions.aliasFunction.Zirconium,
                                                               name, 2.5, false, false, new ToolLife(0, 0, 4), new System.Collections.Generic.List<long>());
            tool.ID = id;
            return tool;
        }

        [Fact]
        public void ConfigurationIsCreatedWithDefaultsAndKeepsEachMachinesTools()
        {
            string fileName = Path.Combine(Path.GetTempPath(), "ToolAdministrator.Tests.config");
            // Deleting the file first means the read below finds no file and must create the
            // defaults.
            File.Delete(fileName);
            UtilityFunctions.m_xmlDataManagerFileName = fileName;
            UtilityFunctions.m_DataManager = new XMLDataManager();

            Assert.False(UtilityFunctions.ReadConfigurationFile(fileName));
            // Splitting on "<ColorEx " yields one more part than there are occurrences, hence the
            // minus one.
            Assert.Equal(15, File.ReadAllText(fileName).Split(new[] { "<ColorEx " }, StringSplitOptions.None).Length - 1);

            // As the main window saves on closing: the tools, then the twins taken from them.
            ToolInformationList tools = new ToolInformationList();
            // Two tools are named Drill: the primary in position 1 and the other in position 7.
            // SetTwinToolArchive takes only the non-primary one from them, read back below as "2 7
            // False".
            tools.Add(Tool(1, 1, "Drill", true), false);
            tools.Add(Tool(2, 7, "Drill", false), false);
            ToolInformationList twins = new ToolInformationList();
            UtilityFunctions.SetTwinToolArchive(ref twins, tools);
            UtilityFunctions.m_DataManager.ModifyMachineToolArchiveListFromMachineName("DWX-52DC-1", tools);
            UtilityFunctions.m_DataManager.ModifiyMachineTwinToolArchiveListFromMachineName("DWX-52DC-1", twins);
            ToolInformationList otherTools = new ToolInformationList();
            otherTools.Add(Tool(3, 2, "Mill", true), false);
            // The second machine gets a tool list but no twin list, and it reads back with an
            // empty twin list.
            UtilityFunctions.m_DataManager.ModifyMachineToolArchiveListFromMachineName("DWX-52D-2", otherTools);
            UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage = true;
            UtilityFunctions.WriteConfigurationFile(fileName);

            // A new manager drops everything held in memory, so the asserts below see only what
            // the file kept.
            UtilityFunctions.m_DataManager = new XMLDataManager();
            Assert.True(UtilityFunctions.ReadConfigurationFile(fileName));
            Assert.True(UtilityFunctions.m_DataManager.m_ConfigurationItems.showPercentage);
            Assert.Equal(System.Drawing.Color.Aquamarine, (System.Drawing.Color)UtilityFunctions.m_DataManager.m_ConfigurationItems.ColorList[0]);
            UtilityFunctions.m_DataManager.GetMachineToolArchiveList(out MachineToolArchiveList machines);
            Assert.Equal(new[] { "1 1 Drill 37800 14400 2.5", "2 7 Drill 37800 14400 2.5" }, machines.GetToolListFromMachineName("DWX-52DC-1")
                .Cast<ToolInformationItem>().Select(t => $"{t.ID} {t.Position} {t.Name} {t.ProgrammedLife.TotalSeconds} {t.WorkTime.TotalSeconds} {t.Diameter}"));
            Assert.Equal(new[] { "2 7 False" }, machines.GetTwinToolListFromMachineName("DWX-52DC-1")
                .Cast<ToolInformationItem>().Select(t => $"{t.ID} {t.Position} {t.isPrimary}"));
            Assert.Equal(new[] { "Mill" }, machines.GetToolListFromMachineName("DWX-52D-2").Cast<ToolInformationItem>().Select(t => t.Name));
            Assert.Empty(machines.GetTwinToolListFromMachineName("DWX-52D-2").Cast<ToolInformationItem>());
        }

        [Fact]
        public void ConfigurationSavedWithFewerColoursTakesTheDefaultsForTheRest()
        {
            string fileName = Path.Combine(Path.GetTempPath(), "ToolAdministrator.Colours.config");
            File.Delete(fileName);
            UtilityFunctions.m_xmlDataManagerFileName = fileName;
            UtilityFunctions.m_DataManager = new XMLDataManager();
            UtilityFunctions.ReadConfigurationFile(fileName);
            // The file as saved with a palette of three colours, the first one changed.
            string[] parts = File.ReadAllText(fileName).Split(new[] { "<ColorEx " }, StringSplitOptions.None);
            // Keeps the text before the first colour plus three ColorEx entries, renames the first
            // colour to Navy, and rejoins the rest from </ColorList>, which drops the other twelve
            // colours.
            File.WriteAllText(fileName, string.Join("<ColorEx ", parts.Take(4)).Replace("Aquamarine", "Navy") + parts.Last().Substring(parts.Last().IndexOf("</ColorList>")));

            UtilityFunctions.m_DataManager = new XMLDataManager();
            Assert.True(UtilityFunctions.ReadConfigurationFile(fileName));
            // Navy, Brown and DarkOrange come from the file. From the fourth entry on, starting
            // with DarkSalmon, the list up to 15 is filled from the defaults.
            Assert.Equal(new[] { "Navy", "Brown", "DarkOrange", "DarkSalmon" }, UtilityFunctions.m_DataManager.m_ConfigurationItems.ColorList.Take(4).Select(c => ((System.Drawing.Color)c).Name));
            Assert.Equal(15, UtilityFunctions.m_DataManager.m_ConfigurationItems.ColorList.Length);
        }
    }
}
