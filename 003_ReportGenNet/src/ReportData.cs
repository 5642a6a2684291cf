using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Globalization;  // for CultureInfo
using System.Drawing;
using ReportGenNet.Extensions;

namespace ReportGenNet
{
	/// <summary>
	/// Stores the report data.
	/// </summary>
	class ReportData
	{
		// Report data
		private AttributeMap m_attr;
		private List<ReportObject> m_objects;

		// File paths
		private string m_templatePath;
		private string m_documentPath;
		private string m_imagePath;

		// parser state
		private string m_savedObjType;
		private ReportObject m_currentObj;
		private PointData m_currentPoint;

		// Misc regexes
		static readonly Regex varRegex = new Regex(@"\$(\w+)\$(/(\d+)\$)?", RegexOptions.ECMAScript);
		static readonly Regex colorRegex = new Regex(@"RGB\s*\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)\s*\)", RegexOptions.ECMAScript);
		public static readonly Regex sexaRegex = new Regex(@"(-)?(\d+)°((\d+)'((\d+)"")?)?", RegexOptions.ECMAScript);
		static readonly HashSet<string> nonNumericCodes = new HashSet<string>() {
			"99", "319",
			"1006", "1007", "1020", "1021", "1100", "1102",
			"1124", "1128", "1149", "1150", "1162", "1163",
			"1168", "1169", "1200", "1203", "1204", "1205",
			"1211", "1212", "1301", "1304", "1306", "1307",
			"1308", "1310", "1313",
			"2001", "2002", "2003", "2004", "2005", "2006", "2007", "2008", "2009", "2010",
			"2011", "2012", "2013", "2014", "2015", "2016", "2017", "2018", "2019", "2020",
			"2021", "2022", "2023", "2024", "2025", "2026", "2027", "2028", "2029", "2030",
			"2031", "2032", "2033", "2034", "2035", "2036", "2037", "2038", "2039", "2040",
			"2041", "2042", "2043", "2044", "2045", "2046", "2047", "2048", "2049", "2050",
			"2051", "2052", "2053", "2054", "2055", "2056", "2057", "2058", "2059", "2060",
			"2061", "2062", "2063", "2064", "2065", "2066", "2067", "2068", "2069", "2070",
			"2071", "2072", "2073", "2074", "2075", "2076", "2077", "2078", "2079", "2080",
			"2081", "2082", "2083", "2084", "2085", "2086", "2087", "2088", "2089", "2090",
			"2091", "2092", "2093", "2094", "2095", "2096", "2097", "2098", "2099", "2100",
		};

		// -------------------------------------------------------------------
		#region Properties

		/// <summary>
		/// Gets the template path.
		/// </summary>
		public string TemplatePath
		{
			get { return m_templatePath; }
		}

		/// <summary>
		/// Gets the document path.
		/// </summary>
		public string DocumentPath
		{
			get { return m_documentPath; }
		}

		/// <summary>
		/// Gets the image path.
		/// </summary>
		public string ImagePath
		{
			get { return m_imagePath; }
		}

		/// <summary>
		/// Gets the report attributes.
		/// </summary>
		public AttributeMap Attributes
		{
			get { return m_attr; }
		}

		/// <summary>
		/// Gets the report objects.
		/// </summary>
		public List<ReportObject> ReportObjects
		{
			get { return m_objects; }
		}

		#endregion

		/// <summary>
		/// Clears the report data.
		/// </summary>
		public void Clear()
		{
			m_attr = new AttributeMap();
			m_objects = new List<ReportObject>();

			m_templatePath = null;
			m_documentPath = null;
			m_imagePath = null;

			m_savedObjType = null;
			m_currentObj = null;
			m_currentPoint = null;
		}

		/// <summary>
		/// Loads the report data from file.
		/// </summary>
		/// <param name="dataPath">Data file path</param>
		public void LoadData(string dataPath)
		{
			Clear();

			using (Stream stream = new FileStream(dataPath, FileMode.Open, FileAccess.Read))
			using (StreamReader reader = new StreamReader(stream, Encoding.Default))
			{
				m_templatePath = reader.ReadLine();
				m_documentPath = reader.ReadLine();
				m_imagePath = reader.ReadLine();

				// The three path lines are required; an empty line still counts as present and is
				// caught later in GenerateReport.
				if (m_templatePath == null || m_documentPath == null || m_imagePath == null)
				{
					throw new DataException("Incomplete data in file " + dataPath);
				}

				// Lines after the three paths come in pairs: a key line, then its value line. A
				// key line not wrapped in '$' is skipped on its own, so the next line is read as a
				// key.
				for (string s; (s = reader.ReadLine()) != null; )
				{
					// compatibilty with old style names in which '@' used instead of '$'
					string key = s.Replace('@', '$');

					if (!key.StartsWith("$") || !key.EndsWith("$")) {
						Logger.Log(LogSeverity.Warn, "Ignoring invalid key: '{0}'", key);
					} else {
						// A key on the last line has no value and is dropped with a warning.
						string value = reader.ReadLine();
						if (value == null) {
							Logger.Log(LogSeverity.Warn, "Missing value for key {0}", key);
						} else {
							AddVariable(key, value);
						}
					}
				}

				// for debug
				Logger.Log(LogSeverity.Info, "Template path: '{0}'", m_templatePath);
				Logger.Log(LogSeverity.Info, "Document path: '{0}'", m_documentPath);
				Logger.Log(LogSeverity.Info, "Image path: '{0}'", m_imagePath);
				Logger.Log(LogSeverity.Info, "Read {0} variables in {1} objects", m_attr.Count, m_objects.Count);
			}
		}

