// Stand-in for the commercial Spire.Xls library (CellRange and its style): only the members that
// ReportGenNet calls, doing the work through NPOI.
using System;
using System.Drawing;
using System.Globalization;
using NPOI.SS.UserModel;

namespace Spire.Xls
{
	/// <summary>
	/// A block of cells, 1-based; values, styles, heights and widths are those of its first cell.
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
		/// Stores a number.
		/// </summary>
		public object Value2
		{
			set { MakeCell().SetCellValue(Convert.ToDouble(value, CultureInfo.InvariantCulture)); }
		}

		/// <summary>
		/// Stores text.
		/// </summary>
		public string Text
		{
			set { MakeCell().SetCellValue(value); }
		}

		/// <summary>
		/// Empties the cell; its style stays.
		/// </summary>
		public void Clear(ExcelClearOptions options)
		{
			ICell cell = FindCell();
			if (cell != null)
				cell.SetBlank();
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
			set { (Sheet.GetRow(Row - 1) ?? Sheet.CreateRow(Row - 1)).HeightInPoints = (float)value; }
		}

		/// <summary>
		/// Width in characters.
		/// </summary>
		public double ColumnWidth
		{
			get { return Sheet.GetColumnWidth(Column - 1) / 256.0; }
			set { Sheet.SetColumnWidth(Column - 1, (int)Math.Round(Math.Min(value, 255) * 256)); }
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
			set { m_workbook.Restyle(m_cell, "fill" + value.ToArgb(), style => NpoiCells.SetFill(m_workbook.Book, style, value)); }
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
				m_workbook.Restyle(m_cell, "font" + value.ToArgb(), style =>
				{
					IFont font = m_workbook.Book.CreateFont();
					NpoiCells.CopyFont(style.GetFont(m_workbook.Book), font);
					NpoiCells.SetFontColor(m_workbook.Book, font, value);
					style.SetFont(font);
				});
			}
		}
	}
}
