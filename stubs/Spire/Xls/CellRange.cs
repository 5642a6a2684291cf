// Stand-in for the commercial Spire.Xls library (CellRange and its style): only the members that
// ReportGenNet calls, doing the work through NPOI.
using System;
using System.Drawing;
using System.Globalization;
using NPOI.SS.UserModel;

namespace Spire.Xls
{
	/// <summary>
	/// A block of cells, 1-based; values and styles are those of its first cell, heights and
	/// widths set go to all its rows and columns.
	/// </summary>
	public class CellRange
	{
		internal CellRange(Worksheet worksheet, int row, int column, int lastRow, int lastColumn)
		{
			Worksheet = worksheet;
			Row = row;
			Column = column;
			RowCount = lastRow - row + 1;
			ColumnCount = lastColumn - column + 1;
		}

		public Worksheet Worksheet { get; private set; }
		public int Row { get; private set; }
		public int Column { get; private set; }
		public int RowCount { get; private set; }
		public int ColumnCount { get; private set; }

		public CellRange this[int row, int column]
		{
			get { return Worksheet[row, column]; }
		}

		public CellRange this[int row, int column, int lastRow, int lastColumn]
		{
			get { return Worksheet[row, column, lastRow, lastColumn]; }
		}

		ISheet Sheet
		{
			get { return Worksheet.Sheet; }
		}

		ICell FindCell()
		{
			IRow row = Sheet.GetRow(Row - 1);
			return row == null ? null : row.GetCell(Column - 1);
		}

		ICell MakeCell()
		{
			IRow row = Sheet.GetRow(Row - 1) ?? Sheet.CreateRow(Row - 1);
			return row.GetCell(Column - 1) ?? row.CreateCell(Column - 1);
		}

		public bool HasFormula
		{
			get
			{
				ICell cell = FindCell();
				return cell != null && cell.CellType == CellType.Formula;
			}
		}

		/// <summary>
		/// The value as text, "" for an empty cell, "=..." for a formula.
		/// </summary>
		public string Value
		{
			get
			{
				ICell cell = FindCell();
				return cell == null ? "" : NpoiCells.ValueText(cell);
			}
		}

		/// <summary>
		/// Stores a number, or text for other values.
		/// </summary>
		public object Value2
		{
			set
			{
				if (value is double || value is int || value is float)
					MakeCell().SetCellValue(Convert.ToDouble(value, CultureInfo.InvariantCulture));
				else
					MakeCell().SetCellValue(Convert.ToString(value, CultureInfo.InvariantCulture));
			}
		}

		/// <summary>
		/// Stores text.
		/// </summary>
		public string Text
		{
			set { MakeCell().SetCellValue(value); }
		}

		/// <summary>
		/// Empties the cells of the range; their styles stay.
		/// </summary>
		public void Clear(ExcelClearOptions options)
		{
			for (int r = Row; r < Row + RowCount; r++)
			{
				IRow row = Sheet.GetRow(r - 1);
				for (int c = Column; row != null && c < Column + ColumnCount; c++)
				{
					ICell cell = row.GetCell(c - 1);
					if (cell != null)
						cell.SetBlank();
				}
			}
		}

		public CellStyle Style
		{
			get { return new CellStyle(Worksheet.Workbook, MakeCell()); }
		}

		/// <summary>
		/// Height in points.
		/// </summary>
		public double RowHeight
		{
			get
			{
				IRow row = Sheet.GetRow(Row - 1);
				return row == null ? Sheet.DefaultRowHeightInPoints : row.HeightInPoints;
			}
			set
			{
				for (int r = Row; r < Row + RowCount; r++)
					(Sheet.GetRow(r - 1) ?? Sheet.CreateRow(r - 1)).HeightInPoints = (float)value;
			}
		}

		/// <summary>
		/// Width in characters.
		/// </summary>
		public double ColumnWidth
		{
			get { return Sheet.GetColumnWidth(Column - 1) / 256.0; }
			set
			{
				for (int c = Column; c < Column + ColumnCount; c++)
					Sheet.SetColumnWidth(c - 1, (int)Math.Round(Math.Min(value, 255) * 256));
			}
		}
	}

	/// <summary>
	/// The style of one cell; setting a colour gives the cell a style of its own (shared by the
	/// cells that had the same style and get the same colour).
	/// </summary>
	public class CellStyle
	{
		readonly Workbook m_workbook;
		readonly ICell m_cell;

		internal CellStyle(Workbook workbook, ICell cell)
		{
			m_workbook = workbook;
			m_cell = cell;
		}

		public CellFont Font
		{
			get { return new CellFont(m_workbook, m_cell); }
		}

		/// <summary>
		/// The solid background colour.
		/// </summary>
		public Color Color
		{
			set
			{
				ICellStyle old = m_cell.CellStyle;
				m_cell.CellStyle = m_workbook.DerivedStyle("fill" + old.Index + ":" + value.ToArgb(), () =>
				{
					ICellStyle style = m_workbook.Book.CreateCellStyle();
					style.CloneStyleFrom(old);
					NpoiCells.SetFill(m_workbook.Book, style, value);
					return style;
				});
			}
		}
	}

	public class CellFont
	{
		readonly Workbook m_workbook;
		readonly ICell m_cell;

		internal CellFont(Workbook workbook, ICell cell)
		{
			m_workbook = workbook;
			m_cell = cell;
		}

		public Color Color
		{
			set
			{
				ICellStyle old = m_cell.CellStyle;
				m_cell.CellStyle = m_workbook.DerivedStyle("font" + old.Index + ":" + value.ToArgb(), () =>
				{
					ICellStyle style = m_workbook.Book.CreateCellStyle();
					style.CloneStyleFrom(old);
					IFont font = m_workbook.Book.CreateFont();
					NpoiCells.CopyFont(old.GetFont(m_workbook.Book), font);
					NpoiCells.SetFontColor(m_workbook.Book, font, value);
					style.SetFont(font);
					return style;
				});
			}
		}
	}
}
