// Stand-in for the commercial Spire.Xls library (Worksheet and its collections): only the members
// that ReportGenNet calls, doing the work through NPOI. ToImage draws the cells' texts and grid
// with System.Drawing; an OLE object is that image placed as a picture (real OLE embedding is
// Excel's).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;
using Spire.Xls.Core;
using Spire.Xls.Core.Spreadsheet.Shapes;

namespace Spire.Xls
{
	/// <summary>
	/// One sheet; rows and columns are 1-based, as in Excel.
	/// </summary>
	public class Worksheet : IDisposable
	{
		internal Worksheet(Workbook workbook, ISheet sheet)
		{
			Workbook = workbook;
			Sheet = sheet;
		}

		internal ISheet Sheet { get; private set; }

		public Workbook Workbook { get; private set; }

		public string Name
		{
			get { return Sheet.SheetName; }
		}

		/// <summary>
		/// The used area: from the first to the last row and column that hold cells.
		/// </summary>
		public CellRange Range
		{
			get
			{
				if (Sheet.PhysicalNumberOfRows == 0)
					return this[1, 1];
				int firstCol = int.MaxValue, lastCol = 0;
				foreach (IRow row in Sheet)
				{
					if (row.LastCellNum <= 0)
						continue;
					firstCol = Math.Min(firstCol, row.FirstCellNum);
					lastCol = Math.Max(lastCol, row.LastCellNum);
				}
				if (lastCol == 0)
					firstCol = lastCol = 1;
				return this[Sheet.FirstRowNum + 1, firstCol + 1, Sheet.LastRowNum + 1, lastCol];
			}
		}

		public CellRange this[int row, int column]
		{
			get { return new CellRange(this, row, column, row, column); }
		}

		public CellRange this[int row, int column, int lastRow, int lastColumn]
		{
			get { return new CellRange(this, row, column, lastRow, lastColumn); }
		}

		public PicturesCollection Pictures
		{
			get { return new PicturesCollection(this); }
		}

		public void RemovePicture(ExcelPicture picture)
		{
			var hssf = picture.Picture as HSSFPicture;
			if (hssf != null)
				((HSSFPatriarch)Sheet.DrawingPatriarch).RemoveShape(hssf);
			else
				((XSSFDrawing)Sheet.DrawingPatriarch).GetCTDrawing().CellAnchors.Remove(((XSSFPicture)picture.Picture).cellanchor);
		}

		public PageSetup PageSetup
		{
			get { return new PageSetup(Sheet); }
		}

		/// <summary>
		/// Rows[0] is row 1; Count() runs to the last row that exists.
		/// </summary>
		public RangeList Rows
		{
			get { return new RangeList(Sheet.PhysicalNumberOfRows == 0 ? 0 : Sheet.LastRowNum + 1, i => this[i + 1, 1]); }
		}

		/// <summary>
		/// Columns[0] is column A; Count() runs to the last column that holds a cell.
		/// </summary>
		public RangeList Columns
		{
			get
			{
				int count = 0;
				foreach (IRow row in Sheet)
					count = Math.Max(count, row.LastCellNum);
				return new RangeList(count, i => this[1, i + 1]);
			}
		}

		public HPageBreaksCollection HPageBreaks
		{
			get { return new HPageBreaksCollection(Sheet); }
		}

		public OleObjectsCollection OleObjects
		{
			get { return new OleObjectsCollection(this); }
		}

		/// <summary>
		/// Copies the cells of a range of this sheet, with their values, styles and merged areas, to
		/// another sheet (also of another workbook) at row and column. Formulas are copied as written.
		/// </summary>
		public void Copy(CellRange source, Worksheet destination, int row, int column, bool copyStyle, bool updateReference)
		{
			for (int r = 0; r < source.RowCount; r++)
			{
				IRow srcRow = Sheet.GetRow(source.Row - 1 + r);
				IRow dstRow = destination.Sheet.GetRow(row - 1 + r) ?? destination.Sheet.CreateRow(row - 1 + r);
				for (int c = 0; c < source.ColumnCount; c++)
				{
					ICell src = srcRow == null ? null : srcRow.GetCell(source.Column - 1 + c);
					ICell dst = dstRow.GetCell(column - 1 + c);
					if (src == null)
					{
						if (dst != null)
							dstRow.RemoveCell(dst);
						continue;
					}
					dst = dst ?? dstRow.CreateCell(column - 1 + c);
					NpoiCells.CopyValue(src, dst);
					if (copyStyle)
						dst.CellStyle = destination.Workbook.ImportStyle(Workbook.Book, src.CellStyle);
				}
			}
			foreach (CellRangeAddress merged in Sheet.MergedRegions)
			{
				if (merged.FirstRow >= source.Row - 1 && merged.LastRow < source.Row - 1 + source.RowCount
					&& merged.FirstColumn >= source.Column - 1 && merged.LastColumn < source.Column - 1 + source.ColumnCount)
				{
					int dr = row - source.Row, dc = column - source.Column;
					destination.Sheet.AddMergedRegion(new CellRangeAddress(merged.FirstRow + dr, merged.LastRow + dr, merged.FirstColumn + dc, merged.LastColumn + dc));
				}
			}
		}

