/*
 * Static helpers for a tool-list editor: they load and save tool lists in a block-structured .arl
 * text format and a pipe-separated .tmp format, translate material names between string-table
 * display names and short codes, and turn machine-controller queries into display values. ReadFile
 * picks a parser by extension; the .tmp parser first calls ValidateFileFromSum3D, which sets the
 * static m_FileVersion that decides how many fields each line is parsed for. SaveFile copies the
 * source file to a free temporary name, rewrites it with WriteFileArl or WriteFileForSum3D, then
 * copies it over the target. Configuration, controller and detected version live in static fields
 * shared by every caller.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using System.Diagnostics;
using System.Reflection;

namespace ToolAdministrator
{
    /// <summary>
    /// Holds only static members, so every form that calls these methods works on the same
    /// configuration store, machine controller and last detected file version.
    /// </summary>
    public class UtilityFunctions
    {
        private static bool m_bTestDialogAlreadyShown = false;
        /// <summary>
        /// Version of the last .tmp file checked by ValidateFileFromSum3D: 1.0, 1.1 or 1.2.
        /// readFileFromSUM3D reads it to choose the field layout, so validation of the same file
        /// must run first, and validating another file in between replaces the value.
        /// </summary>
        private static double m_FileVersion = 1.0;
        private static bool m_bAdvanceModeEnabled = false;
        /// <summary>
        /// Name of the job description file that the three Get...InFile methods look for inside a
        /// machining directory.
        /// </summary>
        public static string m_jobDataDefaultFilename = "job_data.txt";
        /// <summary>
        /// Folder named cnc under the application base directory, joined by plain string
        /// concatenation.
        /// </summary>
        public static string m_DefaultConfiguration_DirectoryToAnalyze = AppDomain.CurrentDomain.BaseDirectory + "cnc";
        public static long m_DefaultConfiguration_Timer = 1000;
        /// <summary>
        /// Fifteen default colours; ReadConfigurationFile copies indices 0 to 14 from here when no
        /// configuration file exists, so this list must keep at least fifteen entries.
        /// </summary>
        public static List<System.Drawing.Color> m_DefaultColorList = GetDefaultColorList();
        static CNCTimer FileWatcherTimer = new CNCTimer();
        /// <summary>
        /// Configuration file path: base directory, a backslash, the running process name and the
        /// extension .config.
        /// </summary>
        public static string m_xmlDataManagerFileName = AppDomain.CurrentDomain.BaseDirectory + "\\" + Process.GetCurrentProcess().ProcessName + ".config";
        /// <summary>
        /// Shared configuration store; ReadConfigurationFile fills it from disk or with defaults,
        /// and AddColorToList reads its ColorList.
        /// </summary>
        public static XMLDataManager m_DataManager = new XMLDataManager();
        /// <summary>
        /// Single controller behind every machine query below; it starts with type UNKNOWN, and
        /// readFileFromSUM3D sets its _machineName from the header line of a .tmp file.
        /// </summary>
        public static machineController m_machineController = new machineController(machineController.machineTypeEnum.UNKNOWN);
        /// <summary>
        /// Short material codes, searched in this order by ExtractToolMaterialFromName, which stops
        /// at the first code found anywhere in the text. A code that is a prefix of a longer one
        /// still resolves, because the text from the match position to the end is what gets
        /// compared: in xx-ti5 the code ti is found first and the tail ti5 maps to Titanium5.
        /// </summary>
        public static List<string> aliasName = new List<string>(
            new string[] { "al", "cl", "cpeek", "crco", "pmmac", "cr", "gc", "fg", "gyps", "pu", "peek", "pmma", "sm",
                           "ti", "ti2", "ti5", "ult", "unknown", "ve", "wax", "wood", "zr", "zrhip", "zrt" });
        /// <summary>
        /// Label and pattern pairs separated by |; their order gives filter indices 1 to 4 for all
        /// files, .arl, .xml and .tmp. Both the open and the save dialog use it.
        /// </summary>
        public static string openDialogFilter = "All Files (*.*)|*.*|ARL Files (*.arl)|*.arl|eXtensible Markup Language File (*xml)|*.xml|SUM3D file (*tmp)|*.tmp";

        /// <summary>
        /// Pairs each material's string-table display name, which follows the current UI language,
        /// with its fixed short code as stored in tool files. The conversion methods near the end
        /// compare against either side ignoring case.
        /// </summary>
        public static class aliasFunction
        {
            public static String Aluminium { get { return Languages.StringTables.MaterialName_Aluminium; } }
            public static String initAluminium { get { return "al"; } }

            public static String CeramicPeek { get { return Languages.StringTables.MaterialName_CeramicPeek; } }
            public static String initCeramicPeek { get { return "cpeek"; } }

            public static String ChromeCobalt { get { return Languages.StringTables.MaterialName_ChromeCobalt; } }
            public static String initChromeCobalt { get { return "crco"; } }

            public static String CleaningTool { get { return Languages.StringTables.MaterialName_CleaningTool; } }
            public static String initCleaningTool { get { return "cl"; } }

            public static String CompositePmma { get { return Languages.StringTables.MaterialName_CompositePmma; } }
            public static String initCompositePmma { get { return "pmmac"; } }

            public static String CompositeResine { get { return Languages.StringTables.MaterialName_CompositeResine; } }
            public static String initCompositeResine { get { return "cr"; } }

            public static String GlassCeramic { get { return Languages.StringTables.MaterialName_GlassCeramic; } }
            public static String initGlassCeramic { get { return "gc"; } }

            public static String FiberGlass { get { return Languages.StringTables.MaterialName_FiberGlass; } }
            public static String initFiberGlass { get { return "fg"; } }

            public static String Gypsum { get { return Languages.StringTables.MaterialName_Gypsum; } }
            public static String initGypsum { get { return "gyps"; } }

            public static String Polyurethane { get { return Languages.StringTables.MaterialName_Polyurethane; } }
            public static String initPolyurethane { get { return "pu"; } }

            public static String Peek { get { return Languages.StringTables.MaterialName_Peek; } }
            public static String initPeek { get { return "peek"; } }

            public static String Pmma { get { return Languages.StringTables.MaterialName_Pmma; } }
            public static String initPmma { get { return "pmma"; } }

            public static String SinteringMetal { get { return Languages.StringTables.MaterialName_SinteringMetal; } }
            public static String initSinteringMetal { get { return "sm"; } }

            public static String Titanium { get { return Languages.StringTables.MaterialName_Titanium; } }
            public static String initTitanium { get { return "ti"; } }

            public static String Titanium2 { get { return Languages.StringTables.MaterialName_TitaniumG2; } }
            public static String initTitanium2 { get { return "ti2"; } }

            public static String Titanium5 { get { return Languages.StringTables.MaterialName_TitaniumG5; } }
            public static String initTitanium5 { get { return "ti5"; } }

            public static String Ultimate { get { return Languages.StringTables.MaterialName_Ultimate; } }
            public static String initUltimate { get { return "ult"; } }

            /// <summary>
            /// No conversion method compares against this code; the text unknown still reaches the
            /// Unknown display name through their else branches.
            /// </summary>
            public static String Unknown { get { return Languages.StringTables.MaterialName_Unknown; } }
            public static String iniUnknown { get { return "unknown"; } }

            public static String VitaEnamic { get { return Languages.StringTables.MaterialName_VitaEnamic; } }
            public static String initVitaEnamic { get { return "ve"; } }

            public static String Wax { get { return Languages.StringTables.MaterialName_Wax; } }
            public static String initWax { get { return "wax"; } }

            public static String Wood { get { return Languages.StringTables.MaterialName_Wood; } }
            public static String initWood { get { return "wood"; } }

            public static String Zirconium { get { return Languages.StringTables.MaterialName_Zirconium; } }
            public static String initZirconium { get { return "zr"; } }

            public static String ZirconiumHip { get { return Languages.StringTables.MaterialName_ZirconiumHIP; } }
            public static String initZirconiumHip { get { return "zrhip"; } }

            public static String ZirconiumTranslucent { get { return Languages.StringTables.MaterialName_ZirconiumTranslucent; } }
            public static String initZirconiumTranslucent { get { return "zrt"; } }
        }

        /// <summary>
        /// Set and read by callers to remember whether the test dialog has already appeared in this
        /// run; no method in this class changes it.
        /// </summary>
        public static bool isTestDialogShown { get => m_bTestDialogAlreadyShown; set => m_bTestDialogAlreadyShown = value; }
        public static double FileVersion { get => m_FileVersion; set => m_FileVersion = value; }

        public static bool IsAdvancedModeEnabled { get => m_bAdvanceModeEnabled; set => m_bAdvanceModeEnabled = value; }

        /// <summary>
        /// Formats a second count as hours, minutes and seconds with two digits each.
        /// TimeSpan.Hours is the hour within a day, so whole days are dropped: 3725 gives
        /// 01h:02m:05s, while 90000 (25 hours) gives 01h:00m:00s.
        /// </summary>
        public static string GetTimeFromSeconds(uint seconds)
        {
            TimeSpan t = TimeSpan.FromSeconds(seconds);

            return string.Format("{0:D2}h:{1:D2}m:{2:D2}s",
             t.Hours,
             t.Minutes,
             t.Seconds);
        }

        /// <summary>
        /// Scans forward from the reader's current position to the first line that contains inValue
        /// anywhere, ignoring case, and returns that line without its first inValue.Length + 1
        /// characters, which assumes the key opens the line and one separator character follows.
        /// For the key Blank: and the line Blank: 98, the result is 98. Returns an empty string
        /// when no line matches; the matched line and all lines before it are consumed from the
        /// reader.
        /// </summary>
        public static string GetValueInFile(StreamReader inReader, string inValue)
        {
            string value = "";
            string buffer = "";

            while ((buffer = inReader.ReadLine()) != null)
            {
                if (buffer.IndexOf(inValue, StringComparison.OrdinalIgnoreCase) > -1)
                {
                    value = buffer.Substring(inValue.Length + 1);
                    break;
                }
            }

            return value;
        }

        /// <summary>
        /// Returns the Blank picture: value from job_data.txt in machiningDirectory, or an empty
        /// string when the file or the key is missing. Each of the three getters opens the file
        /// anew, so the order of keys inside the file does not matter to them.
        /// </summary>
        public static string GetPictureNameInFile(string machiningDirectory)
        {
            string pictureName = "";

            string FileName = machiningDirectory + "\\" + m_jobDataDefaultFilename;

            if (File.Exists(FileName))
            {
                StreamReader file = new StreamReader(FileName, Program.encoding);

                pictureName = GetValueInFile(file, "Blank picture:");

                file.Close();
            }

            return pictureName;
        }

        /// <summary>
        /// Same lookup as GetPictureNameInFile for the Blank: key; a Blank picture: line does not
        /// match it because the text Blank: does not occur in that line.
        /// </summary>
        public static string GetStockTypeInFile(string machiningDirectory)
        {
            string stockType = "";

            string FileName = machiningDirectory + "\\" + m_jobDataDefaultFilename;

            if (File.Exists(FileName))
            {
                StreamReader file = new StreamReader(FileName, Program.encoding);

                stockType = GetValueInFile(file, "Blank:");

                file.Close();
            }

            return stockType;
        }

        /// <summary>
        /// Same lookup for the Blank thickness: key; the value is returned as text, not converted
        /// to a number.
        /// </summary>
        public static string GetStockThicknessInFile(string machiningDirectory)
        {
            string stockThickness = "";

            string FileName = machiningDirectory + "\\" + m_jobDataDefaultFilename;

            if (File.Exists(FileName))
            {
                StreamReader file = new StreamReader(FileName, Program.encoding);

                stockThickness = GetValueInFile(file, "Blank thickness:");

                file.Close();
            }

            return stockThickness;
        }

        /// <summary>
        /// Builds a new list on each call, so callers may change their copy freely; it holds
        /// exactly fifteen colours, matching the fixed count of 15 used by AddColorToList and
        /// ReadConfigurationFile.
        /// </summary>
        public static List<System.Drawing.Color> GetDefaultColorList()
        {           
            return new List<System.Drawing.Color>(
            new System.Drawing.Color[] {
            System.Drawing.Color.Aquamarine,
            System.Drawing.Color.Brown,
            System.Drawing.Color.DarkOrange,
            System.Drawing.Color.DarkSalmon,
            System.Drawing.Color.DeepSkyBlue,
            System.Drawing.Color.Gold,
            System.Drawing.Color.Khaki,
            System.Drawing.Color.LightSteelBlue,
            System.Drawing.Color.Orchid,
            System.Drawing.Color.PaleVioletRed,
            System.Drawing.Color.Peru,
            System.Drawing.Color.Pink,
            System.Drawing.Color.Red,
            System.Drawing.Color.Tan,
            System.Drawing.Color.Yellow});
        }

        /// <summary>
        /// Appends configured colours 0 to 14 to colorList; the configuration's ColorList must hold
        /// at least fifteen entries, as ReadConfigurationFile sets up when it creates defaults, or
        /// the index throws.
        /// </summary>
        public static void AddColorToList(ref List<System.Drawing.Color> colorList)
        {
            for (int i = 0; i < 15; i++)
            {
                colorList.Add(m_DataManager.m_ConfigurationItems.ColorList[i]);
            }
        }

        /// <summary>
        /// Counts the tools in a file without loading them, or returns -1 when the file does not
        /// exist or no known extension is found. The extension test is a case-sensitive substring
        /// search, so .XML or .ARL in capitals count as unknown.
        /// </summary>
        public static int numberOfToolsInFile(string fileName)
        {
            int numberOfTools = -1;

            // Append directory.
            if (!File.Exists(fileName))
            { return numberOfTools; }
            // A path without a drive letter followed by :\ is treated as relative and prefixed
            // with the application base directory; existence was tested before that on the path as
            // given, which .NET resolves against the current directory.
            if (!fileName.Contains(":\\"))
            { fileName = AppDomain.CurrentDomain.BaseDirectory + fileName; }

            // Read file.
            try
            {
                if (fileName.IndexOf(".xml") != -1)
                {
                    XmlDocument doc = new XmlDocument();
                    doc.Load(fileName);
                    // Each Worksheet element anywhere in the XML document counts as one tool.
                    numberOfTools = doc.GetElementsByTagName("Worksheet").Count;
                }
                else if (fileName.IndexOf(".arl") != -1)
                {
                    // Every line containing TOOLSTART adds one, whatever the block holds, so the
                    // count can differ from what readFileArl keeps after its machine and material
                    // filters.
                    numberOfTools = 0;
                    StreamReader reader = new StreamReader(fileName, Program.encoding);
                    while (!reader.EndOfStream)
                    {
                        string strLine = reader.ReadLine();

                        if (strLine.IndexOf("TOOLSTART") != -1)
                        {
                            numberOfTools++;
                        }
                    }
                    reader.Close();

                }
                else if (fileName.IndexOf(".tmp") != -1)
                {
                    StreamReader reader = new StreamReader(fileName, Program.encoding);

                    int separatorPosition = -1;
                    // The first line holds the count either alone or after a prefix and a |
                    // separator: both 4 and prefix|4 give 4. Text that does not parse leaves
                    // TryParse's 0, not -1.
                    string strLine = reader.ReadLine();
                   

                    separatorPosition = strLine.IndexOf("|");

                    if (separatorPosition == -1)
                    {
                        Int32.TryParse(strLine, out numberOfTools);
                    }
                    else
                    {
                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        Int32.TryParse(strLine, out numberOfTools);
                    }

                    reader.Close();
                }
            }
            catch
            {
                // Any read or parse exception shows a loading error and the method returns the
                // count set so far: -1 for XML, or the lines counted so far for .arl.
                MessageBox.Show(Languages.StringTables.FileMessage_ErrorOnLoading, Languages.StringTables.ToolAdministrator_Title);
            }

            return numberOfTools;
        }

        /// <summary>
        /// Only checks that the file exists, showing a message when it does not; the content is not
        /// inspected.
        /// </summary>
        public static bool ValidateFileArl(string fileName)
        {
            // Append directory.
            if (!File.Exists(fileName))
            {
                MessageBox.Show(Languages.StringTables.FileMessage_DoesNotExist, Languages.StringTables.ToolAdministrator_Title);
                return false;
            }

            if (!fileName.Contains(":\\"))
            { fileName = AppDomain.CurrentDomain.BaseDirectory + fileName; }

            return true;
        }

        /// <summary>
        /// Same existence check as ValidateFileArl; the XML content is not inspected.
        /// </summary>
        public static bool ValidateFileXML(string fileName)
        {
            // Append directory.
            if (!File.Exists(fileName))
            {
                MessageBox.Show(Languages.StringTables.FileMessage_DoesNotExist, Languages.StringTables.ToolAdministrator_Title);
                return false;
            }

            if (!fileName.Contains(":\\"))
            { fileName = AppDomain.CurrentDomain.BaseDirectory + fileName; }

            return true;
        }

        // Return false if the file is not SUM3D
        public static bool ValidateFileFromSum3D(string fileName)
        {
            // Append directory.
            if (!File.Exists(fileName))
            {
                MessageBox.Show(Languages.StringTables.FileMessage_DoesNotExist, Languages.StringTables.ToolAdministrator_Title);
                return false;
            }
            
            if (!fileName.Contains(":\\"))
            { fileName = AppDomain.CurrentDomain.BaseDirectory + fileName; }

            // Read file. Each file starts as 1.0, so an earlier file's version does not carry over.
            m_FileVersion = 1.0;
            // Each of the count lines after the header must read ID|position|name|material|hours,
            // with optional further fields: an ID other than (null), a position from 1 to 16, a
            // non-empty name and material, and hours as a decimal with a point. A sixth field
            // followed by a seventh marks version 1.1, and a numeric eighth field marks 1.2, for
            // example 123|3|name|material|10|50|25|2.5.
            int numberOfTools = 0;
            StreamReader reader = new StreamReader(fileName, Program.encoding);
            int separatorPosition = -1;
            bool isparsingOk = false;
            string strLine = reader.ReadLine();
            separatorPosition = strLine.IndexOf("|");

            if (separatorPosition == -1)
            {
                // A header whose count part is not an integer rejects the file in the else branch
                // at the end.
                if (Int32.TryParse(strLine, out numberOfTools)) { isparsingOk = true; }
            }
            else
            {
                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));

                if (Int32.TryParse(strLine, out numberOfTools)) { isparsingOk = true; }
            }

            if (isparsingOk)
            {
                // check other values
                for (int i = 0; i < numberOfTools; i++)
                {
                    separatorPosition = -1;
                    // A missing line, when the file ends before count tool lines were read, is
                    // passed over rather than rejected, so a header count larger than the number
                    // of lines still validates.
                    strLine = reader.ReadLine();
                    if (strLine != null)
                    {
                        separatorPosition = strLine.IndexOf("|");
                        // The ID field is only checked for being present and for not being (null)
                        // in any letter case; it need not be numeric here.
                        if (separatorPosition == -1 || (String.Compare(strLine.Substring(0, separatorPosition), "(null)", true) == 0))
                        {
                            reader.Close();
                            return false;
                        }
                        int Position = 0;

                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        separatorPosition = strLine.IndexOf("|");

                        // Position must be an integer from 1 to 16; 0, 17 or any text rejects the
                        // file.
                        if (separatorPosition == -1 || !Int32.TryParse(strLine.Substring(0, separatorPosition), out Position) || Position < 1 || Position > 16)
                        {
                            reader.Close();
                            return false;
                        }

                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        separatorPosition = strLine.IndexOf("|");

                        // Name field here and material field at the next check: each must be
                        // non-empty, and a line that ends right after either one fails.
                        if (separatorPosition == -1 || (String.Compare(strLine.Substring(0, separatorPosition), "", true) == 0))
                        {
                            reader.Close();
                            return false;
                        }

                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        separatorPosition = strLine.IndexOf("|");

                        if (separatorPosition == -1 || (String.Compare(strLine.Substring(0, separatorPosition), "", true) == 0))
                        {
                            reader.Close();
                            return false;
                        }

                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        double n;
                        // The hours field may end the line or be followed by more fields;
                        // AllowDecimalPoint with the invariant culture accepts 10 or 2.5 but
                        // rejects signs, thousands separators, spaces and a decimal comma.
                        if (strLine.IndexOf("|") == -1)
                        {
                            if (!Double.TryParse(strLine.Substring(0, strLine.Length), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, out n))
                            {
                                reader.Close();
                                return false;
                            }
                        }
                        else
                        {
                            separatorPosition = strLine.IndexOf("|");
                            if (!Double.TryParse(strLine.Substring(0, separatorPosition), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, out n))
                            {
                                reader.Close();
                                return false;
                            }
                        }

                        // When the hours field was last, separatorPosition is -1 and the line
                        // counts as version 1.0: the method returns true at once and the remaining
                        // tool lines are not inspected.
                        separatorPosition = strLine.IndexOf("|");
                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));

                        if (separatorPosition == -1)
                        {
                            reader.Close();
                            return true;
                        }
                        else
                        {
                            // A lone sixth field with nothing after it also ends validation here,
                            // leaving version 1.0.
                            separatorPosition = strLine.IndexOf("|");

                            // A separator after the percentage field means a 1.1 or later line.
                            if (separatorPosition != -1)
                            {
                                m_FileVersion = 1.1;
                            }
                            else
                            {
                                reader.Close();
                                return true;
                            }

                            strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));

                            // An empty seventh field rejects the file; otherwise it must parse
                            // like the hours field, whether or not an eighth field follows it.
                            if (String.Compare(strLine, "", true) == 0)
                            {
                                reader.Close();
                                return false;
                            }

                            separatorPosition = strLine.IndexOf("|");

                            if (separatorPosition == -1)
                            {
                                if (!Double.TryParse(strLine.Substring(0, strLine.Length), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, out n))
                                {
                                    reader.Close();
                                    return false;
                                }
                            }
                            else
                            {
                                if (!Double.TryParse(strLine.Substring(0, separatorPosition), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, out n))
                                {
                                    reader.Close();
                                    return false;
                                }
                            }

                            // v1.2
                            {
                                // An eighth field that exists and parses as a decimal lifts the
                                // version to 1.2 and the loop goes on to the next line; if it is
                                // missing or not numeric, the method returns true and the version
                                // stays 1.1.
                                double dDiameter = 0;

                                separatorPosition = strLine.IndexOf("|");
                                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));

                                if(separatorPosition == -1 || !Double.TryParse(strLine, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, out dDiameter))
                                {
                                    reader.Close();
                                    return true;
                                }

                                m_FileVersion = 1.2;
                            }
                            
                        }
                    }
                }
            }
            else
            {
                reader.Close();
                return false;
            }
            // Reached when every counted line was checked as 1.2 or skipped as missing, and also
            // when the header count is 0.
            reader.Close();
            return true;
        }

        /// <summary>
        /// Writes toolArchive into a copy of FileName and places the result at the path chosen in
        /// the dialog, or at FileName itself when automaticSave skips the dialog. The copy is
        /// edited in place by WriteFileArl or WriteFileForSum3D, which rewrite lines of existing
        /// tool entries, so FileName must be an existing file in the same format. Returns false
        /// when the dialog is cancelled or any step fails, showing a message for failures.
        /// </summary>
        public static bool SaveFile(string FileName, ToolInformationList toolArchive, bool automaticSave)
        {
            // Create a file name for the file to save
            SaveFileDialog saveFileDialog1 = new SaveFileDialog();
            saveFileDialog1.Filter = openDialogFilter;
            saveFileDialog1.InitialDirectory = AppDomain.CurrentDomain.BaseDirectory;
            saveFileDialog1.FileName = FileName;

            // With automaticSave the dialog is never shown, but its FileName property already
            // holds FileName, so the target is the source file itself.
            if (automaticSave || saveFileDialog1.ShowDialog() == DialogResult.OK)
            {
                string fileNameSum3d = saveFileDialog1.FileName;
                // A target that does not exist yet is created empty first; this makes the loop
                // below run at least once, which is the only place the format flags are set.
                if (File.Exists(saveFileDialog1.FileName) == false)
                {
                    if (TryCreateFile(saveFileDialog1.FileName) == false)
                    {
                        MessageBox.Show(Languages.StringTables.FileMessage_ErrorOnSave, 
                                        Languages.StringTables.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;
                    }
                }

                bool isArlFormat = false;
                bool isSum3dFormat = false;
                // Appends "_tmp" before the extension until the name is free, for example
                // "tools.arl" becomes "tools_tmp.arl", then "tools_tmp_tmp.arl". Another extension
                // gets "_tmp" at the end and, as .xml, ends in the error branch below. The format
                // flags are set from the extension here, so nothing else decides the format.
                while (File.Exists(fileNameSum3d))
                {
                    int pos = -1;
                    if ((pos = fileNameSum3d.IndexOf(".xml", StringComparison.OrdinalIgnoreCase)) > -1)
                    {
                        string newPathAndFile = fileNameSum3d.Substring(0, pos);
                        fileNameSum3d = string.Format("{0}_tmp.xml", newPathAndFile);
                    }
                    else if ((pos = fileNameSum3d.IndexOf(".arl", StringComparison.OrdinalIgnoreCase)) > -1)
                    {
                        isArlFormat = true;
                        string newPathAndFile = fileNameSum3d.Substring(0, pos);
                        fileNameSum3d = string.Format("{0}_tmp.arl", newPathAndFile);
                    }
                    else if ((pos = fileNameSum3d.IndexOf(".tmp", StringComparison.OrdinalIgnoreCase)) > -1)
                    {
                        isSum3dFormat = true;
                        string newPathAndFile = fileNameSum3d.Substring(0, pos);
                        fileNameSum3d = string.Format("{0}_tmp.tmp", newPathAndFile);

                    }
                    else
                    {
                        fileNameSum3d += "_tmp";
                    }
                }

                // add _tmp before extention

                if (TryCopyFile(FileName, fileNameSum3d, true) == false)
                {
                    // Reached when FileName could not be copied to the temporary name. The
                    // temporary copy always starts from FileName's content, not the target's, so a
                    // newly created target receives the source's lines with the edits applied.
                    MessageBox.Show(Languages.StringTables.FileMessage_ErrorOnSave, 
                                    Languages.StringTables.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                // Writing and copying back form one condition chain: a failed write, or a format
                // that is neither .arl nor .tmp, including .xml, falls to the final else, which
                // shows an error and removes the temporary file.
                if (isArlFormat && WriteFileArl(fileNameSum3d, toolArchive))
                {
                    // The edited copy overwrites the target; on failure the temporary file is
                    // removed so no _tmp file stays behind.
                    if(TryCopyFile(fileNameSum3d, saveFileDialog1.FileName, true) == false)
                    {
                        MessageBox.Show(Languages.StringTables.FileMessage_CannotSave, 
                                        Languages.StringTables.ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        File.Delete(fileNameSum3d);
                        return false;
                    }

                }
                else if (isSum3dFormat && WriteFileForSum3D(fileNameSum3d, toolArchive))
                {
                    if (TryCopyFile(fileNameSum3d, saveFileDialog1.FileName, true) == false)
                    {
                        MessageBox.Show(Languages.StringTables.FileMessage_CannotSave, Languages.StringTables.ErrorString
                            , MessageBoxButtons.OK, MessageBoxIcon.Error);
                        File.Delete(fileNameSum3d);
                        return false;
                    }
                }
                else
                {
                    MessageBox.Show(Languages.StringTables.FileMessage_CannotSave, Languages.StringTables.ErrorString, 
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                    File.Delete(fileNameSum3d);
                    return false;
                }

                // After a successful copy the temporary file is removed as well, leaving only the
                // target.
                File.Delete(fileNameSum3d);
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Turns any exception from File.Copy into false; the call passes true for overwrite, so an
        /// existing target is replaced.
        /// </summary>
        public static bool TryCopyFile(string fromFile, string ToFile, bool bOverwrite)
        {
            try
            {
                File.Copy(fromFile, ToFile, true);
            }
            catch
            {
                return false;
            }

            return true;
        }

        // If the file already exixts, it is erased and recreated.
        public static bool TryCreateFile(string fileName)
        {
            try
            {
                // Close releases the handle that File.Create opens, so the following copy in
                // SaveFile can write to the same file.
                File.Create(fileName).Close();
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Shows the open dialog in the application base directory with the shared filter; on
        /// cancel fileName stays empty and the result is false.
        /// </summary>
        public static bool OpenFile(out string fileName)
        {
            fileName = "";

            // Create a file name for the file to save
            OpenFileDialog openFileDialog1 = new OpenFileDialog();
            openFileDialog1.Filter = openDialogFilter;
            openFileDialog1.Title = Languages.StringTables.FileDialogMessage_OpenTitle;
            openFileDialog1.InitialDirectory = AppDomain.CurrentDomain.BaseDirectory;

            if (openFileDialog1.ShowDialog() == DialogResult.OK)
            {
                fileName = openFileDialog1.FileName;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Loads a tool file into toolArchive, choosing the parser by extension: .tmp is tested
        /// before .arl, each found anywhere in the path and ignoring case. Any other extension
        /// returns false without a message. fileName comes back prefixed with the base directory
        /// when it was relative; machineName is written only by the .tmp parser, while the .arl
        /// parser uses it, with materialName, as a filter.
        /// </summary>
        public static bool ReadFile(ref string fileName, ref ToolInformationList toolArchive, ref string machineName, string materialName)
        {
            // Append directory.
            if (!File.Exists(fileName))
            {
                MessageBox.Show(Languages.StringTables.FileMessage_DoesNotExist, Languages.StringTables.ToolAdministrator_Title);
                return false;
            }
            if (!fileName.Contains(":\\"))
            { fileName = AppDomain.CurrentDomain.BaseDirectory + fileName; }

            if (fileName.IndexOf(".tmp", StringComparison.OrdinalIgnoreCase) != -1)
            {
                return readFileFromSUM3D(ref fileName, ref toolArchive, ref machineName);
            }
            else if (fileName.IndexOf(".arl", StringComparison.OrdinalIgnoreCase) != -1)
            {
                return readFileArl(ref fileName, ref toolArchive, machineName, materialName);
            }
            
            return false;

        }
        /// <summary>
        /// Parses &lt;TOOLSTART&gt; to &lt;TOOLEND&gt; blocks of key=value lines and appends each
        /// block whose Machine= line contains the identifier derived from machineName and whose
        /// material equals materialName, or any material when materialName is the Unknown display
        /// name. Keys are found anywhere in a line and ignoring case, but order matters:
        /// ToolNumber= and Description= count only after Machine= matched, and MaxProgrammed only
        /// after the material matched. Returns false on a parse exception or when toolArchive is
        /// empty afterwards.
        /// </summary>
        public static bool readFileArl(ref string filename, ref ToolInformationList toolArchive,
                                            string machineName, string materialName)
        {
            bool result = true;
            StreamReader reader = new StreamReader(filename, Program.encoding);

            // Resolved once before the loop; GetMachineIdentifier shortens known machine names to
            // the text searched for in Machine= lines.
            string machineIdentifier = GetMachineIdentifier(machineName);

            try
            {
                bool validData = false;
                bool validMachine = false;
                bool validMaterial = false;
                ToolInformationItem tmpToolInformation = new ToolInformationItem();

                while (!reader.EndOfStream)
                {
                    int index = -1;
                    string strLine = reader.ReadLine();
                    // A block opener resets the three filters; the item being filled is replaced
                    // only after a block has been added.
                    if (String.Compare(strLine, "<TOOLSTART>", true) == 0)
                    {
                        validData = true;
                        validMachine = false;
                        validMaterial = false;
                    }                   
                    // When the caller asks for the Unknown material, every line re-enables the
                    // material filter, so blocks of any material pass.
                    if (String.Compare(materialName, Languages.StringTables.MaterialName_Unknown, true) == 0)
                    { 
                        validMaterial = true; 
                    }
                    if (validData)
                    {
                        // Get tool ID
                        if ((index = strLine.IndexOf("ID=", StringComparison.OrdinalIgnoreCase)) != -1)
                        {
                            // The ID is everything after ID=, converted with Convert.ToInt64; text
                            // that is not a whole number throws, which ends the whole read through
                            // the catch below while keeping the blocks added so far.
                            string strID = strLine.Substring(index + 3);
                            tmpToolInformation.ID = System.Convert.ToInt64(strID);
                        }
                    }
                    if (validData)
                    {
                        if ((index = strLine.IndexOf("Machine=", StringComparison.OrdinalIgnoreCase)) != -1)                       
                        {
                            // A case-sensitive substring test: when the identifier is a shorter
                            // name, a Machine= line naming a longer one that starts with it
                            // matches as well.
                            if (strLine.IndexOf(machineIdentifier) != -1)
                            {
                                validMachine = true;
                            }
                        }
                    }
                    if (validData && validMachine)
                    {
                        // Get Position
                        if ((index = strLine.IndexOf("ToolNumber=", StringComparison.OrdinalIgnoreCase)) != -1)
                        {                            
                            // Text after ToolNumber=, which is 11 characters long, becomes
                            // Position; reading it marks the item as primary, which
                            // SetTwinToolArchive uses to leave it out of twin lists.
                            tmpToolInformation.Position = System.Convert.ToInt32(strLine.Substring(index + 11));
                            tmpToolInformation.isPrimary = true;
                        }
                    }                    
                    if (validData && validMachine)
					{
                        // Get Name and Material name
                        if ((index = strLine.IndexOf("Description=", StringComparison.OrdinalIgnoreCase)) != -1)
						{
                            // Description has the form name/rest: the part between Description=
                            // (12 characters) and the first / becomes Name, and the rest goes
                            // through ExtractToolMaterialFromName. For Description=Cutter/xx-zr,
                            // Name is Cutter and Material is the Zirconium display name.
                            if (strLine.IndexOf("/") != -1)
                            {
                                tmpToolInformation.Name = strLine.Substring(index + 12, (strLine.IndexOf("/")) - (index + 12));
                                tmpToolInformation.Material = ExtractToolMaterialFromName(strLine.Substring((strLine.IndexOf("/") + 1), (strLine.Length) - (strLine.IndexOf("/") + 1)));

                                if(String.Compare(tmpToolInformation.Material, materialName, true) == 0)
                                    {validMaterial = true;}
                            }
                            else
                            {
                                // Without a / the whole text is the name and the material is
                                // Unknown, so the block passes the material filter only when the
                                // caller asked for Unknown.
                                tmpToolInformation.Name = strLine.Substring(index + 12);
                                tmpToolInformation.Material = Languages.StringTables.MaterialName_Unknown;
                            }

                        }
                    }
                    if (validData && validMachine && validMaterial)
                    {
                        // Get MaxProgrammedTime
                        if ((index  = strLine.IndexOf("MaxProgrammed", StringComparison.OrdinalIgnoreCase)) != -1)
                        {
                            // The text after the first = is read as whole hours with the invariant
                            // culture; a decimal such as 2.5 throws and ends the read through the
                            // catch.
                            tmpToolInformation.ProgrammedLife.Hours = System.Convert.ToInt32(strLine.Substring((strLine.IndexOf("=") + 1)), System.Globalization.CultureInfo.InvariantCulture);
                        }
                    }
                    if (validData && validMachine && validMaterial)
                    {
                        // Tool data end.
                        if (strLine.IndexOf("<TOOLEND>", StringComparison.OrdinalIgnoreCase) > -1)
                        { 
                            // A block is added only when all three filters hold at its <TOOLEND>;
                            // a fresh item is then started for the next block.
                            validMachine = false;
                            validData = false;
                            validMaterial = false;
                            toolArchive.Add(tmpToolInformation, false); 
                            tmpToolInformation = new ToolInformationItem();
                        }
                    }
                }

            }
            catch
            {
                result = false;
            }

            reader.Close();

            // An empty list after reading counts as failure even when no exception occurred.
            if(toolArchive.Count == 0) { result = false; }

            // Links every pair of items that the == operator of ToolInformationItem treats as
            // equal but that carry different IDs: each records the other's ID through
            // AddSameToolID, in both directions because every ordered pair is visited.
            // WriteFileArl later follows these links to update those blocks too.
            for(int i = 0; i < toolArchive.Count; i++)
            {
                for(int j = 0; j < toolArchive.Count; j++)
                {
                    if(j != i)
                    {
                        if(toolArchive.At(i) == toolArchive.At(j) && toolArchive.At(i).ID != toolArchive.At(j).ID)
                        {
                            toolArchive.At(i).AddSameToolID(toolArchive.At(j).ID);
                        }
                    }
                }
            }

            return result;

        }

        /// <summary>
        /// Maps a machine name to the identifier searched for in Machine= lines. The three
        /// identifiers are each a prefix of the one tested before it, so the longest is tested
        /// first; a name containing none of them is returned unchanged.
        /// </summary>
        private static string GetMachineIdentifier(string machineName)
        {
            string machineIdentifier = machineName;
            if (machineName.Contains("DWX-52DCi"))
            {
                machineIdentifier = "DWX-52DCi";
            }
            else if (machineName.Contains("DWX-52DC"))
            {
                machineIdentifier = "DWX-52DC";
            }
            else if (machineName.Contains("DWX-52D"))
            {
                machineIdentifier = "DWX-52D";
            }
            return machineIdentifier;
        }

        /// <summary>
        /// Rewrites an .arl file in place from toolArchive: inside each block whose ID= value
        /// equals the ID of an item not marked New, it replaces the ToolNumber= and Description=
        /// lines and, when the item has a programmed life, the MaxProgrammed and UsedTime lines,
        /// adding those two if missing. Lines of unmatched blocks keep their text. Returns false if
        /// any step throws; writes made for linked IDs before that stay in the file.
        /// </summary>
        public static bool WriteFileArl(string in_filename, ToolInformationList toolArchive)
        {
            bool result = true;
            try
            {
                var content = File.ReadAllLines(in_filename);
                List<string> lines = new List<string>(content);

                bool validData = false;
                bool validID = false;
                bool hasProgrammedLife = false;            
                
                bool needToAddMaxProgrammed = false; 
                bool needToAddUsedTime = false; 

                int currentToolIndex = -1;
                int needMaxProgrammedIndex = -1;

                for (int i = 0; i < lines.Count(); i++)
                {
                    int index = -1;
                    string strLine = lines[i];
                    if (String.Compare(strLine, "<TOOLSTART>", true) == 0)
                    {
                        validData = true;
                    }

                    if (validData)
                    {
                        // Get tool ID
                        if ((index = strLine.IndexOf("ID=", StringComparison.OrdinalIgnoreCase)) != -1)
                        {
                            for (int j = 0; j < toolArchive.Count; j++)
                            {
                                if(toolArchive.At(j).New == false)
                                {
                                    // The text after ID= is compared as a string with the item's
                                    // numeric ID, ignoring case; the first matching non-new item
                                    // is taken.
                                    if(String.Compare(toolArchive.At(j).ID.ToString(), strLine.Substring(index + 3), true) == 0)
                                    {
                                        validID = true;

                                        // A programmed life of zero seconds means the
                                        // MaxProgrammed and UsedTime lines are neither rewritten
                                        // nor added for this block.
                                        if(((toolArchive.At(j).ProgrammedLife).TotalSeconds != 0))
                                        {
                                            hasProgrammedLife = true;
                                        }
                                        currentToolIndex = j;

                                        // Tools linked by AddSameToolID get their other IDs
                                        // rewritten in the same file, from the lines edited so
                                        // far, and this pass goes on from the rewritten lines.
                                        if(toolArchive.At(j).GetSameToolIDCount() > 0)
                                        {
                                            File.WriteAllLines(in_filename, lines.ToArray());
                                            if(!ModifySameToolsByIDsInFile(toolArchive.At(j), toolArchive, in_filename) ) {return false;}
                                            lines = new List<string>(File.ReadAllLines(in_filename));
                                        }

                                        break;
                                    }
                                }
                            }
                        }
                    }

                    if (validData && validID)
                    {
                        // Get Position
                        if (validData)
                        {
                            if ((index = strLine.IndexOf("ToolNumber=", StringComparison.OrdinalIgnoreCase)) != -1)
                            {
                                // The line is rebuilt with two leading spaces, the same indent
                                // every rewritten or inserted key line gets.
                                lines[i] = "  ToolNumber=" + toolArchive.At(currentToolIndex).Position.ToString();
                            }
                        }
                        // Get Name and Material name
                        if (validData)
                        {
                            if ((index = strLine.IndexOf("Description=", StringComparison.OrdinalIgnoreCase)) != -1)
                            {
                                // Remembers where Description is, because missing MaxProgrammed
                                // and UsedTime lines are inserted right after it when <TOOLEND> is
                                // reached.
                                needMaxProgrammedIndex = i;
                                if (strLine.IndexOf("/") != -1)
                                {
                                    // The text between the / and the first - after it is kept and
                                    // the part after the - is replaced by the item's short code:
                                    // Description=Old/Grp-zr for an item named Cutter with the
                                    // Titanium display name becomes Description=Cutter/Grp-ti. An
                                    // unmatched material writes the Unknown display name there,
                                    // not a code.
                                    var str1 = strLine.Substring((strLine.IndexOf("/") + 1));
                                    str1 = str1.Substring(0, str1.IndexOf("-"));

                                    lines[i] = "  Description=" + toolArchive.At(currentToolIndex).Name + "/" + str1 + "-" + GetMaterialsInitialsFromAlias(toolArchive.At(currentToolIndex).Material);
                                }
                                else
                                {
                                    // Without a / the fixed text NotSetted fills the middle part,
                                    // so the written line has the same name/middle-code shape.
                                    lines[i] = "  Description=" + toolArchive.At(currentToolIndex).Name + "/" + "NotSetted-" + GetMaterialsInitialsFromAlias(toolArchive.At(currentToolIndex).Material);
                                }

                            }
                        }
                        if (validData && hasProgrammedLife)
                        {
                            if ((index = strLine.IndexOf("MaxProgrammed", StringComparison.OrdinalIgnoreCase)) != -1)
                            {
                                needToAddMaxProgrammed = true;

                                var str1 = strLine.Substring(0, strLine.IndexOf("=") + 1);

                                // Keeps everything up to and including the = and writes
                                // TotalHours, so a life of 2 hours 30 minutes becomes 2.5,
                                // formatted with the current culture.
                                lines[i] = str1 + toolArchive.At(currentToolIndex).ProgrammedLife.TotalHours.ToString();
                            }
                        }
                        if (validData && hasProgrammedLife)
                        {
                            if ((index = strLine.IndexOf("UsedTime", StringComparison.OrdinalIgnoreCase)) != -1)
                            {
                                needToAddUsedTime = true;

                                // UsedTime is WorkTime in hours, formatted the same way as
                                // MaxProgrammed.
                                lines[i] = "  " + "UsedTime=" + toolArchive.At(currentToolIndex).WorkTime.TotalHours;
                            }
                        }
                    }
                    if (validData)
                    {
                        // Tool data end.
                        if (strLine.IndexOf("<TOOLEND>", StringComparison.OrdinalIgnoreCase) > -1)
                        {                        
                            // Missing MaxProgrammed and UsedTime lines go right after Description,
                            // so a block with a programmed life always ends up with both.
                            if(hasProgrammedLife && !needToAddMaxProgrammed && needMaxProgrammedIndex != -1)
                            {
                                lines.Insert(needMaxProgrammedIndex + 1, "  " + "MaxProgrammed=" + toolArchive.At(currentToolIndex).ProgrammedLife.TotalHours);                            
                            }

                            if(hasProgrammedLife && !needToAddUsedTime && needMaxProgrammedIndex != -1)
                            {
                                // UsedTime goes two lines below Description, which puts it
                                // directly after an inserted MaxProgrammed line when both were
                                // missing.
                                lines.Insert(needMaxProgrammedIndex + 2, "  " + "UsedTime=" + toolArchive.At(currentToolIndex).WorkTime.TotalHours);
                            }

                            // Clears the matched index, the ID match and the insertion markers
                            // before the next block.
                            currentToolIndex = -1;
                            validID = false;
                            validData = false;
                            needToAddMaxProgrammed = false;
                            needToAddUsedTime = false;
                            needMaxProgrammedIndex = -1;
                        }
                    }
                }
                // The whole edited line list replaces the file content in one write.
                File.WriteAllLines(in_filename, lines.ToArray());
            }
            catch
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Chooses an encoding from the byte-order mark in the first four bytes and falls back to
        /// ASCII when none of the listed marks matches, so a file without a mark is treated as
        /// ASCII whatever text it holds.
        /// </summary>
        public static Encoding GetEncoding(string filename)
        {
            // Read the BOM
            var bom = new byte[4];
            using (var file = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                file.Read(bom, 0, 4);
            }

            // Analyze the BOM
            if (bom[0] == 0x2b && bom[1] == 0x2f && bom[2] == 0x76) return Encoding.UTF7;
            if (bom[0] == 0xef && bom[1] == 0xbb && bom[2] == 0xbf) return Encoding.UTF8; //UTF-8
            if (bom[0] == 0xff && bom[1] == 0xfe) return Encoding.Unicode; //UTF-16LE
            if (bom[0] == 0xfe && bom[1] == 0xff) return Encoding.BigEndianUnicode; //UTF-16BE
            if (bom[0] == 0 && bom[1] == 0 && bom[2] == 0xfe && bom[3] == 0xff) return Encoding.UTF32; //UTF-32LE
            return Encoding.ASCII;
        }

        // Read configuration file
        public static bool ReadConfigurationFile(string in_filename)
        {
            // Without a configuration file at m_xmlDataManagerFileName, defaults are stored in
            // m_DataManager and written to that path, and the result is false; otherwise
            // m_DataManager reads in_filename and the result is true. Existence is tested on the
            // fixed path and the read uses the argument, so the two agree only when the argument
            // equals that path.
            bool returnValue = false;
            if (!File.Exists(m_xmlDataManagerFileName))
            {
                // Fifteen slots, filled from the first fifteen default colours.
                m_DataManager.m_ConfigurationItems.ColorList = new ColorEx[15];
                for(int i = 0; i < 15; i++)
                {
                    m_DataManager.m_ConfigurationItems.ColorList[i] = m_DefaultColorList[i];
                }

                // Default display settings: slot locking off, name column shown, diameter column
                // hidden.
                m_DataManager.m_ConfigurationItems.lockSlot = false;
                m_DataManager.m_ConfigurationItems.columnNameVisible = true;
                m_DataManager.m_ConfigurationItems.columnDiameterVisible = false;

                WriteConfigurationFile(m_xmlDataManagerFileName);
            }
            else
            {
                m_DataManager.ReadFile(in_filename);
                returnValue = true;
            }

            return returnValue;
        }

        // Write configuration file
        public static void WriteConfigurationFile(string in_filename)
        {
            // Writes the current state of m_DataManager to in_filename.
            m_DataManager.CreateFile(in_filename);

        }

        /// <summary>
        /// Writes the shared data of toolInformation into the file once for each linked ID that
        /// toolArchive does not hold (those are written from their own entries). Each copy gets
        /// an empty link list, so the nested WriteFileArl does not follow links again.
        /// </summary>
        private static bool ModifySameToolsByIDsInFile(ToolInformationItem toolInformation, ToolInformationList toolArchive, string fileName)
        {
            ToolInformationList toolItems = new ToolInformationList();
            for(int i = 0; i < toolInformation.GetSameToolIDCount(); i++)
            {
                if(toolArchive.SearchToolByID(toolInformation.GetSameToolID(i)) != -1) { continue; }
                // The copy keeps the source item's New flag, which WriteFileArl required to be
                // false before calling here, so the nested pass matches the copy's ID.
                toolItems.Add(
                    new ToolInformationItem(toolInformation.Position, toolInformation.ProgrammedLife, 
                    toolInformation.isPrimary, toolInformation.Material, toolInformation.Name,
                    toolInformation.Diameter, toolInformation.New, toolInformation.IsChanged, toolInformation.WorkTime, new List<long>()), false);

                // Only the ID differs from the source item, so every linked block receives the
                // same position, name, material, life and work time.
                toolItems.Last().ID = toolInformation.GetSameToolID(i);
            }

            if(WriteFileArl(fileName, toolItems) == true)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// This function will read the toll archive data from a sum3D .tmp file
        /// And will it in the toolArchive toll
        /// </summary>
        public static bool readFileFromSUM3D(ref string fileName, ref ToolInformationList toolArchive, ref string machineName)
        {
            bool validData = false;
            bool validFormat = false;
            int numberOfTools = 0;

            // Validation runs first because it sets m_FileVersion, which selects the field layout
            // parsed below; a failed check returns false before toolArchive is touched.
            if(ValidateFileFromSum3D(fileName) == false) {return false;}

            ToolInformationItem tmpToolInformation = new ToolInformationItem();

            // Read file.
            StreamReader reader = new StreamReader(fileName, Program.encoding);
                        
            int index = 0;
            int separatorPosition = -1;
            int programmedHours = 0;
            string strLine = reader.ReadLine();

            // Read the number of tool 
            separatorPosition = strLine.IndexOf("|");

            // A header without | sets the controller's machine name to a fixed default identifier;
            // with | the part before it becomes both the returned machineName and the controller's
            // name, so prefix|3 gives prefix and 3 tools.
            if (separatorPosition == -1)
            {
                if (Int32.TryParse(strLine, out numberOfTools)) { validFormat = true; m_machineController._machineName = "DWX-52DC"; }
            }
            else
            {
                machineName= strLine.Substring(0, separatorPosition);
                m_machineController._machineName = machineName;

                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                if (Int32.TryParse(strLine, out numberOfTools)) { validFormat = true; }
            }

            // Start main process
            if (validFormat)
            {
                // Each of the count lines is read once; a line skipped by continue still uses up
                // one of the count, and a missing line is ignored.
                for (int i = 0; i < numberOfTools; i++)
                {
                    index = 0;
                    separatorPosition = -1;
                    programmedHours = 0;
                    strLine = reader.ReadLine();
                    if (strLine != null)
                    {
                        separatorPosition = strLine.IndexOf("|");
                        long idRead = 0;
                        // A non-numeric ID is cut at its first dot, so 123.4 is read as 123; an ID
                        // without a dot that does not parse skips the whole line.
                        if (!long.TryParse(strLine.Substring(0, separatorPosition), out idRead))
                        {
                            int updateIndex = strLine.Substring(0, separatorPosition).IndexOf(".");
                            if(updateIndex  == -1)
                            {
                                continue;
                            }
                            else
                            {
                                if(!long.TryParse(strLine.Substring(0, updateIndex), out idRead))
                                {continue;}
                                else
                                {
                                    tmpToolInformation.ID = idRead;
                                }
                            }
                        }
                        else
                        {
                            tmpToolInformation.ID = idRead;
                        }



                        strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                        separatorPosition = strLine.IndexOf("|");

                        // A position that does not parse skips the line and sets the result to
                        // false until a later line is added.
                        if (!Int32.TryParse(strLine.Substring(0, separatorPosition), out index))
                        {
                            tmpToolInformation.Position = 0;
                            validData = false;
                            continue;
                        }
                        else
                        {
                            tmpToolInformation.Position = index;
                            tmpToolInformation.isPrimary = true;

                            strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition+1));
                            separatorPosition = strLine.IndexOf("|");
                            // Name and material are stored as written; unlike readFileArl, the
                            // material text is not mapped through the code table.
                            tmpToolInformation.Name = strLine.Substring(0, separatorPosition);

                            strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition+1));
                            separatorPosition = strLine.IndexOf("|");
                            tmpToolInformation.Material = strLine.Substring(0, separatorPosition);

                            // Version 1.0 layout: everything after the material field is the hours
                            // value; the cast drops the fraction, so 2.9 becomes 2, and 0 leaves
                            // ProgrammedLife unset.
                            if (m_FileVersion == 1.0)
                            {
                                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                                separatorPosition = strLine.IndexOf("|");
                                programmedHours = (int)Double.Parse(strLine.Substring(0, (strLine.Length)), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);

                                if (programmedHours != 0)
                                {
                                    tmpToolInformation.ProgrammedLife.Hours = programmedHours;
                                }
                            }
                            else // v1.1 and v1.2
                            {
                                // Versions 1.1 and 1.2 read hours and a percentage field that are
                                // each followed by a separator, the same fields
                                // ValidateFileFromSum3D checked.
                                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                                separatorPosition = strLine.IndexOf("|");
                                programmedHours = (int)Double.Parse(strLine.Substring(0, separatorPosition), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);

                                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                                separatorPosition = strLine.IndexOf("|");
                                double percentageUsedTime = Double.Parse(strLine.Substring(0, separatorPosition), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);

                                if (programmedHours != 0)
                                {
                                    tmpToolInformation.ProgrammedLife.Hours = programmedHours;
                                }

                                strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));

                                if (m_FileVersion == 1.1)
                                {
                                    // Version 1.1: the seventh field, to the end of the line, is
                                    // the used share in percent; 25 on a 10-hour life gives 9000
                                    // seconds of WorkTime.
                                    percentageUsedTime = Double.Parse(strLine, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);
                                    tmpToolInformation.WorkTime = getWorkTimeFromPercentage(percentageUsedTime, tmpToolInformation.ProgrammedLife);
                                }
                                else
                                {
                                    separatorPosition = strLine.IndexOf("|");    

                                    // Version 1.2: with no programmed life the work time is zeroed
                                    // and the seventh field is not read. Otherwise the seventh
                                    // field is the share left, so WorkTime is life minus that
                                    // share: 25 on a 10-hour life leaves 9000 seconds and gives a
                                    // WorkTime of 7.5 hours.
                                    if(tmpToolInformation.ProgrammedLife.TotalHours == 0 &&
                                       tmpToolInformation.ProgrammedLife.TotalMinutes == 0 &&
                                       tmpToolInformation.ProgrammedLife.TotalSeconds == 0)
                                    {
                                        tmpToolInformation.WorkTime.Seconds = tmpToolInformation.WorkTime.Minutes = tmpToolInformation.WorkTime.Hours = 0;
                                    }
                                    else
                                    {
                                        percentageUsedTime = Double.Parse(strLine.Substring(0, separatorPosition), System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);
                                        tmpToolInformation.WorkTime = getWorkTimeFromPercentage(percentageUsedTime, tmpToolInformation.ProgrammedLife);
                                        tmpToolInformation.WorkTime = tmpToolInformation.ProgrammedLife - tmpToolInformation.WorkTime;                                    
                                    }

                                    strLine = strLine.Substring(separatorPosition + 1, (strLine.Length) - (separatorPosition + 1));
                                    // The eighth field, to the end of the line, is the diameter.
                                    tmpToolInformation.Diameter = Double.Parse(strLine, System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture);
                                }
                            }

                            // The item is appended and a fresh one started; the result is true as
                            // long as the last handled line was added.
                            toolArchive.Add(tmpToolInformation, false);
                            tmpToolInformation = new ToolInformationItem();
                            validData = true;

                        }
                    }
                }
            }

            // As in readFileArl, an empty list after reading is a failure.
            if (toolArchive.Count == 0) { validData = false; }

            reader.Close();

            return validData;
        }

        /// <summary>
        /// This function will open a sum3D .tmp file, repleace the value 
        /// inside it from toolArchive Tool And will save the file again
        /// </summary>
        public static bool WriteFileForSum3D(string in_filename, ToolInformationList toolArchive)
        {
            bool retVal = false;

            // Only files that pass the same layout check as reading are rewritten; a missing file
            // shows the not-found message.
            if (ValidateFileFromSum3D(in_filename) == false) { return false; }

            var content = File.ReadAllLines(in_filename);

            // The header becomes the number reported by numberOfChangedTools(false); when that is
            // 0 the tool lines keep their text and the result is true.
            content[0] = toolArchive.numberOfChangedTools(false).ToString();

            if (toolArchive.numberOfChangedTools(false) != 0)
            {
            
                // Loop for each ID in the SUM3D .tmp on main process toolArchive.
                // i starts at 1, because the first line contains the number of tools.
                for (int i = 1; i < content.Count(); i++)
                {
                    bool isVersion3 = false;
                    int separatorPosition = -1;
                    string strLine = content[i];

                    // Get the tool ID
                    separatorPosition = strLine.IndexOf("|");
                    // The ID is the text before the first |, cut at a dot if it has one; a dotted
                    // ID flags the line so its full original text is written back, so 123.4 is
                    // matched as 123 and kept as 123.4.
                    strLine = strLine.Substring(0, separatorPosition);
                    int pointIndex = -1;
                    if (strLine.Contains('.'))
                    {
                        pointIndex = strLine.IndexOf(".");
                        strLine = strLine.Substring(0, pointIndex);
                        isVersion3 = true;
                    }

                    int index = -1; //Index of the ID in toolArchive
                    // Matches the first non-new item whose ID text equals the line's ID, passing
                    // over items at position 16; lines with no match keep their text.
                    for (int j = 0; j < toolArchive.Count; j++)
                    {
                        if (toolArchive.At(j).New == false)
                        {
                            // If the ID from the SUM3D .tmp file matches the toolArchive tool
                            if (String.Compare(strLine, toolArchive.At(j).ID.ToString(), true) == 0 
                                && toolArchive.At(j).Position != 16)
                            {
                                index = j;
                                // The result turns true once any line matches, so false means
                                // changed tools exist but none of them was found in the file.
                                retVal = true;
                                break;
                            }
                        }
                    }

                    if (index != -1)
                    {
                        // Each matched line is replaced by the embedded template with its
                        // placeholders filled, so the written layout comes from the template, not
                        // from the version detected on validation.
                        string resource = GetResourceTextFile("DefaultToolSUM3D.tmp");

                        if (isVersion3)
                        {
                            strLine = content[i].Substring(0, separatorPosition);
                            resource = resource.Replace("%ID%", strLine);
                        }
                        else
                        {
                            resource = resource.Replace("%ID%", toolArchive.At(index).ID.ToString());
                        }

                        resource = resource.Replace("%ToolNumber%", toolArchive.At(index).Position.ToString());
                        resource = resource.Replace("%Name%", toolArchive.At(index).Name);
                        resource = resource.Replace("%Material%", toolArchive.At(index).Material);
                        // %LifeH% receives total hours formatted with the current culture, and
                        // %LifeM% is always 0.
                        resource = resource.Replace("%LifeH%", toolArchive.At(index).ProgrammedLife.TotalHours.ToString());
                        resource = resource.Replace("%LifeM%", "0");
                        // %WorkTime% is the share of life left, 100 minus the used percentage: 7.5
                        // hours used of 10 gives 25, which readFileFromSUM3D turns back into 7.5
                        // hours. With no programmed life the used percentage is 0 and 100 is
                        // written.
                        resource = resource.Replace("%WorkTime%", (100 - (getPercentageFromWorkTimeByGivenTool(toolArchive.At(index)))).ToString(System.Globalization.CultureInfo.InvariantCulture));
                        resource = resource.Replace("%Diameter%", toolArchive.At(index).Diameter.ToString(System.Globalization.CultureInfo.InvariantCulture));
                        content[i] = resource;
                    }
                }
            }
            else {retVal = true;}

            // The lines are written back whether or not anything matched.
            File.WriteAllLines(in_filename, content);

            return retVal;
        }

        /// <summary>
        /// Reads the embedded resource named ToolAdministrator. followed by filename, decoded with
        /// Program.encoding, and returns its whole text.
        /// </summary>
        public static string GetResourceTextFile(string filename)
        {
            string result = string.Empty;

            Assembly CurrentAssembly = Assembly.GetExecutingAssembly();
            string resourceName = "ToolAdministrator." + filename;

            using (Stream manifestResourceStream = CurrentAssembly.GetManifestResourceStream(resourceName))
            using (StreamReader streamReader = new StreamReader(manifestResourceStream, Program.encoding))
            result = streamReader.ReadToEnd();

            return result;
        }

        /// <summary>
        /// Finds the first code from aliasName, in list order, that occurs anywhere in in_name
        /// ignoring case, and maps the text from there to the end through
        /// GetMaterialAliasNameFromInitials, which needs an exact code. xx-ti5 finds ti and maps
        /// ti5 to the Titanium5 display name; xx-al2 finds al but al2 is no code, so the result is
        /// Unknown.
        /// </summary>
        public static string ExtractToolMaterialFromName(string in_name)
        {
            int index = -1;
            string result = aliasFunction.Unknown;
            foreach (string strAlias in aliasName)
            {
                // Stops at the first code in list order, not at the earliest position in the text.
                if ((index = in_name.IndexOf(strAlias, StringComparison.OrdinalIgnoreCase)) != -1) { break; }
            }
            if (index != -1)
            {
                result = GetMaterialAliasNameFromInitials(in_name.Substring(index, (in_name.Length) - (index)));
            }
            else
            {
                result = aliasFunction.Unknown;
            }
            return result;
        }

        /// <summary>
        /// Maps a string-table display name to its short code, ignoring case, for writing into .arl
        /// descriptions; a name that matches none, the Unknown display name included, returns the
        /// Unknown display name rather than a code.
        /// </summary>
        public static string GetMaterialsInitialsFromAlias(string MaterialAliasName)
        {
            string returnValue;

            if (String.Compare(MaterialAliasName, aliasFunction.Aluminium, true) == 0)
            {
                returnValue = aliasFunction.initAluminium;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.CeramicPeek, true) == 0)
            {
                returnValue = aliasFunction.initCeramicPeek;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.ChromeCobalt, true) == 0)
            {
                returnValue = aliasFunction.initChromeCobalt;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.CleaningTool, true) == 0)
            {
                returnValue = aliasFunction.initCleaningTool;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.CompositePmma, true) == 0)
            {
                returnValue = aliasFunction.initCompositePmma;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.CompositeResine, true) == 0)
            {
                returnValue = aliasFunction.initCompositeResine;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.FiberGlass, true) == 0)
            {
                returnValue = aliasFunction.initFiberGlass;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.GlassCeramic, true) == 0)
            {
                returnValue = aliasFunction.initGlassCeramic;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Gypsum, true) == 0)
            {
                returnValue = aliasFunction.initGypsum;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Peek, true) == 0)
            {
                returnValue = aliasFunction.initPeek;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Pmma, true) == 0)
            {
                returnValue = aliasFunction.initPmma;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Polyurethane, true) == 0)
            {
                returnValue = aliasFunction.initPolyurethane;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.SinteringMetal, true) == 0)
            {
                returnValue = aliasFunction.initSinteringMetal;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Titanium, true) == 0)
            {
                returnValue = aliasFunction.initTitanium;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Titanium2, true) == 0)
            {
                returnValue = aliasFunction.initTitanium2;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Titanium5, true) == 0)
            {
                returnValue = aliasFunction.initTitanium5;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Ultimate, true) == 0)
            {
                returnValue = aliasFunction.initUltimate;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.VitaEnamic, true) == 0)
            {
                returnValue = aliasFunction.initVitaEnamic;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Wax, true) == 0)
            {
                returnValue = aliasFunction.initWax;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Wood, true) == 0)
            {
                returnValue = aliasFunction.initWood;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.Zirconium, true) == 0)
            {
                returnValue = aliasFunction.initZirconium;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.ZirconiumHip, true) == 0)
            {
                returnValue = aliasFunction.initZirconiumHip;
            }
            else if (String.Compare(MaterialAliasName, aliasFunction.ZirconiumTranslucent, true) == 0)
            {
                returnValue = aliasFunction.initZirconiumTranslucent;
            }
            else
            {
                returnValue = aliasFunction.Unknown;
            }

            return returnValue;
        }

        /// <summary>
        /// Reverse of GetMaterialsInitialsFromAlias: the whole string must equal a short code,
        /// ignoring case, to yield that material's display name in the current language; anything
        /// else yields the Unknown display name.
        /// </summary>
        public static string GetMaterialAliasNameFromInitials(string MaterialNameInitials)
        {
            string returnValue;

            if (String.Compare(MaterialNameInitials, aliasFunction.initAluminium, true) == 0)
            {
                returnValue = aliasFunction.Aluminium;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initCeramicPeek, true) == 0)
            {
                returnValue = aliasFunction.CeramicPeek;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initChromeCobalt, true) == 0)
            {
                returnValue = aliasFunction.ChromeCobalt;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initCleaningTool, true) == 0)
            {
                returnValue = aliasFunction.CleaningTool;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initCompositePmma, true) == 0)
            {
                returnValue = aliasFunction.CompositePmma;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initCompositeResine, true) == 0)
            {
                returnValue = aliasFunction.CompositeResine;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initFiberGlass, true) == 0)
            {
                returnValue = aliasFunction.FiberGlass;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initGlassCeramic, true) == 0)
            {
                returnValue = aliasFunction.GlassCeramic;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initGypsum, true) == 0)
            {
                returnValue = aliasFunction.Gypsum;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initPeek, true) == 0)
            {
                returnValue = aliasFunction.Peek;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initPmma, true) == 0)
            {
                returnValue = aliasFunction.Pmma;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initPolyurethane, true) == 0)
            {
                returnValue = aliasFunction.Polyurethane;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initSinteringMetal, true) == 0)
            {
                returnValue = aliasFunction.SinteringMetal;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initTitanium, true) == 0)
            {
                returnValue = aliasFunction.Titanium;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initTitanium2, true) == 0)
            {
                returnValue = aliasFunction.Titanium2;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initTitanium5, true) == 0)
            {
                returnValue = aliasFunction.Titanium5;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initUltimate, true) == 0)
            {
                returnValue = aliasFunction.Ultimate;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initVitaEnamic, true) == 0)
            {
                returnValue = aliasFunction.VitaEnamic;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initWax, true) == 0)
            {
                returnValue = aliasFunction.Wax;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initWood, true) == 0)
            {
                returnValue = aliasFunction.Wood;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initZirconium, true) == 0)
            {
                returnValue = aliasFunction.Zirconium;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initZirconiumHip, true) == 0)
            {
                returnValue = aliasFunction.ZirconiumHip;
            }
            else if (String.Compare(MaterialNameInitials, aliasFunction.initZirconiumTranslucent, true) == 0)
            {
                returnValue = aliasFunction.ZirconiumTranslucent;
            }
            else
            {
                returnValue = aliasFunction.Unknown;
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the string-table spelling of a material name that matches one ignoring case, so
        /// text that differs only in letter case becomes the exact table text; unmatched text gives
        /// the Unknown display name.
        /// </summary>
        public static string getRightStringFromMaterialForCombobox(string MaterialName)
        {
            string returnValue;

            if (String.Compare(MaterialName, aliasFunction.Aluminium, true) == 0)
            {
                returnValue = aliasFunction.Aluminium;
            }
            else if (String.Compare(MaterialName, aliasFunction.CeramicPeek, true) == 0)
            {
                returnValue = aliasFunction.CeramicPeek;
            }
            else if (String.Compare(MaterialName, aliasFunction.ChromeCobalt, true) == 0)
            {
                returnValue = aliasFunction.ChromeCobalt;
            }
            else if (String.Compare(MaterialName, aliasFunction.CleaningTool, true) == 0)
            {
                returnValue = aliasFunction.CleaningTool;
            }
            else if (String.Compare(MaterialName, aliasFunction.CompositePmma, true) == 0)
            {
                returnValue = aliasFunction.CompositePmma;
            }
            else if (String.Compare(MaterialName, aliasFunction.CompositeResine, true) == 0)
            {
                returnValue = aliasFunction.CompositeResine;
            }
            else if (String.Compare(MaterialName, aliasFunction.FiberGlass, true) == 0)
            {
                returnValue = aliasFunction.FiberGlass;
            }
            else if (String.Compare(MaterialName, aliasFunction.GlassCeramic, true) == 0)
            {
                returnValue = aliasFunction.GlassCeramic;
            }
            else if (String.Compare(MaterialName, aliasFunction.Gypsum, true) == 0)
            {
                returnValue = aliasFunction.Gypsum;
            }
            else if (String.Compare(MaterialName, aliasFunction.Peek, true) == 0)
            {
                returnValue = aliasFunction.Peek;
            }
            else if (String.Compare(MaterialName, aliasFunction.Pmma, true) == 0)
            {
                returnValue = aliasFunction.Pmma;
            }
            else if (String.Compare(MaterialName, aliasFunction.Polyurethane, true) == 0)
            {
                returnValue = aliasFunction.Polyurethane;
            }
            else if (String.Compare(MaterialName, aliasFunction.SinteringMetal, true) == 0)
            {
                returnValue = aliasFunction.SinteringMetal;
            }
            else if (String.Compare(MaterialName, aliasFunction.Titanium, true) == 0)
            {
                returnValue = aliasFunction.Titanium;
            }
            else if (String.Compare(MaterialName, aliasFunction.Titanium2, true) == 0)
            {
                returnValue = aliasFunction.Titanium2;
            }
            else if (String.Compare(MaterialName, aliasFunction.Titanium5, true) == 0)
            {
                returnValue = aliasFunction.Titanium5;
            }
            else if (String.Compare(MaterialName, aliasFunction.Ultimate, true) == 0)
            {
                returnValue = aliasFunction.Ultimate;
            }
            else if (String.Compare(MaterialName, aliasFunction.VitaEnamic, true) == 0)
            {
                returnValue = aliasFunction.VitaEnamic;
            }
            else if (String.Compare(MaterialName, aliasFunction.Wax, true) == 0)
            {
                returnValue = aliasFunction.Wax;
            }
            else if (String.Compare(MaterialName, aliasFunction.Wood, true) == 0)
            {
                returnValue = aliasFunction.Wood;
            }
            else if (String.Compare(MaterialName, aliasFunction.Zirconium, true) == 0)
            {
                returnValue = aliasFunction.Zirconium;
            }
            else if (String.Compare(MaterialName, aliasFunction.ZirconiumHip, true) == 0)
            {
                returnValue = aliasFunction.ZirconiumHip;
            }
            else if (String.Compare(MaterialName, aliasFunction.ZirconiumTranslucent, true) == 0)
            {
                returnValue = aliasFunction.ZirconiumTranslucent;
            }
            else
            {
                returnValue = aliasFunction.Unknown;
            }

            return returnValue;
        }

        /// <summary>
        /// True only for the 23 named materials, compared ignoring case; the Unknown display name
        /// gives false.
        /// </summary>
        public static bool isValidMaterial(string inMaterial)
        {
            bool returnValue = false;
                        
            if (String.Compare(inMaterial, aliasFunction.Aluminium, true) == 0
                || String.Compare(inMaterial, aliasFunction.CeramicPeek, true) == 0
                || String.Compare(inMaterial, aliasFunction.ChromeCobalt, true) == 0
                || String.Compare(inMaterial, aliasFunction.CleaningTool, true) == 0
                || String.Compare(inMaterial, aliasFunction.CompositePmma, true) == 0
                || String.Compare(inMaterial, aliasFunction.CompositeResine, true) == 0
                || String.Compare(inMaterial, aliasFunction.FiberGlass, true) == 0
                || String.Compare(inMaterial, aliasFunction.GlassCeramic, true) == 0
                || String.Compare(inMaterial, aliasFunction.Gypsum, true) == 0
                || String.Compare(inMaterial, aliasFunction.Peek, true) == 0
                || String.Compare(inMaterial, aliasFunction.Pmma, true) == 0
                || String.Compare(inMaterial, aliasFunction.Polyurethane, true) == 0
                || String.Compare(inMaterial, aliasFunction.SinteringMetal, true) == 0
                || String.Compare(inMaterial, aliasFunction.Titanium, true) == 0
                || String.Compare(inMaterial, aliasFunction.Titanium2, true) == 0
                || String.Compare(inMaterial, aliasFunction.Titanium5, true) == 0
                || String.Compare(inMaterial, aliasFunction.Ultimate, true) == 0
                || String.Compare(inMaterial, aliasFunction.VitaEnamic, true) == 0
                || String.Compare(inMaterial, aliasFunction.Wax, true) == 0
                || String.Compare(inMaterial, aliasFunction.Wood, true) == 0
                || String.Compare(inMaterial, aliasFunction.Zirconium, true) == 0
                || String.Compare(inMaterial, aliasFunction.ZirconiumHip, true) == 0
                || String.Compare(inMaterial, aliasFunction.ZirconiumTranslucent, true) == 0)
            {
                returnValue = true;
            }
            else
            {
                returnValue = false;
            }

            return returnValue;
        }

        /// <summary>
        /// Used share of the programmed life in percent, computed from total seconds: 7.5 hours of
        /// 10 gives 75. A zero life returns 0 instead of dividing by zero.
        /// </summary>
        public static double getPercentageFromWorkTimeByGivenTool(ToolInformationItem in_toolInformation)
        {
            if(in_toolInformation.ProgrammedLife.TotalSeconds != 0)
            {
                return (in_toolInformation.WorkTime.TotalSeconds * 100) / in_toolInformation.ProgrammedLife.TotalSeconds;
            }

            return 0.0;
        }

        /// <summary>
        /// Builds a ToolLife that sets only Seconds, to the given percentage of the life rounded by
        /// Convert.ToInt32 to the nearest whole second, ties to even: 25 percent of 10 hours gives
        /// 9000.
        /// </summary>
        public static ToolLife getWorkTimeFromPercentage(double in_percentage, ToolLife in_programmedLife)
        {
            return new ToolLife { Seconds = Convert.ToInt32(in_programmedLife.TotalSeconds * in_percentage / 100) };
        }
        // This function will help the app to create a new instance from the filename 
        public static System.Drawing.Bitmap getBitmapImageFromFilename(string in_filename)
        {
            // Copying into a new Bitmap lets the using block dispose the loaded image, so the file
            // is not kept locked.
            // Read through a stream: the native image loader under Mono does not follow backslash paths.
            using (FileStream stream = File.OpenRead(in_filename))
            using (System.Drawing.Image img = System.Drawing.Image.FromStream(stream))
            {
                return new System.Drawing.Bitmap(img);
            }
        }

        /// <summary>
        /// Returns 0 when the controller reports failure, so 0 also stands for no answer.
        /// </summary>
        public static uint GetCurrentToolNumber()
        {
            uint toolNumber = 0;
            if (m_machineController.GetCurrentToolNumber(ref toolNumber))
            { return toolNumber; }

            return 0;
        }

        /// <summary>
        /// Asks the controller which tool sits at stockerPosition and returns that tool's name, or
        /// an empty string when the lookup fails.
        /// </summary>
        public static string GetToolNameByGivenStockerPosition(uint stockerPosition)
        {
            string toolNameReturn = "";
            uint toolPositionReturn = 0, toolID = 0;

            if(m_machineController.GetInsertedTool(stockerPosition, ref toolPositionReturn, ref toolID))
            {
                toolNameReturn = m_machineController.GetToolName(toolPositionReturn);
            }

            return toolNameReturn;

        }

        public static uint GetJobCount()
        {
            uint returnValue = 0;
            if (m_machineController.GetProcessingJobCount(ref returnValue))
            { return returnValue; }

            return 0;
        }

        /// <summary>
        /// Defaults are set first so the outs hold empty values if the call fails; on success the
        /// controller fills the name and both times for the job at jobInfoIndex.
        /// </summary>
        public static bool GetJobInfo(uint jobInfoIndex, out string jobInfoName, out uint jobInfoExtimatedTime, out uint jobInfoRemainingTime)
        {
            jobInfoName = "";
            jobInfoExtimatedTime = 0;
            jobInfoRemainingTime = 0;
            if (m_machineController.GetProcessingJobInfo(jobInfoIndex, out jobInfoName, ref jobInfoExtimatedTime, ref jobInfoRemainingTime))
            { return true; }

            return false;
        }

        /// <summary>
        /// These three pass a numeric ID, state or result straight to the controller and return its
        /// text for display.
        /// </summary>
        public static string GetSequenceStringByID(uint ID)
        {
            return m_machineController.GetSequenceStringByID(ID);
        }

        public static string GetSequenceStateString(uint state)
        {
            return m_machineController.GetSequenceStateString(state);
        }

        public static string GetSequenceResultString(uint result)
        {
            return m_machineController.GetSequenceResultString(result);
        }

        /// <summary>
        /// Formats the last automatic correction result as number: text using the sequence result
        /// strings, or an empty string when the controller gives none; getSpindleRunInResult uses
        /// the same format but returns --- instead.
        /// </summary>
        public static string getAutomaticCorrectionResult()
        {
            uint lastAutomaticCorrectionResult = 0;
            string strReturn = "";
            if (m_machineController.GetLastAutomaticCorrectionResult(ref lastAutomaticCorrectionResult))
            {
                strReturn = string.Format("{0}: {1}", lastAutomaticCorrectionResult, GetSequenceResultString(lastAutomaticCorrectionResult));
            }

            return strReturn;
        }

        public static uint getAutomaticCorrectionRemainSeconds()
        {
            uint automaticCorrectionRemainSeconds = 0;
            if (m_machineController.GetAutomaticCorrectionRemainingTime(ref automaticCorrectionRemainSeconds))
            {
                    return automaticCorrectionRemainSeconds;
            }

            return 0;
        }

        /// <summary>
        /// Both outs start at 0 and are passed by reference, so they keep 0 wherever the controller
        /// leaves them unchanged.
        /// </summary>
        public static void getCurrentSequence(out uint sequenceID, out uint sequenceState)
        {
            sequenceID = 0;
            sequenceState = 0;
            m_machineController.GetCurrentSequence(ref sequenceID, ref sequenceState);
        }

        public static uint GetUpdateCount()
        {
            return m_machineController.GetUpdateCount();
        }

        /// <summary>
        /// Source and code are shown as four hex digits and the error number in decimal: 18, 3 and
        /// 7 give 0012-0003 7; --- when no error can be read.
        /// </summary>
        public static string GetErrorString()
        {
            uint error = 0;
            ushort errorSrc = 0;
            ushort errorCode = 0;
            if (m_machineController.GetError(ref errorSrc, ref errorCode, ref error))
            {
                return string.Format("{0:X4}-{1:X4} {2}", errorSrc, errorCode, error);
            }

            return "---";
        }

        public static string getSpindleRunInResult()
        {
            uint lastSpindleRunInResult = 0;
            if (m_machineController.GetLastSpindleRunInResult(ref lastSpindleRunInResult))
            {
                return string.Format("{0}: {1}", lastSpindleRunInResult, GetSequenceResultString(lastSpindleRunInResult));
            }

            return "---";
        }

        public static uint getSpindleRunInRemainSeconds()
        {
            uint spindleRunInRemainSeconds = 0;
            if (m_machineController.GetSpindleRunInRemainingTime(ref spindleRunInRemainSeconds))
            {
                return spindleRunInRemainSeconds;
            }

            return 0;
        }

        /// <summary>
        /// Shows progress as current and total step, such as 2/5, or -/- when the controller gives
        /// no answer.
        /// </summary>
        public static string getSpindleRunInStepString()
        {
            uint spindleRunInStep = 0, AllSpindleRunInSteps = 0;
            if (m_machineController.GetSpindleRunInStep(ref spindleRunInStep, ref AllSpindleRunInSteps))
            {
                return string.Format("{0}/{1}", spindleRunInStep, AllSpindleRunInSteps);
            }

            return "-/-";
        }

        public static string GetAdapterJobStatus()
        {
            return m_machineController.GetAdapterJobStatusString();
        }

        /// <summary>
        /// The controller's Int32.MaxValue becomes -1; if the call leaves the value unchanged, 0 is
        /// returned.
        /// </summary>
        public static int GetJobCurrentIndex()
        {
            int currentJobIndex = 0;
            m_machineController.GetCurrentJobIndex(ref currentJobIndex);
            if (currentJobIndex == Int32.MaxValue)
            {
                currentJobIndex = -1;
            }

            return currentJobIndex;
        }
                       
        /// <summary>
        /// Elapsed, remaining and estimated job times come back from the controller as numbers;
        /// each of these getters returns 0 when its call fails.
        /// </summary>
        public static uint GetElapsedTime()
        {
            uint jobElapsedTime = 0;
            if (m_machineController.GetJobElapsedTime(ref jobElapsedTime))
            {
                return jobElapsedTime;
            }

            return 0;
        }

        public static uint GetRemainingTime()
        {
            uint jobRemainingTime = 0;
            if (m_machineController.GetTotalJobRemainingTime(ref jobRemainingTime))
            {
                return jobRemainingTime;
            }

            return 0;
        }

        public static uint GetEstimatedTime()
        {
            uint totalJobEstimatedTime = 0;
            if (m_machineController.GetTotalJobEstimatedTime(ref totalJobEstimatedTime))
            {
                return totalJobEstimatedTime;
            }

            return 0;
        }

        /// <summary>
        /// Status and error texts are returned exactly as the controller gives them.
        /// </summary>
        public static string GetPreprocessStatus()
        {
            return m_machineController.GetPreprocessStatusString();
        }

        public static string GetPreprocessError()
        {
            return m_machineController.GetPreprocessErrorString();
        }

        public static string GetMagazineStatus()
        {
            return m_machineController.GetMagazineStatusString();
        }

        /// <summary>
        /// Passes the adapter ID and the fixed value 256 to the controller and returns the name it
        /// gives back.
        /// </summary>
        public static string GetDiscAdapterName(byte DiscAdapterID)
        {
            return m_machineController.GetDiscAdapterName(DiscAdapterID, 256);
        }

        /// <summary>
        /// True with the stocker number when the controller answers; on false the out stays 0.
        /// </summary>
        public static bool GetCurrentDiscAdapterStockerNumber(out uint currentDiscAdapterStockerNumber)
        {
            currentDiscAdapterStockerNumber = 0;
            if (m_machineController.GetCurrentDiscAdapterStockerNumber(ref currentDiscAdapterStockerNumber))
            {
                return true;
            }

            return false;
        }

       /// <summary>
       /// Copies each non-primary item of toolArchive into twinToolArchive: an item with the same
       /// ID gets name, material, position, programmed life and work time overwritten, and an ID
       /// not present yet is appended. Primary items, which the readers mark when they read a
       /// position, are left out.
       /// </summary>
       public static void SetTwinToolArchive(ref ToolInformationList twinToolArchive, ToolInformationList toolArchive)
        {
            foreach (ToolInformationItem currentItem in toolArchive)
            {
                if(currentItem.isPrimary == false)
                {
                    int index = twinToolArchive.SearchToolByID(currentItem.ID);
                    if(index != -1)
                    {
                        twinToolArchive.At(index).Name = currentItem.Name;
                        twinToolArchive.At(index).Material = currentItem.Material;
                        twinToolArchive.At(index).Position = currentItem.Position;
                        twinToolArchive.At(index).ProgrammedLife = currentItem.ProgrammedLife;
                        twinToolArchive.At(index).WorkTime = currentItem.WorkTime;
                    }
                    else
                    {
                        twinToolArchive.Add(currentItem, false);
                    }
                }
            }
        }

        /// <summary>
        /// Removes every item whose Position equals that of an item earlier in the list, so the
        /// first occurrence of each position stays. After a removal i is stepped back, and the loop
        /// increment brings it back, so the same item is scanned again. Positions 3, 5, 3, 5 end as
        /// 3, 5.
        /// </summary>
        public static void RemoveDuplicatedTool(ref ToolInformationList toolList)
        {
            for(int i = 0; i < toolList.Count; i++)
            {
                ToolInformationItem currentTool = toolList.At(i);
                for(int j = 0; j < toolList.Count; j++)
                {
                    if(i != j)
                    {
                        ToolInformationItem iterativeTool = toolList.At(j);

                        if( (iterativeTool == currentTool && iterativeTool.Position == currentTool.Position) ||
                             iterativeTool.Position == currentTool.Position)
                        {
                            toolList.RemoveAt(j);

                            i--;
                            break;
                        }
                    }
                }
            }
        }        
    }
}
