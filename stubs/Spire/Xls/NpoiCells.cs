// Part of the stand-in for the commercial Spire.Xls library: NPOI helpers for cell values, sizes
// in pixels, colours and styles that the stand-in's classes share.
using System;
using System.Drawing;
using System.Globalization;
using NPOI.HSSF.UserModel;
using NPOI.HSSF.Util;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Spire.Xls
{
	/// <summary>
	/// Converts between NPOI cells and the values, pixel sizes and colours that the other classes
	/// use: cell values are given as text or copied by type, column and row sizes are given in
	/// pixels (row points times 96/72, so 15 points give 20), RGB triplets are read from .xls
	/// palette or .xlsx colours (black when none is read), and fills, font colours and whole styles
	/// are set or copied, including between .xls and .xlsx workbooks.
	/// </summary>
	static class NpoiCells
	{
		internal const int EmuPerPixel = 9525;

		internal static string ValueText(ICell cell)
		{
			switch (cell.CellType)
			{
				case CellType.String: return cell.StringCellValue;
				case CellType.Numeric: return cell.NumericCellValue.ToString("R", CultureInfo.InvariantCulture);
				case CellType.Boolean: return cell.BooleanCellValue ? "TRUE" : "FALSE";
				case CellType.Formula: return "=" + cell.CellFormula;
				case CellType.Error: return FormulaError.ForInt(cell.ErrorCellValue).String;
				default: return "";
			}
		}

		internal static void CopyValue(ICell src, ICell dst)
		{
			switch (src.CellType)
			{
				case CellType.String: dst.SetCellValue(src.StringCellValue); break;
				case CellType.Numeric: dst.SetCellValue(src.NumericCellValue); break;
				case CellType.Boolean: dst.SetCellValue(src.BooleanCellValue); break;
				case CellType.Formula: dst.SetCellFormula(src.CellFormula); break;
				case CellType.Error: dst.SetCellErrorValue(src.ErrorCellValue); break;
				default: dst.SetBlank(); break;
			}
		}

		internal static int ColumnPixels(ISheet sheet, int col)
		{
			return (int)Math.Round(sheet.GetColumnWidthInPixels(col));
		}

		internal static int RowPixels(ISheet sheet, int row)
		{
			IRow r = sheet.GetRow(row);
			return (int)Math.Round((r == null ? sheet.DefaultRowHeightInPoints : r.HeightInPoints) * 96 / 72);
		}

		internal static byte[] Rgb(IColor color)
		{
			if (color is HSSFColor)
				return ((HSSFColor)color).GetTriplet();
			if (color is XSSFColor)
				return ((XSSFColor)color).RGB;
			return null;
		}

		internal static Color ToColor(byte[] rgb)
		{
			return rgb == null ? Color.Black : Color.FromArgb(rgb[0], rgb[1], rgb[2]);
		}

		internal static byte[] FontRgb(IWorkbook book, IFont font)
		{
			if (font is HSSFFont)
				return Rgb(((HSSFFont)font).GetHSSFColor((HSSFWorkbook)book));
			return Rgb(((XSSFFont)font).GetXSSFColor());
		}

		// .xls has a palette of 56 colours: the nearest one is taken.
		static short PaletteIndex(IWorkbook book, Color color)
		{
			return ((HSSFWorkbook)book).GetCustomPalette().FindSimilarColor(color.R, color.G, color.B).Indexed;
		}

		internal static void SetFill(IWorkbook book, ICellStyle style, Color color)
		{
			style.FillPattern = FillPattern.SolidForeground;
			if (style is XSSFCellStyle)
				((XSSFCellStyle)style).SetFillForegroundColor(new XSSFColor(new[] { color.R, color.G, color.B }));
			else
				style.FillForegroundColor = PaletteIndex(book, color);
		}

		internal static void SetFontColor(IWorkbook book, IFont font, Color color)
		{
			if (font is XSSFFont)
				((XSSFFont)font).SetColor(new XSSFColor(new[] { color.R, color.G, color.B }));
			else
				font.Color = PaletteIndex(book, color);
		}

		/// <summary>
		/// Copies a font's look, its colour left aside.
		/// </summary>
		internal static void CopyFont(IFont src, IFont dst)
		{
			dst.FontName = src.FontName;
			dst.FontHeight = src.FontHeight;
			dst.IsBold = src.IsBold;
			dst.IsItalic = src.IsItalic;
			dst.IsStrikeout = src.IsStrikeout;
			dst.Underline = src.Underline;
			dst.TypeOffset = src.TypeOffset;
		}

		/// <summary>
		/// Copies a style between an .xls and an .xlsx workbook, which NPOI's CloneStyleFrom refuses:
		/// alignment, wrapping, borders, number format, solid fill and font.
		/// </summary>
		internal static void CopyStyleAcross(IWorkbook srcBook, ICellStyle src, IWorkbook dstBook, ICellStyle dst)
		{
			dst.Alignment = src.Alignment;
			dst.VerticalAlignment = src.VerticalAlignment;
			dst.WrapText = src.WrapText;
			dst.Indention = src.Indention;
			dst.Rotation = src.Rotation;
			dst.BorderLeft = src.BorderLeft;
			dst.BorderRight = src.BorderRight;
			dst.BorderTop = src.BorderTop;
			dst.BorderBottom = src.BorderBottom;
			dst.DataFormat = dstBook.CreateDataFormat().GetFormat(src.GetDataFormatString());
			if (src.FillPattern == FillPattern.SolidForeground)
				SetFill(dstBook, dst, ToColor(Rgb(src.FillForegroundColorColor)));
			IFont srcFont = src.GetFont(srcBook);
			IFont font = dstBook.CreateFont();
			CopyFont(srcFont, font);
			SetFontColor(dstBook, font, ToColor(FontRgb(srcBook, srcFont)));
			dst.SetFont(font);
		}
	}
}