		/// <summary>
		/// Removes a row; the rows below move up by one.
		/// </summary>
		public void DeleteRow(int row)
		{
			IRow existing = Sheet.GetRow(row - 1);
			if (existing != null)
				Sheet.RemoveRow(existing);
			if (row - 1 < Sheet.LastRowNum)
				Sheet.ShiftRows(row, Sheet.LastRowNum, -1);
		}

		/// <summary>
		/// The first cell, row by row, whose value holds the text, formula cells left out (the
		/// library asks for neither formulas nor exact matches). Null when there is none.
		/// </summary>
		public CellRange FindString(string text, bool includeFormulas, bool exactMatch)
		{
			foreach (IRow row in Sheet)
			{
				foreach (ICell cell in row.Cells)
				{
					if (cell.CellType != CellType.Formula && NpoiCells.ValueText(cell).Contains(text))
						return this[cell.RowIndex + 1, cell.ColumnIndex + 1];
				}
			}
			return null;
		}

		public int GetRowHeightPixels(int row)
		{
			return NpoiCells.RowPixels(Sheet, row - 1);
		}

		public int GetColumnWidthPixels(int column)
		{
			return NpoiCells.ColumnPixels(Sheet, column - 1);
		}

		/// <summary>
		/// A picture of the range: each cell's shown text in its font, and the grid.
		/// </summary>
		public Image ToImage(int firstRow, int firstColumn, int lastRow, int lastColumn)
		{
			int[] widths = Enumerable.Range(firstColumn, lastColumn - firstColumn + 1).Select(GetColumnWidthPixels).ToArray();
			int[] heights = Enumerable.Range(firstRow, lastRow - firstRow + 1).Select(GetRowHeightPixels).ToArray();
			var bitmap = new Bitmap(Math.Max(1, widths.Sum() + 1), Math.Max(1, heights.Sum() + 1));
			var formatter = new DataFormatter();
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.Clear(Color.White);
				int y = 0;
				for (int r = 0; r < heights.Length; y += heights[r++])
				{
					int x = 0;
					for (int c = 0; c < widths.Length; x += widths[c++])
					{
						var rect = new Rectangle(x, y, widths[c], heights[r]);
						g.DrawRectangle(Pens.LightGray, rect);
						IRow row = Sheet.GetRow(firstRow - 1 + r);
						ICell cell = row == null ? null : row.GetCell(firstColumn - 1 + c);
						if (cell == null)
							continue;
						IFont f = cell.CellStyle.GetFont(Workbook.Book);
						var style = (f.IsBold ? FontStyle.Bold : FontStyle.Regular) | (f.IsItalic ? FontStyle.Italic : FontStyle.Regular);
						using (var font = new Font(System.Drawing.FontFamily.GenericSansSerif, (float)Math.Max(1, f.FontHeightInPoints), style))
							g.DrawString(formatter.FormatCellValue(cell), font, Brushes.Black, rect);
					}
				}
			}
			return bitmap;
		}