		/// <summary>
		/// Adds a variable and possibly parses it as an object or point attribute.
		/// </summary>
		/// <param name="key"></param>
		/// <param name="value"></param>
		public void AddVariable(string key, string value)
		{
			m_attr[key] = value;

			// Match dollar code
			Match match = varRegex.Match(key);
			// Keys that don't match the pattern give an empty code; the value is then still stored
			// as an object or point attribute under "".
			string code = match.Groups[1].Value;

			if (code == "1121")
			{
				// Save object type on special object creation attribute
				m_savedObjType = value;
			}
			else if (code == "1120")
			{
				if (m_savedObjType == null)
				{
					throw new DataException("Missing code 1121 before code 1120");
				}

				// A 1120 whose serial equals the current object's adds a new point to that object
				// instead, so each point is introduced by repeating the pair 1121/1120 with the
				// same serial. A different serial starts a new object.
				if (m_currentObj == null || !m_currentObj.Serial.Equals(value))
				{
					// Create new object using special object creation attribute value stored above
					m_currentObj = new ReportObject(value, m_savedObjType);
					// Attributes after a new object belong to the object itself until its first
					// repeated 1120.
					m_currentPoint = null;
					m_objects.Add(m_currentObj);
				}
				else
				{
					m_currentPoint = m_currentObj.AddPoint();
				}

				// Reset stored attribute
				m_savedObjType = null;
			}
			else if (m_currentPoint != null)
			{
				m_currentPoint.AddAttr(code, value);
			}
			else if (m_currentObj != null)
			{
				m_currentObj.AddAttr(code, value);
			}
		}


		// -------------------------------------------------------------------

		/// <summary>
		/// Finds tolerance range associated with the specified variable.
		/// </summary>
		/// <param name="firstVar">The variable</param>
		/// <param name="repObj">Dictionary with object attributes</param>
		/// <param name="minTol">Min tolerance</param>
		/// <param name="maxTol">Max tolerance</param>
		/// <returns>True on success or false if none found</returns>
		public bool FindToleranceRange(AttributeMap.Variable firstVar, ReportObject repObj, out double minTol, out double maxTol)
		{
			// Defaults of -0.1 and 0.1 are left in the out values even when false is returned, and
			// a single parsed bound is kept too.
			bool found1 = false, found2 = false;
			minTol = -0.1;
			maxTol = 0.1;

			AttributeMap.Variable var1 = firstVar;
			AttributeMap.Variable var2 = firstVar;
			// Codes 1154, 1155 and 1164 each have their own min/max pair; all other codes use
			// 1125/1126. The index of the given variable is kept, so the same point or object is
			// looked up.
			switch (firstVar.code)
			{
				case "1154":
					var1.code = "1158";
					var2.code = "1159";
					break;

				case "1155":
					var1.code = "1160";
					var2.code = "1161";
					break;

				case "1164":
					var1.code = "1166";
					var2.code = "1167";
					break;

				default:
					var1.code = "1125";
					var2.code = "1126";
					break;
			}

			string s1 = LookupValue(var1, repObj);
			if (s1 != null)
			{
				double dblVal;
				if (double.TryParse(s1, NumberStyles.Float, CultureInfo.InvariantCulture, out dblVal))
				{
					minTol = dblVal;
					found1 = true;
				}
			}

			string s2 = LookupValue(var2, repObj);
			if (s2 != null)
			{
				double dblVal;
				if (double.TryParse(s2, NumberStyles.Float, CultureInfo.InvariantCulture, out dblVal))
				{
					maxTol = dblVal;
					found2 = true;
				}
			}

			return found1 && found2;
		}

		// -------------------------------------------------------------------

		public struct CellColor
		{
			public bool found;
			public int target;
			public Color color;

			/// <summary>
			/// Values of target: the text itself, or the background (of the table cell).
			/// </summary>
			public static class Target
			{
				public const int cell = 0;
				public const int background = 1;
			}
		}

		/// <summary>
		/// Values of CellColor.target as the spreadsheet names them: font or cell background.
		/// </summary>
		public static class ColorTarget
		{
			public const int FONT = CellColor.Target.cell;
			public const int BACK = CellColor.Target.background;
		}

