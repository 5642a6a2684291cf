/*
 * Runs ReportGenerator end to end on files that Workspace builds in a fresh temporary folder, then
 * opens the output with NPOI, SharpZipLib or System.Drawing and checks its cells, pictures, page
 * breaks and paragraphs. Each test loads data with LoadDataFromFile or AddVariable and then calls
 * GenerateReport. Passing null for both paths takes the template and the output from the first two
 * lines of the data file. The DOCX tests leave those two lines empty and pass the paths instead.
 * The folder and the generator are disposed by using blocks.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using ICSharpCode.SharpZipLib.Zip;
using NPOI.HSSF.UserModel;
using NPOI.OpenXmlFormats.Wordprocessing;
using NPOI.SS.UserModel;
using NPOI.XWPF.UserModel;
using Xunit;

namespace ReportGenNet.Tests
{
	public class ReportGeneratorTests
	{
		/// <summary>
		/// Reads the whole file into memory first, so the workbook holds no handle on a file that
		/// the workspace deletes later.
		/// </summary>
		static HSSFWorkbook Read(string path)
		{
			return new HSSFWorkbook(new MemoryStream(File.ReadAllBytes(path)));
		}

		/// <summary>
		/// Tests tell the pictures apart by the column their anchor starts in (Col1): the logo sits
		/// in E and the gauge in B.
		/// </summary>
		static HSSFPicture[] Pictures(ISheet sheet)
		{
			return ((HSSFPatriarch)sheet.DrawingPatriarch).Children.OfType<HSSFPicture>().ToArray();
		}

		[Fact]
		public void CopyPasteTemplateIsFilledFromTheDataFile()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				ws.XlsTemplate(copyPaste: true);
				// The output name .xls picks the XLS writer. The data gives ACME as customer, a
				// tolerance header record and two points: 0.05 in red with its gauge, and -0.02
				// with no colour.
				generator.LoadDataFromFile(ws.DataFile("template.xls", "out.xls"));
				generator.GenerateReport(null, null);

				HSSFWorkbook book = Read(ws["out.xls"]);
				Assert.Equal(1, book.NumberOfSheets);
				ISheet sheet = book.GetSheet("Report");
				// Takes a 1-based row number, as in the sheet's row labels, and reads column A of
				// that row.
				Func<int, string> columnA = row => sheet.GetRow(row - 1).GetCell(0).ToString();
				Assert.Equal("Customer: ACME", columnA(1));
				// Rows 3 to 7 follow the $PLANE$ sheet from its group header to its footer. The
				// marker column is gone, so the template's second column lands in A. The /2$ and
				// /3$ rows take the two points, and with no third point in the data the /4$ row
				// does not appear before "end".
				Assert.Equal(new[] { "Point", "tol -0.1..0.1", "0.05", "-0.02", "end" }, Enumerable.Range(3, 5).Select(columnA));
				// Row index 6 is row 7, the footer, which keeps the 30 pt height of the template's
				// footer row.
				Assert.Equal(30, sheet.GetRow(6).HeightInPoints);
				NPOI.SS.UserModel.ICell first = sheet.GetRow(4).GetCell(0), second = sheet.GetRow(5).GetCell(0);
				// Row indices 4 and 5 are the two points. The first is written as a number and
				// gets a red font from RGB(255,0,0). The second has no colour key and so no font
				// colour.
				Assert.Equal(CellType.Numeric, first.CellType);
				Assert.Equal(-0.02, second.NumericCellValue);
				Assert.Equal(new byte[] { 255, 0, 0 }, ((HSSFFont)first.CellStyle.GetFont(book)).GetHSSFColor(book).GetTriplet());
				Assert.Null(((HSSFFont)second.CellStyle.GetFont(book)).GetHSSFColor(book));

				// E1:G3 held the 40x40 placeholder. A width of 96 shows it now carries the 96x32
				// logo from the data file.
				HSSFPicture logo = Pictures(sheet).Single(p => p.ClientAnchor.Col1 == 4);
				Assert.Equal(96, logo.GetImageDimension().Width);
				Assert.Equal(2, Pictures(sheet).Length); // the logo and the gauge of the first point
				// The gauge's bar runs from the middle (75 px) a quarter of the width to the right: 0.05 of 0.2.
				using (var gauge = new Bitmap(new MemoryStream(Pictures(sheet).Single(p => p.ClientAnchor.Col1 == 1).PictureData.Data)))
				{
					// The middle row is sampled: x = 85 lies inside the bar and x = 100 lies
					// beyond its right end.
					Assert.Equal(Color.Red.ToArgb(), gauge.GetPixel(85, gauge.Height / 2).ToArgb());
					Assert.Equal(Color.White.ToArgb(), gauge.GetPixel(100, gauge.Height / 2).ToArgb());
				}
			}
		}

		[Fact]
		public void CopyPasteReportPagesHoldTheRowsAfterEachBreak()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				HSSFWorkbook template = Read(ws.XlsTemplate(copyPaste: true));
				// Saving the template again with this height makes each object header 200 pt tall,
				// and that height is what forces the page breaks checked below.
				template.GetSheet("$PLANE$").GetRow(1).HeightInPoints = 200; // each object's header
				using (var stream = File.Create(ws["template.xls"]))
					template.Write(stream);
				File.WriteAllBytes(ws["logo.png"], Workspace.Png(8, 8));
				// Eight PLANE objects named S001 to S008, with no points and no customer, follow
				// the usual template, output and logo lines.
				File.WriteAllLines(ws["data.txt"], new[] { ws["template.xls"], ws["out.xls"], ws["logo.png"] }
					.Concat(Enumerable.Range(1, 8).SelectMany(i => new[] { "$1121$", "PLANE", "$1120$", "S00" + i })));
				generator.LoadDataFromFile(ws["data.txt"]);
				generator.GenerateReport(null, null);

				// The default page's printable height holds two 200 pt objects, not three: each page holds
				// two objects, and each break comes before an object (RowBreaks gives the 0-based row above it).
				Assert.Equal(new[] { 4, 6, 8 }, Read(ws["out.xls"]).GetSheet("Report").RowBreaks);
			}
		}

		[Fact]
		public void OdsReportIsConvertedFromTheFilledWorkbook()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				ws.XlsTemplate(copyPaste: true);
				// Only the output extension differs from the first test. The .ods is opened as a
				// ZIP package whose content.xml holds the cell text in text:p elements.
				generator.LoadDataFromFile(ws.DataFile("template.xls", "out.ods"));
				generator.GenerateReport(null, null);

				using (var ods = new ZipFile(ws["out.ods"]))
				{
					XDocument content = XDocument.Load(ods.GetInputStream(ods.GetEntry("content.xml")));
					XNamespace text = "urn:oasis:names:tc:opendocument:xmlns:text:1.0";
					// Empty paragraphs are dropped before comparing. Unlike the XLS checks, this
					// also reaches column C of the group header, so "Value" follows "Point".
					Assert.Equal(new[] { "Customer: ACME", "Point", "Value", "tol -0.1..0.1", "0.05", "-0.02", "end" },
						content.Descendants(text + "p").Select(p => p.Value).Where(value => value != ""));
				}
			}
		}

		[Fact]
		public void EmbeddedModePlacesTheObjectGroupAsAPicture()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				// Without copy-paste mode the master sheet has no $1228$ cell in H1.
				ws.XlsTemplate(copyPaste: false);
				generator.LoadDataFromFile(ws.DataFile("template.xls", "out.xls"));
				generator.GenerateReport(null, null);

				ISheet sheet = Read(ws["out.xls"]).GetSheet("Report");
				Assert.Equal("Customer: ACME", sheet.GetRow(0).GetCell(0).ToString());
				// Row index 3 is absent, so no object rows were copied into the sheet. The object
				// group is instead a picture anchored at A3, the $1221$ start cell, and it must be
				// more than 60 px tall.
				Assert.Null(sheet.GetRow(3));
				HSSFPicture group = Pictures(sheet).Single(p => p.ClientAnchor.Col1 == 0);
				Assert.Equal(2, group.ClientAnchor.Row1);
				Assert.True(group.GetImageDimension().Height > 4 * 15);
				// After the run the folder holds only the data, logo, template and output files.
				Assert.Equal(new[] { "data.txt", "logo.png", "out.xls", "template.xls" }, Directory.GetFiles(ws.Dir).Select(Path.GetFileName).OrderBy(n => n));
			}
		}

		[Fact]
		public void DocxTemplateIsFilledInParagraphsAndTableCells()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				File.WriteAllBytes(ws["tall.png"], Workspace.Png(16, 64));
				// The empty first two lines leave the template and output to the GenerateReport
				// arguments. "one|two" checks the line split, and RGB(0,0,255) checks the cell
				// colour, read back as 0000FF.
				File.WriteAllLines(ws["data.txt"], new[] { "", "", ws["tall.png"],
					"$1006$", "ACME", "$1007$", "one|two", "$1154$", "0.05", "$1156$", "RGB(0,0,255)", "$1144$", "1" });
				generator.LoadDataFromFile(ws["data.txt"]);
				generator.GenerateReport(ws.DocxTemplate(), ws["out.docx"]);

				var doc = new XWPFDocument(new MemoryStream(File.ReadAllBytes(ws["out.docx"])));
				// The template splits $1006$ across the runs "Customer: $10" and "06$ ok", so this
				// checks that a placeholder spread over two runs is still replaced.
				Assert.Equal("Customer: ACME ok", doc.Paragraphs[0].Text);
				Assert.Equal("Notes: one\ntwo", doc.Paragraphs[1].Text);
				// Split by a line break (text wrapping), not by a page break.
				Assert.Equal(ST_BrType.textWrapping, doc.Paragraphs[1].Runs.SelectMany(r => r.GetCTR().GetBrList()).Single().type);
				XWPFTableCell cell = doc.Tables[0].GetRow(0).GetCell(1);
				Assert.Equal("0.05", cell.GetText());
				Assert.Equal("0000FF", cell.GetColor());

				// Exactly one run carries a picture: the placeholder, now filled with the 16x64
				// tall.png named on the data file's third line.
				XWPFRun run = doc.Paragraphs.SelectMany(p => p.Runs).Single(r => r.GetEmbeddedPictures().Count > 0);
				using (var image = Image.FromStream(new MemoryStream(run.GetEmbeddedPictures()[0].GetPictureData().Data)))
					Assert.Equal(new Size(16, 64), image.Size);
				// The extent is in EMUs, 12700 per point. The template placed the picture at 40 x
				// 80 px of 9525 EMU each, which is 381000 x 762000 EMU, or 30 x 60 pt.
				var extent = run.GetCTR().GetDrawingList()[0].inline[0].extent;
				// A 1:4 picture fitted into the 1:2 placeholder (30 x 60 pt) keeps its height.
				Assert.Equal(new[] { 15 * 12700L, 60 * 12700L }, new[] { extent.cx, extent.cy });
			}
		}

		[Fact]
		public void DocxValueHoldingItsOwnPlaceholderIsWrittenOnce()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				File.WriteAllBytes(ws["tall.png"], Workspace.Png(16, 64));
				File.WriteAllLines(ws["data.txt"], new[] { "", "", ws["tall.png"], "$1006$", "ACME $1006$", "$1007$", "none" });
				generator.LoadDataFromFile(ws["data.txt"]);
				// Runs on a task with a 30 s limit, so a replacement that kept finding $1006$
				// inside its own value fails the test instead of hanging it.
				var report = System.Threading.Tasks.Task.Run(() => generator.GenerateReport(ws.DocxTemplate(), ws["out.docx"]));
				Assert.True(report.Wait(30000), "the report did not end");

				var doc = new XWPFDocument(new MemoryStream(File.ReadAllBytes(ws["out.docx"])));
				// The value is written once, and the $1006$ inside it is left as plain text.
				Assert.Equal("Customer: ACME $1006$ ok", doc.Paragraphs[0].Text);
			}
		}

		[Fact]
		public void AddVariableAfterClearDataReplacesTheLoadedData()
		{
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
			{
				string template = ws.XlsTemplate(copyPaste: true);
				generator.LoadDataFromFile(ws.DataFile("template.xls", "out.xls"));
				generator.ClearData();
				// After ClearData the template path that came from the data file is gone too, so a
				// call without paths fails with this message.
				var missing = Assert.ThrowsAny<Exception>(() => generator.GenerateReport(null, null));
				Assert.Equal("Path of report template not specified.", missing.Message);

				generator.AddVariable("$1006$", "Beta");
				// Now the paths are passed in, and the customer is the only variable.
				generator.GenerateReport(template, ws["out.xls"]);

				ISheet sheet = Read(ws["out.xls"]).GetSheet("Report");
				Assert.Equal("Customer: Beta", sheet.GetRow(0).GetCell(0).ToString());
				// With no objects the $1221$ start cell is emptied, and no rows follow it.
				Assert.Equal("", sheet.GetRow(2).GetCell(0).ToString());
				Assert.Null(sheet.GetRow(3));
			}
		}

		[Fact]
		public void ErrorsAreLoggedAndOldLogsRemoved()
		{
			// The current folder is changed so that the relative log name and the relative t.xls
			// and o.xls resolve inside the workspace. The finally block puts it back.
			string folder = Environment.CurrentDirectory;
			using (var ws = new Workspace())
			using (var generator = new ReportGenerator())
				try
				{
					Environment.CurrentDirectory = ws.Dir;
					File.WriteAllText(ws["report_2020-01-01.log"], "old");
					// The log goes to a report_*.log file. The Single call below needs the old
					// dated log written above to be gone.
					generator.SetLogFilePath("report.log", true);
					Assert.Throws<FileNotFoundException>(() => generator.LoadDataFromFile(ws["none.txt"]));

					// $1007$ is the last line and has no value, so it is logged as missing. Only
					// $1006$ is counted as read, and there are no objects.
					File.WriteAllLines(ws["data.txt"], new[] { "t.xls", "o.xls", "", "$1006$", "ACME", "$1007$" });
					generator.LoadDataFromFile(ws["data.txt"]);
					// The report cannot be made from this data. The test only needs the call to
					// throw, so that the log holds all three entries checked below.
					Assert.ThrowsAny<Exception>(() => generator.GenerateReport(null, null));

					string log = File.ReadAllText(Directory.GetFiles(ws.Dir, "report_*.log").Single());
					Assert.Contains("[Error] FileNotFoundException", log);
					Assert.Contains("Missing value for key $1007$", log);
					Assert.Contains("Read 1 variables in 0 objects", log);
				}
				finally
				{
					Environment.CurrentDirectory = folder;
				}
		}
	}
}
