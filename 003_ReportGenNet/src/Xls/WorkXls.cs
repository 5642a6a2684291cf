/*
 * Writes template content into one worksheet through a cursor formed by CurrentRow and
 * StartColumn. CopyCells copies a template subrange to the cursor, expands variables in each
 * copied cell through FillCell, and advances the cursor by the rows it keeps. FillCell writes
 * numbers or text, applies colours, and can draw a gauge picture over the cell. The furthest
 * extent of what has been written drives GenerateImage, which renders the sheet so that
 * EmbedWorksheet can place a saved WorkXls in another sheet as an OLE object. One constructor
 * creates a new single-sheet workbook; the other wraps a sheet of an existing workbook.
 * CellPosition holds a search result, with row and column left at 0 when nothing was found.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

using ReportGenNet;
using Spire.Xls;
using Spire.Xls.Core.Spreadsheet.Shapes;
using System.Drawing;
using System.Drawing.Imaging;
using Spire.Xls.Core;

namespace ReportGenNet.Xls
{
	internal class WorkXls : IDisposable
	{
		readonly WorksheetTemplates m_templates;
		readonly ReportData m_data;
		Workbook m_workbook;
		Worksheet m_worksheet;
		int m_currentRow;
		int m_startColumn;
		/// <summary>
		/// The largest row and column written by CopyCells, which give the area GenerateImage
		/// renders.
		/// </summary>
		int m_extentRows, m_extentCols;
		string m_documentPath;

		public WorkXls(WorksheetTemplates templates, ReportData data)
		{
			this.m_templates = templates;
			this.m_workbook = new Workbook();
			this.m_worksheet = m_workbook.Worksheets[0];
			this.m_data = data;

			// Remove the extra worksheets.
			while (this.m_workbook.Worksheets.Count > 1)
				this.m_workbook.Worksheets.Remove(this.m_workbook.Worksheets.Count - 1);
		}

		public WorkXls(WorksheetTemplates templates, ReportData data, Worksheet worksheet)
		{
			this.m_templates = templates;
			this.m_workbook = worksheet.Workbook;
			this.m_worksheet = worksheet;
			this.m_data = data;
		}

		public void Dispose()
		{
			m_workbook.Dispose();
			m_workbook = null;
			m_worksheet.Dispose();
			m_worksheet = null;
		}

		public Worksheet Worksheet {
			get { return m_worksheet; }
		}

		public int StartColumn {
			get { return m_startColumn; }
			set { m_startColumn = value; }
		}

		public int CurrentRow {
			get { return m_currentRow; }
			set { m_currentRow = value; }
		}

		public string DocumentPath {
			get { return m_documentPath; }
		}

		/// <summary>
		/// Template column 1 is never copied; columns 2 to LastCol go to the cursor. With LastCol
		/// 6, for example, 5 columns are written.
		/// </summary>
		public void CopyCells(ReportObject repObj, SubtemplateType type, string level)
		{
			WorksheetTemplate wt = m_templates[repObj.TypeId];
			if (wt == null)
				return;

			SubtemplateRange range = wt.FindRange(type, level);
			if (range == null)
				return;

			int totalRows = range.RowCount;
			if (totalRows <= 0)
				return;

			const int firstCol = 2;
			int totalCols = wt.LastCol - firstCol + 1;

			// Copy cells from template.
			CellRange cells = wt.Worksheet[range.StartRow, firstCol, range.StartRow + totalRows - 1, wt.LastCol];
			// The whole range is pasted at the cursor first. Empty point rows are deleted
			// afterwards, which shifts the rows below them up.
			wt.Worksheet.Copy(cells, m_worksheet, m_currentRow, m_startColumn, true, true);

			// Update cells on IG sheet.
			int rowsWritten = 0;
			for (int row = 0; row < totalRows; row++)
			{
				// A point body row that expands to nothing is deleted again. rowsWritten does not
				// advance, so the next template row fills the same output row.
				if (type == SubtemplateType.Body && level.Equals(SubtemplateLevel.Point))
				{
					if (IsRowEmptyAfterExpansion(repObj, wt, range.StartRow + row))
					{
						m_worksheet.DeleteRow(m_currentRow + rowsWritten);
						continue;
					}
				}

				for (int col = 0; col < totalCols; col++)
					FillCell(m_currentRow + rowsWritten, m_startColumn + col, repObj);

				// Rows are indexed from 0, hence the -1 on both sheets. Template rows beyond the
				// Rows collection keep their default height.
				if (range.StartRow + row <= wt.Worksheet.Rows.Count())
				{
					double rowHeight = wt.Worksheet.Rows[range.StartRow + row - 1].RowHeight;
					m_worksheet.Rows[m_currentRow + rowsWritten - 1].RowHeight = rowHeight;
				}
				rowsWritten++;
			}

			this.m_extentRows = Math.Max(this.m_extentRows, this.m_currentRow + rowsWritten - 1);
			this.m_extentCols = Math.Max(this.m_extentCols, this.m_startColumn + totalCols - 1);
			// The cursor advances only by the rows kept, so deleted empty rows take no space.
			this.m_currentRow += rowsWritten;
		}

		public void SetColumnWidths(WorksheetTemplate wt)
		{
			const int firstCol = 2;
			int totalCols = wt.LastCol - firstCol + 1;

			// Update column widths.
			for (int col = 0; col < totalCols; col++)
				m_worksheet.Columns[this.m_startColumn + col - 1].ColumnWidth = wt.Worksheet.Columns[firstCol + col - 1].ColumnWidth;
		}

		/// <summary>
		/// Expands the template cells, not the output cells, against the object. The row counts as
		/// empty only if every column from 2 to LastCol expands to an empty string; with LastCol
		/// below 2 it is always empty.
		/// </summary>
		private bool IsRowEmptyAfterExpansion(ReportObject repObj, WorksheetTemplate wt, int row)
		{
			AttributeMap.Variable v = new AttributeMap.Variable();
			for (int col = 2; col <= wt.LastCol; col++)
			{
				string cell = wt.Worksheet[row, col].Value;
				repObj.ExpandVariables(ref cell, ref v);
				if (cell.Length != 0)
					return false;
			}

			return true;
		}

		public void FillCell(int row, int column, ReportObject repObj = null)
		{
			// Formula cells are left as they are, so their formulas are not overwritten by
			// expanded text.
			if (m_worksheet[row, column].HasFormula)
				return;

			string text = m_worksheet[row, column].Value;
			AttributeMap.Variable v = new AttributeMap.Variable();
			int varCount = (repObj != null) ? repObj.ExpandVariables(ref text, ref v) : m_data.Attributes.ExpandVariables(ref text, ref v, null);
			// Cells without variables keep their pasted content and get no colour or gauge.
			if (varCount <= 0)
				return;

			bool isValueNumeric = false;
			bool isValueAngularNumber = false;
			double valueParseResult = 0;
			// The result is stored as a number only when it came from exactly one variable with a
			// numeric code and parses in the invariant culture, e.g. "12.5" but not "12,5".
			if (varCount == 1 && ReportData.IsCodeNumeric(v.code))
			{
				isValueNumeric = double.TryParse(text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out valueParseResult);
			}

			if (isValueNumeric)
			{
				// A numeric graph value leaves the cell blank, since the gauge drawn below shows
				// it.
				if (varCount == 1 && !v.graph)
					m_worksheet[row, column].Value2 = valueParseResult;
				else
					m_worksheet[row, column].Clear(ExcelClearOptions.ClearContent);
			}
			else
			{
				m_worksheet[row, column].Text = text;
				// A text value can still drive a gauge if it parses as a sexagesimal angle.
				isValueAngularNumber = ReportData.ParseAngleSexagesimal(text, out valueParseResult);
			}

			// Set the cell color.
			ReportData.CellColor cc = m_data.ChooseColor(v, repObj);
			if (cc.found)
			{
				switch (cc.target)
				{
					case ReportData.ColorTarget.FONT:
						m_worksheet[row, column].Style.Font.Color = cc.color;
						break;
					case ReportData.ColorTarget.BACK:
						// The background of the merged cells is black by default.
						if (!ReportData.EqualsRGB(cc.color, System.Drawing.Color.Black))
							m_worksheet[row, column].Style.Color = cc.color;
						break;
					default:
						Debug.Assert(false);
						break;
				}
			}

			// Generate a gauge if it's a panel meter.
			if (v.graph && graphCodes.Contains(v.code) && (isValueNumeric || isValueAngularNumber))
			{
				// Note that, the size must be copied before creating shapes.
				var cell_size = XlsUtil.GetPixelSizeOfCellRange(m_worksheet[row, column]);
				if (cell_size.Width > 0 && cell_size.Height > 0)
				{
					int width = 150;
					// The gauge is 150 pixels wide and takes the cell's aspect ratio: a 100x40
					// cell gives 150*40/100 = 60 pixels high.
					int height = width * cell_size.Height / cell_size.Width;

					if (ReportData.EqualsRGB(cc.color, System.Drawing.Color.Black))
						cc.color = System.Drawing.Color.FromArgb(0, 255, 0);

					// The default deflection is the value times 10. With a tolerance range, the
					// value is divided by the larger magnitude: t1=-0.5, t2=0.2 and a value of
					// 0.25 give 0.5.
					float deflection = (float) (valueParseResult * 10);
					double t1, t2;
					if (m_data.FindToleranceRange(v, repObj, out t1, out t2))
					{
						double max_tolerance = Math.Max(Math.Abs(t1), Math.Abs(t2));
						deflection = (float) (valueParseResult / max_tolerance);
					}
					var gauge_image = ImageUtil.CreateBitmapForDeflection(width, height, deflection, cc.color);

					var gauge = m_worksheet.Pictures.Add(gauge_image, string.Format("Gauge-{0},{1}", row, column), ImageFormatType.Png);
					gauge.TopRow = row;
					gauge.LeftColumn = column;
					gauge.Width = cell_size.Width;
					gauge.Height = cell_size.Height;
				}
			}
		}

		public CellPosition FindCellInWorksheet(string text)
		{
			// A null search result leaves the CellPosition at row 0 and column 0, so IsDefined is
			// false.
			return new CellPosition(m_worksheet.FindString(text, false, false));
		}

		public static bool IsOutputFormatSupported(string documentPath)
		{
			// Matching is case-insensitive and accepts the same extensions that SaveWorkbook
			// handles.
			string ext = Path.GetExtension(documentPath).ToLower();
			switch (ext)
			{
				case ".xls":
				case ".xlsx":
				case ".ods":
				case ".pdf":
					return true;
			}
			return false;
		}

		public static bool IsFormatOpenOffice(string documentPath)
		{
			string ext = Path.GetExtension(documentPath).ToLower();
			return ext == ".ods";
		}

		public void SaveWorkbook(string documentPath)
		{
			if (this.m_workbook == null)
				throw new InvalidOperationException("Workbook not available.");

			Logger.Log(LogSeverity.Debug, "Saving workbook to file '{0}'", documentPath);

			string ext = Path.GetExtension(documentPath).ToLower();
			switch (ext)
			{
				case ".xls":
					m_workbook.SaveToFile(documentPath, ExcelVersion.Version97to2003);
					break;
				case ".xlsx":
					m_workbook.SaveToFile(documentPath, ExcelVersion.Version2007);
					break;
				case ".ods":
					m_workbook.SaveToFile(documentPath, FileFormat.ODS);
					break;
				case ".pdf":
					m_workbook.SaveToFile(documentPath, FileFormat.PDF);
					break;
				default:
					throw new ReportException("Unsupported output file type.");
			}

			// Set only after a successful save. EmbedWorksheet reads it as the file to embed.
			this.m_documentPath = documentPath;
		}

		private Image m_oleImage;
		private Size m_oleImageSize;

		public Image OleImage {
			get { return m_oleImage; }
		}

		public Size OleImageSize {
			get { return m_oleImageSize; }
		}

		/// <summary>
		/// Renders rows 1 to m_extentRows and columns 1 to m_extentCols with zero margins, so it is
		/// meaningful only after CopyCells has written something. The pixel size of the same range
		/// becomes the OLE object size.
		/// </summary>
		public void GenerateImage()
		{
			var sz = XlsUtil.GetPixelSizeOfCellRange(m_worksheet.Range[1, 1, m_extentRows, m_extentCols]);

			// Suppress inappropriate margins
			m_worksheet.PageSetup.LeftMargin = 0;
			m_worksheet.PageSetup.RightMargin = 0;
			m_worksheet.PageSetup.TopMargin = 0;
			m_worksheet.PageSetup.BottomMargin = 0;

			m_oleImage = m_worksheet.ToImage(1, 1, m_extentRows, m_extentCols);
			m_oleImageSize = sz;
		}

		public void EmbedWorksheet(WorkXls ws)
		{
			ws.GenerateImage();

			var oleObj = this.m_worksheet.OleObjects.Add(ws.DocumentPath, ws.OleImage, OleLinkType.Embed);
			oleObj.DisplayAsIcon = false;
			oleObj.ObjectType = OleObjectType.WorksheetEntire;
			oleObj.Size = ws.OleImageSize;
			// The embedded object is anchored at this sheet's cursor.
			oleObj.Location = m_worksheet.Range[m_currentRow, m_startColumn];

			// currPos is the pixel offset of the cursor row, and rows are consumed until they
			// cover the image height. With 20-pixel rows and a 50-pixel image, the cursor advances
			// 3 rows (20, 40, 60).
			int currPos = 0;
			if (this.m_currentRow > 1) {
				var sz = XlsUtil.GetPixelSizeOfCellRange(m_worksheet.Range[1, 1, this.m_currentRow - 1, 1]);
				currPos = sz.Height;
			}
			int targetPos = currPos + ws.OleImageSize.Height;

			while (currPos < targetPos)
			{
				currPos += m_worksheet.GetRowHeightPixels(this.m_currentRow);
				this.m_currentRow++;
			}
		}

		/// <summary>
		/// Variable codes for which a graph variable draws a gauge in FillCell.
		/// </summary>
		static readonly HashSet<string> graphCodes = new HashSet<string>()
		{
			"1109",
			"1110",
			"1111",
			"1112",
			"1116",
			"1154",
			"1155",
			"1164",
		};
	}

	internal class CellPosition
	{
		public CellRange cell;
		public int row, col;

		public CellPosition(CellRange cr)
		{
			if (cr != null)
			{
				cell = cr;
				row = cr.Row; col = cr.Column;
			}
		}

		/// <summary>
		/// Both coordinates must be positive; Set is used to supply a default when the search found
		/// nothing.
		/// </summary>
		public bool IsDefined { get { return row > 0 && col > 0; } }
		public void Set(int row, int col)
		{
			this.row = row; this.col = col;
		}
	}
}
