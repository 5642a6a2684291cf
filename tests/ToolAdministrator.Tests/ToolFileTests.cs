/*
 * Round-trips SUM3D tool files through UtilityFunctions: .tmp files in versions 1.0, 1.1 and 1.2,
 * and .arl files made of <TOOLSTART>/<TOOLEND> blocks. The readers fill a ToolInformationList, the
 * tests change the tools, and the writers rewrite the file, which is then checked line by line or
 * parsed again. xUnit builds a new instance for each test, so the constructor sets the current
 * folder before each one and the relative file names land beside the test assembly.
 * UtilityFunctions.FileVersion keeps the version of the last file read.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace ToolAdministrator.Tests
{
    /// <summary>
    /// The SUM3D .tmp and .arl tool files, read into a ToolInformationList and written back. The
    /// program finds tool files by names relative to its own folder, so the files are made there.
    /// </summary>
    public class ToolFileTests
    {
        public ToolFileTests()
        {
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
        }

        private static ToolInformationList ReadTmp(string name, string content, out string machineName)
        {
            File.WriteAllText(name, content);
            ToolInformationList tools = new ToolInformationList();
            machineName = "";
            // machineName is filled from a 1.2 header, as the v12 case shows.
            Assert.True(UtilityFunctions.readFileFromSUM3D(ref name, ref tools, ref machineName));
            return tools;
        }

        [Fact]
        public void EachTmpVersionIsRead()
        {
            string machineName;
            // Version 1.0 has a count line, then id|position|name|material|hours per tool. A life
            // of 2.7 h has an Hours part of 2, and reading the file sets the controller's machine
            // name to DWX-52DC.
            ToolInformationList v10 = ReadTmp("v10.tmp", "2\n11|1|Drill|Zirconium|10\n12|2|Mill|Pmma|2.7\n", out machineName);
            Assert.Equal(new[] { "1 Drill Zirconium 10", "2 Mill Pmma 2" },
                         v10.Cast<ToolInformationItem>().Select(t => $"{t.Position} {t.Name} {t.Material} {t.ProgrammedLife.Hours}"));
            Assert.Equal("DWX-52DC", UtilityFunctions.m_machineController._machineName);

            // 1.1: the last field is the used share of the life.
            ToolInformationItem v11 = ReadTmp("v11.tmp", "1\n21|3|Drill|Zirconium|10|0|25\n", out machineName).At(0);
            Assert.Equal(1.1, UtilityFunctions.FileVersion);
            // 25 % used of a 10 h life is 0.25 × 36000 = 9000 s of work time.
            Assert.Equal(9000, v11.WorkTime.TotalSeconds);

            // 1.2: the remaining share, then the diameter; the header names the machine.
            ToolInformationItem v12 = ReadTmp("v12.tmp", "DWX-52DCi|1\n31|4|Drill|Zirconium|10|0|75|2.5\n", out machineName).At(0);
            Assert.Equal(1.2, UtilityFunctions.FileVersion);
            Assert.Equal("DWX-52DCi", machineName);
            // 75 % remaining of 10 h leaves 25 % used, again 9000 s.
            Assert.Equal(9000, v12.WorkTime.TotalSeconds);
            Assert.Equal(2.5, v12.Diameter);

            // A 1.0 file read after a 1.2 one is read as 1.0 again.
            Assert.Equal(10, ReadTmp("v10.tmp", "1\n11|1|Drill|Zirconium|10\n", out machineName).At(0).ProgrammedLife.Hours);
        }

        [Fact]
        public void TmpIsWrittenBackFromTheTemplate()
        {
            string name = "write.tmp", machineName;
            // A 1.2 file with a machine header. The id 42.7 is kept exactly as written.
            ToolInformationList tools = ReadTmp(name, "DWX-52DC|2\n41|1|Drill|Zirconium|10|0|100|2.5\n42.7|2|Mill|Pmma|8|0|100|1\n", out machineName);
            foreach (ToolInformationItem tool in tools)
            {
                tool.Name += "X";
                // Hours / 2 is integer division: 10 gives 5 and 8 gives 4, each half the life, so
                // the remaining share written is 50.
                tool.WorkTime = new ToolLife(0, 0, tool.ProgrammedLife.Hours / 2);
                tool.IsChanged = true;
            }

            // Written the same under a culture with a decimal comma.
            System.Globalization.CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // Under de-DE, 2.5 would format as 2,5. The expected line still holds 2.5, so the
            // written file does not follow the thread culture.
            Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try { Assert.True(UtilityFunctions.WriteFileForSum3D(name, tools)); }
            finally { Thread.CurrentThread.CurrentCulture = culture; }

            // The written header holds only the count, not the machine name read from the file.
            Assert.Equal(new[] { "2", "41|1|DrillX|Zirconium|10|0|50|2.5", "42.7|2|MillX|Pmma|8|0|50|1" }, File.ReadAllLines(name));
            Assert.Equal(new[] { "DrillX", "MillX" }, ReadTmp(name, File.ReadAllText(name), out machineName).Cast<ToolInformationItem>().Select(t => t.Name));
        }

        [Fact]
        public void TmpWithAPositionOutsideTheMagazineIsRefused()
        {
            File.WriteAllText("bad.tmp", "1\n51|17|Drill|Zirconium|10\n");
            // Position 17 in the only tool line is what makes validation return false.
            Assert.False(UtilityFunctions.ValidateFileFromSum3D("bad.tmp"));
        }

        [Fact]
        public void SavingUnderAnotherExtensionEndsWithAMessage()
        {
            // "All Files" lets the user pick any name; SaveFile then shows its error message,
            // which the timer closes as the user would.
            File.WriteAllText("tools.txt", ArlBlock(1, "DWX-52DC", 1, "Drill/A1-zr", 10));
            bool saved = true;
            // SaveFile runs on its own STA thread. While its message box pumps messages there, the
            // WinForms timer can tick and close every open form, and the test thread only waits.
            Thread save = new Thread(() =>
            {
                System.Windows.Forms.Timer closer = new System.Windows.Forms.Timer { Interval = 100 };
                closer.Tick += (sender, e) => { foreach (Form shown in Application.OpenForms.Cast<Form>().ToArray()) shown.Close(); };
                closer.Start();
                saved = UtilityFunctions.SaveFile("tools.txt", new ToolInformationList(), true);
            }) { IsBackground = true };
            save.SetApartmentState(ApartmentState.STA);
            save.Start();

            // Being a background thread, it does not keep the process alive if SaveFile has not
            // returned within the 10 s join.
            Assert.True(save.Join(10000), "SaveFile did not return");
            Assert.False(saved);
            // The .txt file still holds its block, so nothing was written over it.
            Assert.Contains("Drill/A1-zr", File.ReadAllText("tools.txt"));
        }

        [Fact]
        public void ArlSavedWithOneOfTwoSameToolsRewritesTheOtherAndAddsNoLifeLines()
        {
            string name = "same.arl";
            // Tools 1 and 2 share the description Drill/A1-zr, and tool 3 has a programmed life of
            // 0.
            File.WriteAllText(name, ArlBlock(3, "DWX-52DC", 3, "Mill/B2-zr", 0) + ArlBlock(1, "DWX-52DC", 1, "Drill/A1-zr", 10)
                                    + ArlBlock(2, "DWX-52DC", 2, "Drill/A1-zr", 10));
            ToolInformationList tools = new ToolInformationList();
            Assert.True(UtilityFunctions.readFileArl(ref name, ref tools, "DWX-52DC", UtilityFunctions.aliasFunction.Zirconium));

            // The selection of a file of more than 16 tools keeps one tool of each same group.
            ToolInformationList selected = new ToolInformationList();
            // Tool 2 is left out, so only its same-tool link from tool 1 can bring its block into
            // the write.
            foreach (ToolInformationItem tool in tools.Cast<ToolInformationItem>().Where(t => t.ID != 2))
            {
                selected.Add(tool, false);
            }
            selected.At(selected.SearchToolByID(1)).Name = "Bur";
            Assert.True(UtilityFunctions.WriteFileArl(name, selected));

            string[] lines = File.ReadAllLines(name);
            // Both Drill blocks are renamed and keep their /A1-zr suffix, and the file's block
            // order stays Mill, Bur, Bur.
            Assert.Equal(new[] { "Mill/B2-zr", "Bur/A1-zr", "Bur/A1-zr" }, lines.Where(l => l.Contains("Description=")).Select(l => l.Split('=')[1]));
            // The tool without a programmed life keeps its one life line.
            Assert.Equal(new[] { "0", "10", "10" }, lines.Where(l => l.Contains("MaxProgrammed=")).Select(l => l.Split('=')[1]));
        }

        /// <summary>
        /// Builds one .arl block. DialogTests also uses it for its seventeen-tool file.
        /// </summary>
        internal static string ArlBlock(int id, string machine, int toolNumber, string description, int life)
        {
            return $"<TOOLSTART>\n  ID={id}\n  Machine={machine}\n  ToolNumber={toolNumber}\n  Description={description}\n  MaxProgrammed={life}\n<TOOLEND>\n";
        }

        [Fact]
        public void ArlIsReadForOneMachineAndTwinsAreWrittenTogether()
        {
            string name = "tools.arl";
            File.WriteAllText(name, ArlBlock(1, "DWX-52DC", 1, "Drill/A1-zr", 10) + ArlBlock(2, "DWX-52DC", 2, "Drill/A1-zr", 10)
                                    + ArlBlock(3, "DWX-52D", 3, "Mill/B2-pmma", 5) + ArlBlock(4, "DWX-52DC", 4, "Mill/B2-pmma", 5));
            ToolInformationList tools = new ToolInformationList();

            // The " #1" suffix still matches the DWX-52DC blocks. The DWX-52D block is not read,
            // and neither is block 4, whose description ends in -pmma rather than -zr.
            Assert.True(UtilityFunctions.readFileArl(ref name, ref tools, "DWX-52DC #1", UtilityFunctions.aliasFunction.Zirconium));

            // Each twin lists the other in SameToolIDs: tool 1 links 2, and tool 2 links 1.
            Assert.Equal(new[] { "1 1 Drill 10 2", "2 2 Drill 10 1" }, tools.Cast<ToolInformationItem>()
                .Select(t => $"{t.ID} {t.Position} {t.Name} {t.ProgrammedLife.Hours} {string.Join(",", t.SameToolIDs)}"));

            // Twins keep one name and life, as the table edit sets them; each keeps its position.
            foreach (ToolInformationItem tool in tools)
            {
                tool.Name = "Bur";
                tool.ProgrammedLife = new ToolLife(0, 0, 20);
            }
            // Only the first twin moves, to position 5.
            tools.At(0).Position = 5;
            Assert.True(UtilityFunctions.WriteFileArl(name, tools));

            string[] lines = File.ReadAllLines(name);
            // Only the first ToolNumber changes; the two blocks that were not read keep theirs.
            Assert.Equal(new[] { "5", "2", "3", "4" }, lines.Where(l => l.Contains("ToolNumber=")).Select(l => l.Split('=')[1]));
            Assert.Equal(new[] { "Bur/A1-zr", "Bur/A1-zr", "Mill/B2-pmma", "Mill/B2-pmma" }, lines.Where(l => l.Contains("Description=")).Select(l => l.Split('=')[1]));
            // Both twins write the new 20 h life, and the unread blocks keep 5.
            Assert.Equal(new[] { "20", "20", "5", "5" }, lines.Where(l => l.Contains("MaxProgrammed=")).Select(l => l.Split('=')[1]));
            tools = new ToolInformationList();
            // Read back in file order: tool 1 at position 5, then tool 2 at position 2.
            Assert.True(UtilityFunctions.readFileArl(ref name, ref tools, "DWX-52DC", UtilityFunctions.aliasFunction.Zirconium));
            Assert.Equal(new[] { "5 Bur 20", "2 Bur 20" }, tools.Cast<ToolInformationItem>().Select(t => $"{t.Position} {t.Name} {t.ProgrammedLife.Hours}"));
        }
    }
}
