using System;
using System.Collections.Generic;
using Spire.Xls;

namespace ReportGenNet.Xls
{
	/// <summary>
	/// Which block of a subtemplate level is meant: the rows before, the repeated rows, the rows after.
	/// </summary>
	internal enum SubtemplateType
	{
		Header,
		Body,
		Footer,
	}

	/// <summary>
	/// Rows of a template sheet, 1-based.
	/// </summary>
	internal class SubtemplateRange
	{
		public SubtemplateRange(int startRow, int rowCount)
		{
			StartRow = startRow;
			RowCount = rowCount;
		}

		public int StartRow { get; private set; }
		public int RowCount { get; private set; }
	}

	/// <summary>
	/// The template sheets "$typeId$" of a workbook, one for each object type.
	/// </summary>
	internal class WorksheetTemplates
	{
		readonly Workbook m_workbook;
		readonly Dictionary<string, WorksheetTemplate> m_templates = new Dictionary<string, WorksheetTemplate>();

		public WorksheetTemplates(Workbook workbook)
		{
			m_workbook = workbook;
		}

		/// <summary>
		/// The template for an object type, or null when the workbook has no sheet "$typeId$".
		/// </summary>
		public WorksheetTemplate this[string typeId]
		{
			get
			{
				WorksheetTemplate wt;
				if (!m_templates.TryGetValue(typeId, out wt))
				{
					string name = "$" + typeId + "$";
					foreach (Worksheet ws in m_workbook.Worksheets)
					{
						if (ws.Name == name)
						{
							wt = new WorksheetTemplate(ws);
							break;
						}
					}
					m_templates[typeId] = wt;
				}
				return wt;
			}
		}
	}

	/// <summary>
	/// A template sheet: column A tags each row with its level ($1231$ group, $1232$ object,
	/// $1233$ point) down to the first blank cell; the other columns are copied into the report.
	/// </summary>
	internal class WorksheetTemplate
	{
		readonly Worksheet m_worksheet;

		public WorksheetTemplate(Worksheet worksheet)
		{
			m_worksheet = worksheet;
		}

		public Worksheet Worksheet
		{
			get { return m_worksheet; }
		}

		/// <summary>
		/// Last used column, 1-based.
		/// </summary>
		public int LastCol
		{
			get { return m_worksheet.Range.Column + m_worksheet.Range.ColumnCount - 1; }
		}

		/// <summary>
		/// Header and Body take the first block of rows tagged with the level, Footer the next
		/// block of that tag after rows with other tags; null when there is no such block.
		/// </summary>
		public SubtemplateRange FindRange(SubtemplateType type, string level)
		{
			string tag = "$" + level + "$";
			int wanted = type == SubtemplateType.Footer ? 2 : 1;
			int blocks = 0, start = 0;
			for (int row = 1; ; row++)
			{
				string cell = m_worksheet[row, 1].Value.Trim();
				if (cell == tag)
				{
					if (start == 0)
					{
						start = row;
						blocks++;
					}
				}
				else
				{
					if (start != 0 && blocks == wanted)
						return new SubtemplateRange(start, row - start);
					start = 0;
				}
				if (cell.Length == 0)
					return null;
			}
		}
	}
}
