// Stand-in for the commercial Spire.Xls library (Workbook and its enums): only the members that
// ReportGenNet calls, doing the work through NPOI. NPOI writes .xls and .xlsx only; saving as
// .ods or .pdf writes the workbook as NPOI holds it and has LibreOffice convert it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Spire.Xls
{
	public enum ExcelVersion { Version97to2003, Version2007 }

	public enum FileFormat { ODS, PDF }

	public enum ImageFormatType { Unknown, Png }

	public enum ExcelClearOptions { ClearContent }

	public enum OleLinkType { Embed }

	public enum OleObjectType { WorksheetEntire }

	/// <summary>
	/// A workbook held by NPOI: a new one is an .xls workbook with one empty sheet.
	/// </summary>
	public class Workbook : IDisposable
	{
		readonly WorksheetsCollection m_worksheets;
		readonly Dictionary<string, ICellStyle> m_styles = new Dictionary<string, ICellStyle>();

		public Workbook() : this(new HSSFWorkbook())
		{
			m_worksheets.Add("Sheet1");
		}

		internal Workbook(IWorkbook book)
		{
			Book = book;
			m_worksheets = new WorksheetsCollection(this);
		}

		internal IWorkbook Book { get; private set; }

		public WorksheetsCollection Worksheets
		{
			get { return m_worksheets; }
		}

		public void LoadFromFile(string path)
		{
			using (var stream = new MemoryStream(File.ReadAllBytes(path)))
				Book = WorkbookFactory.Create(stream);
			m_styles.Clear();
			m_worksheets.Reload();
		}

		public void SaveToFile(string path, ExcelVersion version)
		{
			bool xlsx = version == ExcelVersion.Version2007;
			IWorkbook book = (Book is XSSFWorkbook) == xlsx ? Book : ConvertTo(xlsx);
			using (var stream = new FileStream(path, FileMode.Create, FileAccess.Write))
				book.Write(stream);
		}

		public void SaveToFile(string path, FileFormat format)
		{
			File.WriteAllBytes(path, Soffice.Convert(Book is XSSFWorkbook ? "xlsx" : "xls", stream => Book.Write(stream), format.ToString().ToLower()));
		}

		public void Dispose()
		{
			Book = null;
			m_styles.Clear();
		}

		/// <summary>
		/// The style of this workbook that looks like a style of another workbook (or the same
		/// style, when it is this workbook's).
		/// </summary>
		internal ICellStyle ImportStyle(IWorkbook sourceBook, ICellStyle source)
		{
			if (sourceBook == Book)
				return source;
			return DerivedStyle("import" + RuntimeHelpers.GetHashCode(sourceBook) + ":" + source.Index, () =>
			{
				ICellStyle style = Book.CreateCellStyle();
				if ((sourceBook is XSSFWorkbook) == (Book is XSSFWorkbook))
					style.CloneStyleFrom(source);
				else
					NpoiCells.CopyStyleAcross(sourceBook, source, Book, style);
				return style;
			});
		}

		/// <summary>
		/// Styles made from others are made once and shared, as .xls holds at most 4000 styles.
		/// </summary>
		internal ICellStyle DerivedStyle(string key, Func<ICellStyle> create)
		{
			ICellStyle style;
			if (!m_styles.TryGetValue(key, out style))
				m_styles[key] = style = create();
			return style;
		}

		/// <summary>
		/// Gives the cell a copy of its style with one change; the key names the change.
		/// </summary>
		internal void Restyle(ICell cell, string key, Action<ICellStyle> change)
		{
			ICellStyle old = cell.CellStyle;
			cell.CellStyle = DerivedStyle(key + ":" + old.Index, () =>
			{
				ICellStyle style = Book.CreateCellStyle();
				style.CloneStyleFrom(old);
				change(style);
				return style;
			});
		}

		/// <summary>
		/// A copy of the workbook in the other file kind: cells, styles, sizes, pictures, breaks and margins.
		/// </summary>
		IWorkbook ConvertTo(bool xlsx)
		{
			var target = new Workbook(xlsx ? (IWorkbook)new XSSFWorkbook() : new HSSFWorkbook());
			foreach (Worksheet ws in m_worksheets)
			{
				Worksheet dest = target.m_worksheets.Add(ws.Name);
				CellRange used = ws.Range;
				ws.Copy(used, dest, used.Row, used.Column, true, false);
				for (int col = 0; col < ws.Columns.Count(); col++)
					dest.Columns[col].ColumnWidth = ws.Columns[col].ColumnWidth;
				for (int row = 0; row < ws.Rows.Count(); row++)
					dest.Rows[row].RowHeight = ws.Rows[row].RowHeight;
				for (int i = 0; i < ws.Pictures.Count; i++)
				{
					var pic = ws.Pictures[i];
					var copy = dest.Pictures.Add(pic.Picture.PictureData.Data, pic.Picture.PictureData.PictureType);
					copy.TopRow = pic.TopRow;
					copy.LeftColumn = pic.LeftColumn;
					copy.Width = pic.Width;
					copy.Height = pic.Height;
				}
				foreach (int row in ws.Sheet.RowBreaks)
					dest.Sheet.SetRowBreak(row);
				foreach (MarginType margin in Enum.GetValues(typeof(MarginType)))
					dest.Sheet.SetMargin(margin, ws.Sheet.GetMargin(margin));
				dest.Sheet.PrintSetup.PaperSize = ws.Sheet.PrintSetup.PaperSize;
				dest.Sheet.PrintSetup.Landscape = ws.Sheet.PrintSetup.Landscape;
			}
			return target.Book;
		}
	}

	public class WorksheetsCollection : IEnumerable<Worksheet>
	{
		readonly Workbook m_workbook;
		readonly List<Worksheet> m_sheets = new List<Worksheet>();

		internal WorksheetsCollection(Workbook workbook)
		{
			m_workbook = workbook;
			Reload();
		}

		public int Count
		{
			get { return m_sheets.Count; }
		}

		public Worksheet this[int index]
		{
			get { return m_sheets[index]; }
		}

		public void Remove(int index)
		{
			m_workbook.Book.RemoveSheetAt(index);
			m_sheets.RemoveAt(index);
		}

		internal Worksheet Add(string name)
		{
			var ws = new Worksheet(m_workbook, m_workbook.Book.CreateSheet(name));
			m_sheets.Add(ws);
			return ws;
		}

		internal void Reload()
		{
			m_sheets.Clear();
			for (int i = 0; i < m_workbook.Book.NumberOfSheets; i++)
				m_sheets.Add(new Worksheet(m_workbook, m_workbook.Book.GetSheetAt(i)));
		}

		public IEnumerator<Worksheet> GetEnumerator()
		{
			return m_sheets.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}
	}
}