		public void Dispose()
		{
		}
	}

	/// <summary>
	/// Ranges made on demand; enumerating gives the first Count of them.
	/// </summary>
	public class RangeList : IEnumerable<CellRange>
	{
		readonly int m_count;
		readonly Func<int, CellRange> m_make;

		internal RangeList(int count, Func<int, CellRange> make)
		{
			m_count = count;
			m_make = make;
		}

		public CellRange this[int index]
		{
			get { return m_make(index); }
		}

		public IEnumerator<CellRange> GetEnumerator()
		{
			return Enumerable.Range(0, m_count).Select(m_make).GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
	}

	/// <summary>
	/// Paper height in points, margins in inches.
	/// </summary>
	public class PageSetup
	{
		// Paper sizes in points (width, height) by Excel's paper number: Letter, Legal, A3, A4, A5.
		static readonly Dictionary<short, double[]> papers = new Dictionary<short, double[]>
		{
			{ 1, new[] { 612.0, 792.0 } }, { 5, new[] { 612.0, 1008.0 } }, { 8, new[] { 841.9, 1190.6 } },
			{ 9, new[] { 595.3, 841.9 } }, { 11, new[] { 419.5, 595.3 } },
		};
		readonly ISheet m_sheet;

		internal PageSetup(ISheet sheet)
		{
			m_sheet = sheet;
		}

		public double PageHeight
		{
			get
			{
				double[] size;
				if (!papers.TryGetValue(m_sheet.PrintSetup.PaperSize, out size))
					size = papers[9];
				return m_sheet.PrintSetup.Landscape ? size[0] : size[1];
			}
		}

		public double TopMargin
		{
			get { return m_sheet.GetMargin(MarginType.TopMargin); }
			set { m_sheet.SetMargin(MarginType.TopMargin, value); }
		}

		public double BottomMargin
		{
			get { return m_sheet.GetMargin(MarginType.BottomMargin); }
			set { m_sheet.SetMargin(MarginType.BottomMargin, value); }
		}

		public double LeftMargin
		{
			set { m_sheet.SetMargin(MarginType.LeftMargin, value); }
		}

		public double RightMargin
		{
			set { m_sheet.SetMargin(MarginType.RightMargin, value); }
		}

		public double HeaderMarginInch
		{
			get { return m_sheet.GetMargin(MarginType.HeaderMargin); }
		}

		public double FooterMarginInch
		{
			get { return m_sheet.GetMargin(MarginType.FooterMargin); }
		}
	}

	public class HPageBreaksCollection
	{
		readonly ISheet m_sheet;

		internal HPageBreaksCollection(ISheet sheet)
		{
			m_sheet = sheet;
		}

		/// <summary>
		/// A page break above the range's first row.
		/// </summary>
		public void Add(CellRange range)
		{
			if (range.Row > 1)
				m_sheet.SetRowBreak(range.Row - 2);
		}
	}

	public class PicturesCollection
	{
		readonly Worksheet m_worksheet;
		readonly List<IPicture> m_pictures;

		internal PicturesCollection(Worksheet worksheet)
		{
			m_worksheet = worksheet;
			IDrawing drawing = worksheet.Sheet.DrawingPatriarch;
			if (drawing is HSSFPatriarch)
				m_pictures = ((HSSFPatriarch)drawing).Children.OfType<IPicture>().ToList();
			else if (drawing is XSSFDrawing)
				m_pictures = ((XSSFDrawing)drawing).GetShapes().OfType<IPicture>().ToList();
			else
				m_pictures = new List<IPicture>();
		}

		public int Count
		{
			get { return m_pictures.Count; }
		}

		public ExcelPicture this[int index]
		{
			get { return new ExcelPicture(m_worksheet, m_pictures[index]); }
		}

		/// <summary>
		/// Adds the image as PNG at A1, in its own size in pixels; NPOI keeps no picture name.
		/// </summary>
		public ExcelPicture Add(Image image, string name, ImageFormatType format)
		{
			using (var stream = new MemoryStream())
			{
				image.Save(stream, ImageFormat.Png);
				var picture = Add(stream.ToArray(), PictureType.PNG);
				picture.Width = image.Width;
				picture.Height = image.Height;
				return picture;
			}
		}

		internal ExcelPicture Add(byte[] data, PictureType type)
		{
			IWorkbook book = m_worksheet.Workbook.Book;
			int index = book.AddPicture(data, type);
			IDrawing drawing = m_worksheet.Sheet.DrawingPatriarch ?? m_worksheet.Sheet.CreateDrawingPatriarch();
			IClientAnchor anchor = book.GetCreationHelper().CreateClientAnchor();
			anchor.Col2 = 1;
			anchor.Row2 = 1;
			return new ExcelPicture(m_worksheet, drawing.CreatePicture(anchor, index));
		}
	}

	public class OleObjectsCollection
	{
		readonly Worksheet m_worksheet;

		internal OleObjectsCollection(Worksheet worksheet)
		{
			m_worksheet = worksheet;
		}

		/// <summary>
		/// Places the image as a picture that stands for the object; the file itself is not embedded.
		/// </summary>
		public IOleObject Add(string fileName, Image image, OleLinkType linkType)
		{
			return new OleObject(m_worksheet.Pictures.Add(image, fileName, ImageFormatType.Png));
		}
	}

	/// <summary>
	/// The picture standing for an OLE object: Size and Location size and move it; it shows as
	/// that picture whatever DisplayAsIcon and ObjectType say.
	/// </summary>
	class OleObject : IOleObject
	{
		readonly ExcelPicture m_picture;

		internal OleObject(ExcelPicture picture)
		{
			m_picture = picture;
		}

		public bool DisplayAsIcon
		{
			set { }
		}

		public OleObjectType ObjectType
		{
			set { }
		}

		public Size Size
		{
			set
			{
				m_picture.Width = value.Width;
				m_picture.Height = value.Height;
			}
		}

		public CellRange Location
		{
			set
			{
				m_picture.TopRow = value.Row;
				m_picture.LeftColumn = value.Column;
			}
		}
	}
}
