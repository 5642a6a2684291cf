/*
 * Builds a spreadsheet report from a template workbook and saves it as .xls, .xlsx, .ods or .pdf.
 * GenerateReport loads the template, takes the first sheet whose name does not start with "$" as
 * the master, and fills its variables and logo. It then emits each report object's group, object
 * and point subtemplates in list order, and finally removes the "$…$" template sheets. In
 * copy-paste mode every subtemplate is written straight into the master sheet, and page breaks are
 * chosen afterwards. Otherwise each group of same-typed objects is built in its own temporary
 * workbook, saved to disk, and embedded in the master as an OLE object. Progress runs from 10
 * through 20 to 90 and then 100.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using ReportGenNet;
using Spire.Xls;
using Spire.Xls.Core.Spreadsheet.Shapes;

using DrawingImage = System.Drawing.Image;
using DrawingBitmap = System.Drawing.Bitmap;

namespace ReportGenNet.Xls
{
	internal class ReportXls : IReportFormatGenerator, IDisposable
	{
		/// <summary>
		/// Shared with every WorkXls, which expands variables from it, and iterated once per report
		/// object.
		/// </summary>
		readonly ReportData m_data;
		Workbook m_workbook;
		WorksheetTemplates m_templates;
		WorkXls m_master, m_work;
		/// <summary>
		/// The previous object emitted. It stays non-null while a group is open, so the group
		/// footer can be written when the type changes or the list ends.
		/// </summary>
		ReportObject m_lastObj;
		CellPosition m_startCodeCell, m_endCodeCell;
		/// <summary>
		/// When true, all CopyCells calls go to m_master; when false, they go to m_work, which is
		/// valid only between StartTemplate and EndTemplate.
		/// </summary>
		bool m_useCopyPaste;
		int xlsCounter = 1;
		/// <summary>
		/// The output path without its extension. EndTemplate builds temporary sub-workbook names
		/// such as "report_sub1.xls" from it, numbered by xlsCounter.
		/// </summary>
		string m_temporaryPathBase;
		/// <summary>
		/// Volatile, so another thread polling ProgressStatus sees the latest value.
		/// </summary>
		volatile int m_progressStatus = 0;

		public ReportXls(ReportData data)
		{
			this.m_data = data;
		}

		public void Dispose()
		{
			if (this.m_workbook != null)
			{
				this.m_workbook.Dispose();
				this.m_workbook = null;
			}

			this.m_templates = null;

			if (this.m_master != null)
			{
				this.m_master.Dispose();
				this.m_master = null;
			}

			if (this.m_work != null)
			{
				this.m_work.Dispose();
				this.m_work = null;
			}
		}

		/// <summary>
		/// Each call loads, builds and saves, and the finally block disposes every workbook even on
		/// failure. After returning, the instance holds no workbook.
		/// </summary>
		public void GenerateReport(string templatePath, string documentPath)
		{
			if (!WorkXls.IsOutputFormatSupported(documentPath))
			{
				throw new ReportException("Unsupported output file type.");
			}

			m_temporaryPathBase = Path.ChangeExtension(documentPath, null);

			try
			{
				LoadTemplate(templatePath);
				SetProgressStatus(10);

				// ODS output always uses copy-paste mode, whatever the template marks.
				bool forceCopyPaste = WorkXls.IsFormatOpenOffice(documentPath);
				CreateReport(forceCopyPaste);

				m_master.SaveWorkbook(documentPath);
				SetProgressStatus(100);
			}
			finally
			{
				Dispose();
			}
		}

		public int ProgressStatus {
			get { return m_progressStatus; }
		}

		private void SetProgressStatus(int progress)
		{
			m_progressStatus = progress;
		}

		private void LoadTemplate(string templatePath)
		{
			Logger.Log(LogSeverity.Debug, "Loading report template '{0}'", templatePath);

			m_workbook = new Workbook();
			m_workbook.LoadFromFile(templatePath);

			Worksheet mws = null;
			// Worksheets are scanned in order, so the master is the first sheet not prefixed with
			// "$".
			foreach (Worksheet ws in m_workbook.Worksheets)
			{
				if (!ws.Name.StartsWith("$"))
				{
					mws = ws;
					break;
				}
			}
			if (mws == null)
			{
				throw new ReportException("Master worksheet not found.");
			}

			m_templates = new WorksheetTemplates(m_workbook);
			m_master = new WorkXls(m_templates, m_data, mws);
		}

		private void CreateReport(bool forceCopyPaste)
		{
			List<int> pageBreaks = new List<int>();

			// A missing start marker makes the output start at row 1, column 1.
			m_startCodeCell = m_master.FindCellInWorksheet("$1221$");
			if (!m_startCodeCell.IsDefined)
			{
				m_startCodeCell.Set(1, 1);
			}

			// Without its own end marker, the position of the "$1227$" marker is used; failing
			// that, row 65000 in column 1.
			m_endCodeCell = m_master.FindCellInWorksheet("$1222$");
			if (!m_endCodeCell.IsDefined)
			{
				var cell = m_master.FindCellInWorksheet("$1227$");
				if (cell.IsDefined)
				{
					m_endCodeCell.Set(cell.row, cell.col);
				}
				else
				{
					m_endCodeCell.Set(65000, 1);
				}
			}

			m_useCopyPaste = forceCopyPaste || m_master.FindCellInWorksheet("$1228$").IsDefined;

			m_master.CurrentRow = m_startCodeCell.row;
			m_master.StartColumn = m_startCodeCell.col;

			FillOutMainSheet();
			SetProgressStatus(20);

			for (int i = 0; i < m_data.ReportObjects.Count; i++)
			{
				ReportObject repObj = m_data.ReportObjects[i];
				FillOutReportForObject(repObj, pageBreaks);
				// Integer arithmetic, so with 4 objects progress goes 37, 55, 72, 90. With no
				// objects, the loop body never runs and nothing is divided by zero.
				SetProgressStatus(20 + 70 * (i + 1) / m_data.ReportObjects.Count);
			}

			// Closes the last open group, which the loop leaves open because footers are written
			// only on a type change.
			if (m_lastObj != null)
			{
				CopyCells(m_lastObj, SubtemplateType.Footer, SubtemplateLevel.Group);
				EndTemplate();
				m_lastObj = null;
			}

			int rowCount = m_master.CurrentRow;
			if (m_useCopyPaste)
				InsertPageBreaks(pageBreaks, rowCount);

			RemoveExtraWorksheets();
		}

		private void FillOutMainSheet()
		{
			Logger.Log(LogSeverity.Info, "Filling out main worksheet...");

			Worksheet ws = m_master.Worksheet;
			// Visits every cell of the sheet's used range and expands report-level variables,
			// since no ReportObject is passed to FillCell.
			CellRange cr = ws.Range;

			int row = cr.Row;
			int column = cr.Column;
			for (int i = 0; i < cr.RowCount; i++)
			{
				for (int j = 0; j < cr.ColumnCount; j++)
				{
					m_master.FillCell(row + i, column + j);
				}
			}

			// Locate and replace the logo image.
			if (m_data.ImagePath != null)
			{
				if (!File.Exists(m_data.ImagePath))
				{
					throw new ReportException(string.Format("Image file not found: '{0}'", m_data.ImagePath));
				}

				ExcelPicture logo = null;
				int logoIndex = -1;
				for (int i = 0; i < ws.Pictures.Count; i++)
				{
					ExcelPicture p = ws.Pictures[i];
					// The tallest existing picture is taken as the logo placeholder.
					if (logo == null || p.Height > logo.Height)
					{
						logo = p;
						logoIndex = i;
					}
				}

				if (logo != null)
				{
					// So tricky!
					DrawingImage image;
					using (DrawingBitmap bm = new DrawingBitmap(m_data.ImagePath))
					{
						// Copying into a second Bitmap gives an image that does not depend on the
						// file-backed bitmap, which is disposed at the end of the using block.
						image = new DrawingBitmap(bm);
					}

					ExcelPicture newImage = ws.Pictures.Add(image, m_data.ImagePath, ImageFormatType.Unknown);

					newImage.LeftColumn = logo.LeftColumn;
					newImage.LeftColumnOffset = logo.LeftColumnOffset;
					newImage.TopRow = logo.TopRow;
					newImage.TopRowOffset = logo.TopRowOffset;

					// Fits the new picture inside the placeholder's box while keeping its aspect
					// ratio. With a 200x100 box, a 400x100 image (ratio 4) becomes 200x50; a
					// 100x200 image (ratio 0.5) would be 400 high, so it becomes 50x100.
					double widthHeightRatio = (double) newImage.Width / newImage.Height;

					double newWidth = logo.Width;
					double newHeight = logo.Width / widthHeightRatio;
					if (newHeight > logo.Height)
					{
						newHeight = logo.Height;
						newWidth = logo.Height * widthHeightRatio;
					}
					newImage.Width = (int) newWidth;
					newImage.Height = (int) newHeight;

					ws.RemovePicture(logo);
				}
			}
		}

		private void FillOutReportForObject(ReportObject repObj, List<int> pageBreaks)
		{
			Logger.Log(LogSeverity.Debug, "Filling out report for object type {0} (serial id: {1})...", repObj.TypeId, repObj.Serial);

			WorksheetTemplate wt = m_templates[repObj.TypeId];
			if (wt == null)
			{
				Logger.Log(LogSeverity.Warning, "Worksheet not found for object type {0}", repObj.TypeId);
				return;
			}

			// For footer of last object
			if (m_lastObj != null && !m_lastObj.TypeId.Equals(repObj.TypeId))
			{
				CopyCells(m_lastObj, SubtemplateType.Footer, SubtemplateLevel.Group);

				EndTemplate();
				m_lastObj = null;
			}

			// For header of this object
			bool outputHeader = false;
			if (m_lastObj == null)
			{
				// Each object adds its starting row as a candidate page break. For a new group,
				// that row is before the group header.
				pageBreaks.Add(m_master.CurrentRow);
				outputHeader = true;

				StartTemplate(repObj);
				CopyCells(repObj, SubtemplateType.Header, SubtemplateLevel.Group);
			}

			if (!outputHeader)
				pageBreaks.Add(m_master.CurrentRow);

			// For body of this object
			CopyCells(repObj, SubtemplateType.Header, SubtemplateLevel.Object);
			CopyCells(repObj, SubtemplateType.Body, SubtemplateLevel.Point);
			CopyCells(repObj, SubtemplateType.Footer, SubtemplateLevel.Object);

			m_lastObj = repObj;
		}

		/// <summary>
		/// In non-copy-paste mode, opens a fresh single-sheet workbook for the group, with the
		/// cursor at 1,1 and column widths taken from the type's template.
		/// </summary>
		private void StartTemplate(ReportObject repObj)
		{
			// Create a new workbook for the current object
			if (!m_useCopyPaste)
			{
				m_work = new WorkXls(m_templates, m_data);
				m_work.StartColumn = 1;
				m_work.CurrentRow = 1;

				WorksheetTemplate wt = m_templates[repObj.TypeId];
				if (wt != null)
					m_work.SetColumnWidths(wt);
			}
		}

		private void EndTemplate()
		{
			if (!m_useCopyPaste)
			{
				// Copy cells to the master workbook
				string pathName = string.Format("{0}_sub{1}.xls", m_temporaryPathBase, xlsCounter++);
				m_work.SaveWorkbook(pathName);

				m_master.EmbedWorksheet(m_work);

				m_work.Dispose();
				m_work = null;

				File.Delete(pathName);
			}
		}

		private void CopyCells(ReportObject repObj, SubtemplateType type, string level)
		{
			if (m_useCopyPaste)
			{
				m_master.CopyCells(repObj, type, level);
			}
			else
			{
				m_work.CopyCells(repObj, type, level);
			}
		}

		/// <summary>
		/// Margins are multiplied by 72 to convert inches to points, then subtracted from the paper
		/// height to give the printable height.
		/// </summary>
		private void InsertPageBreaks(List<int> pageBreaks, int rowCount)
		{
			double paperHeight = m_master.Worksheet.PageSetup.PageHeight;
			double topMargin = m_master.Worksheet.PageSetup.TopMargin * 72;
			double bottomMargin = m_master.Worksheet.PageSetup.BottomMargin * 72;
			double headerMargin = m_master.Worksheet.PageSetup.HeaderMarginInch * 72;
			double footerMargin = m_master.Worksheet.PageSetup.FooterMarginInch * 72;
			double pageHeight = paperHeight - (topMargin + bottomMargin + headerMargin + footerMargin);

			int lastPageBreakRow = 0;
			double currentPageHeight = 0;

			// Add the row page breaks
			int r = 0;
			// Row heights accumulate until a row would overflow the page. The break then goes at
			// the latest candidate row that lies after the previous break and no later than r+1.
			// The page height is recomputed from that row to r. When no candidate qualifies, no
			// break is added and the height is not reset.
			while (r < rowCount)
			{
				double height = m_master.Worksheet.Rows[r].RowHeight;

				if ((currentPageHeight + height) <= pageHeight)
				{
					currentPageHeight += height;
				}
				else
				{
					int preferredBreakRow = 0;
					// Example: with candidates [1, 12, 30], an overflow at r=35 and the previous
					// break at 12, the loop picks 30.
					for (int j = pageBreaks.Count - 1; j >= 0; j--)
					{
						if (pageBreaks[j] > lastPageBreakRow && pageBreaks[j] <= r + 1)
						{
							preferredBreakRow = pageBreaks[j];
							break;
						}
					}

					if (preferredBreakRow > 0)
					{
						try
						{
							m_master.Worksheet.HPageBreaks.Add(m_master.Worksheet[preferredBreakRow, 1]);
							lastPageBreakRow = preferredBreakRow;
							currentPageHeight = 0;
							for (int k = preferredBreakRow - 1; k <= r; k++)
								currentPageHeight += m_master.Worksheet.Rows[k].RowHeight;
						}
						catch (Exception)
						{
							// Failures to add a page break are ignored.
						}
					}
				}

				++r;
			}
		}

		private void RemoveExtraWorksheets()
		{
			int i = 0;
			while (i < m_workbook.Worksheets.Count)
			{
				string name = m_workbook.Worksheets[i].Name;
				// The index advances only when nothing is removed, because removing a sheet shifts
				// the later ones down to index i.
				if (name.StartsWith("$") && name.EndsWith("$"))
					m_workbook.Worksheets.Remove(i);
				else
					++i;
			}
		}
	}

	/// <summary>
	/// Level keys passed through CopyCells to WorksheetTemplate.FindRange. Body at Point level also
	/// turns on the removal of empty rows in WorkXls.CopyCells.
	/// </summary>
	internal static class SubtemplateLevel
	{
		public static readonly string Group = "1231";
		public static readonly string Object = "1232";
		public static readonly string Point = "1233";
	}
}