		/// <summary>
		/// Finds color associated with the specified variable
		/// </summary>
		/// <param name="firstVar">The variable</param>
		/// <param name="repObj">Optional dictionary with object attributes</param>
		/// <returns>Cell color; found is true if color found and parsed</returns>
		public CellColor ChooseColor(AttributeMap.Variable firstVar, ReportObject repObj = null)
		{
			CellColor result;
			result.found = false;
			result.target = CellColor.Target.cell;
			result.color = Color.Black;

			Color color = Color.Black;
			bool success = false;

			// Look for variable that holds the color attribute
			string colorVar = "1128";
			// Codes 1154, 1155 and 1164 each have their own colour code; all others use 1128.
			switch (firstVar.code)
			{
				case "1154":
					colorVar = "1156";
					break;

				case "1155":
					colorVar = "1157";
					break;

				case "1164":
					colorVar = "1165";
					break;
			}

			AttributeMap.Variable var = firstVar;
			var.code = colorVar;

			string s = LookupValue(var, repObj);
			if (s != null) success = ConvertColor(s, ref color);

			if (success)
			{
				// Found it
				string colorTargetFlag = Attributes.GetValue("$1144$");

				// With $1144$ set to "1" the colour goes to the background, and black then means no
				// colour, so found stays false.
				if (colorTargetFlag != null && colorTargetFlag == "1")
				{
					// Note: If color is black, ignore this in target-other case
					if (!EqualsRGB(color, Color.Black))
					{
						result.found = true;
						result.target = CellColor.Target.background;
						result.color = color;
					}
				}
				else
				{
					// Common case
					result.found = true;
					result.target = CellColor.Target.cell;
					result.color = color;
				}
			}

			return result;
		}

		// -------------------------------------------------------------------

		/// <summary>
		/// Tests if colors are the same except for the alpha channel
		/// </summary>
		/// <param name="c1">Color 1</param>
		/// <param name="c2">Color 2</param>
		/// <returns>True if colors are the same or false otherwise</returns>
		public static bool EqualsRGB(Color c1, Color c2)
		{
			return c1.R == c2.R && c1.G == c2.G && c1.B == c2.B;
		}

		/// <summary>
		/// Converts color string 'RGB(r,g,b)' to Color structure
		/// </summary>
		/// <param name="s">Color string of form 'RGB(r,g,b)'</param>
		/// <param name="c">Color object to store result</param>
		/// <returns>True if color string is valid or false otherwise</returns>
		private bool ConvertColor(string s, ref Color c)
		{
			bool success = false;
			
			if (!string.IsNullOrEmpty(s))
			{
				Match match = colorRegex.Match(s);
				if (match.Success)
				{
					// Digit runs are parsed before range checking; a value too long for int throws
					// OverflowException here, while one above 255 is caught below as
					// ArgumentException.
					int r = int.Parse(match.Groups[1].Value);
					int g = int.Parse(match.Groups[2].Value);
					int b = int.Parse(match.Groups[3].Value);
					try
					{
						// This overload gives an opaque colour.
						c = Color.FromArgb(r, g, b);
						success = true;
					}
					catch (ArgumentException)
					{
					}
				}
			}

			return success;
		}

		private string LookupValue(AttributeMap.Variable var, ReportObject repObj)
		{
			string result = null;

			if (repObj != null)
			{
				// Index 2 and above select point index - 2; lower indexes read object-level
				// attributes. An index beyond the last point gives null.
				if (var.index >= 2)
				{
					int iPoint = var.index - 2;
					if (iPoint < repObj.PointCount)
					{
						result = repObj.GetPoint(iPoint).GetAttr(var.code);
					}
				}
				else
				{
					result = repObj.GetAttr(var.code);
				}
			}
			else
			{
				// Without an object the lookup is against the report-wide map by full key.
				string key = var.BuildKey();
				result = Attributes.GetValue(key);
			}

			return result;
		}

		/// <summary>
		/// Parses angle sexagesimal string like [-][ddd°[mm'[ss"]]] to degrees
		/// </summary>
		/// <param name="s"></param>
		/// <param name="angle"></param>
		/// <returns></returns>
		public static bool ParseAngleSexagesimal(string s, out double angle)
		{
			// Example: "-12°30'36\"" gives -(12 + 0.5 + 0.01) = -12.51. Minutes or seconds of 60
			// or more fail, and angle stays 0.
			bool parsed = false;
			angle = 0;

			// Match is not anchored, so text around the angle is ignored.
			Match mtch = sexaRegex.Match(s);
			if (mtch.Success)
			{
				// A degree run too long for int throws here instead of returning false.
				int deg = int.Parse(mtch.Groups[2].Value);

				int min = 0;
				int.TryParse(mtch.Groups[4].Value, out min);

				int sec = 0;
				int.TryParse(mtch.Groups[6].Value, out sec);

				if (min >= 0 && min < 60 && sec >= 0 && sec < 60)
				{
					angle = deg + min / 60.0 + sec / 3600.0;
					if (mtch.Groups[1].Value == "-") angle = -angle;
					parsed = true;
				}
			}

			return parsed;
		}

		/// <summary>
		/// Determines whether the specified code represents a numeric type or not.
		/// </summary>
		/// <param name="code"></param>
		/// <returns>True if numeric or false otherwise.</returns>
		public static bool IsCodeNumeric(string code)
		{
			// Codes not in the list, including unknown ones, count as numeric.
			return !nonNumericCodes.Contains(code);
		}
	}
}
