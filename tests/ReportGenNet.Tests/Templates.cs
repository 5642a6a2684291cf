using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XWPF.UserModel;

namespace ReportGenNet.Tests
{
	/// <summary>
	/// A temporary folder with the files a caller hands to ReportGenerator, built with NPOI.
	/// </summary>
	public sealed class Workspace : IDisposable
	{
		public readonly string Dir = Path.Combine(Path.GetTempPath(), "rgn-" + Guid.NewGuid().ToString("N"));

		public Workspace()
		{
			Directory.CreateDirectory(Dir);
		}

		public string this[string name]
		{
			get { return Path.Combine(Dir, name); }
		}

		public void Dispose()
		{
			Directory.Delete(Dir, true);
		}

		public static byte[] Png(int width, int height)
		{
			using (var bitmap = new Bitmap(width, height))
			using (var stream = new MemoryStream())
			{
				bitmap.Save(stream, ImageFormat.Png);
				return stream.ToArray();
			}
		}

		/// <summary>
		/// The data file of two points of one PLANE object; the first point is red, its tolerance -0.2..0.2.
		/// </summary>
		public string DataFile(string template, string output)
		{
			File.WriteAllBytes(this["logo.png"], Png(96, 32));
			File.WriteAllLines(this["data.txt"], new[] { this[template], this[output], this["logo.png"],
				"$1006$", "ACME", "$1121$", "PLANE", "$1120$", "S001", "$1125$", "-0.1", "$1126$", "0.1",
				"$1121$", "PLANE", "$1120$", "S001", "$1154$", "0.05", "$1156$", "RGB(255,0,0)", "$1158$", "-0.2", "$1159$", "0.2",
				"@1121@", "PLANE", "$1120$", "S001", "$1154$", "-0.02" });
			return this["data.txt"];
		}

		/// <summary>
		/// Master sheet "Report" (A1 customer, A3 start, a 40x40 picture on E1:G3, H1 $1228$ in
		/// copy-paste mode) and the template sheet $PLANE$: group header, object header, three
		/// point rows, group footer (30 pt high).
		/// </summary>
		public string XlsTemplate(bool copyPaste)
		{
			var book = new HSSFWorkbook();
			ISheet master = book.CreateSheet("Report");
			master.CreateRow(0).CreateCell(0).SetCellValue("Customer: $1006$");
			if (copyPaste)
				master.GetRow(0).CreateCell(7).SetCellValue("$1228$");
			master.CreateRow(2).CreateCell(0).SetCellValue("$1221$");
			master.CreateDrawingPatriarch().CreatePicture(new HSSFClientAnchor(0, 0, 0, 0, 4, 0, 6, 2), book.AddPicture(Png(40, 40), NPOI.SS.UserModel.PictureType.PNG));
			ISheet type = book.CreateSheet("$PLANE$");
			string[][] rows = {
				new[] { "$1231$", "Point", "Value" }, new[] { "$1232$", "tol $1125$..$1126$" },
				new[] { "$1233$", "$1154$/2$", "$1154G$/2$" }, new[] { "$1233$", "$1154$/3$" },
				new[] { "$1233$", "$1154$/4$" }, new[] { "$1231$", "end" } };
			for (int r = 0; r < rows.Length; r++)
				for (int c = 0; c < rows[r].Length; c++)
					(type.GetRow(r) ?? type.CreateRow(r)).CreateCell(c).SetCellValue(rows[r][c]);
			type.GetRow(5).HeightInPoints = 30;
			using (var stream = File.Create(this["template.xls"]))
				book.Write(stream);
			return this["template.xls"];
		}

		/// <summary>
		/// A paragraph whose placeholder runs across two runs, a line-break value, a table cell
		/// placeholder and a 40x80 px picture.
		/// </summary>
		public string DocxTemplate()
		{
			var doc = new XWPFDocument();
			XWPFParagraph customer = doc.CreateParagraph();
			customer.CreateRun().SetText("Customer: $10");
			customer.CreateRun().SetText("06$ ok");
			doc.CreateParagraph().CreateRun().SetText("Notes: $1007$");
			XWPFTable table = doc.CreateTable(1, 2);
			table.GetRow(0).GetCell(0).SetText("Deviation");
			table.GetRow(0).GetCell(1).SetText("$1154$");
			using (var png = new MemoryStream(Png(40, 80)))
				doc.CreateParagraph().CreateRun().AddPicture(png, (int)NPOI.XWPF.UserModel.PictureType.PNG, "p.png", 40 * 9525, 80 * 9525);
			using (var stream = File.Create(this["template.docx"]))
				doc.Write(stream);
			return this["template.docx"];
		}
	}
}
