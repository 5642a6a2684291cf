// Stand-in for the commercial Spire.Xls library (picture shape and OLE object interface): only the
// members that ReportGenNet calls, doing the work through NPOI.
using System.Drawing;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using Spire.Xls;

namespace Spire.Xls.Core
{
	/// <summary>
	/// An object placed on a sheet: its size in pixels and the cell at its top left corner.
	/// </summary>
	public interface IOleObject
	{
		bool DisplayAsIcon { set; }
		OleObjectType ObjectType { set; }
		Size Size { set; }
		CellRange Location { set; }
	}
}

namespace Spire.Xls.Core.Spreadsheet.Shapes
{
	/// <summary>
	/// A picture on a sheet: its top left cell (1-based) and offset in that cell (in the file's
	/// anchor units), and its size in pixels; moving it keeps its size.
	/// </summary>
	public class ExcelPicture
	{
		readonly Worksheet m_worksheet;

		internal ExcelPicture(Worksheet worksheet, IPicture picture)
		{
			m_worksheet = worksheet;
			Picture = picture;
		}

		internal IPicture Picture { get; private set; }

		IClientAnchor Anchor
		{
			get { return Picture.ClientAnchor; }
		}

		bool Xls
		{
			get { return Picture is HSSFPicture; }
		}

		public int LeftColumn
		{
			get { return Anchor.Col1 + 1; }
			set { int width = Width; Anchor.Col1 = value - 1; Width = width; }
		}

		public int LeftColumnOffset
		{
			get { return Anchor.Dx1; }
			set { int width = Width; Anchor.Dx1 = value; Width = width; }
		}

		public int TopRow
		{
			get { return Anchor.Row1 + 1; }
			set { int height = Height; Anchor.Row1 = value - 1; Height = height; }
		}

		public int TopRowOffset
		{
			get { return Anchor.Dy1; }
			set { int height = Height; Anchor.Dy1 = value; Height = height; }
		}

		public int Width
		{
			get { return (int)System.Math.Round(X(Anchor.Col2, Anchor.Dx2) - X(Anchor.Col1, Anchor.Dx1)); }
			set
			{
				double x = X(Anchor.Col1, Anchor.Dx1) + value;
				int col = 0;
				while (x >= NpoiCells.ColumnPixels(m_worksheet.Sheet, col) && col < 255)
					x -= NpoiCells.ColumnPixels(m_worksheet.Sheet, col++);
				Anchor.Col2 = col;
				Anchor.Dx2 = Xls ? (int)System.Math.Min(1023, x * 1024 / NpoiCells.ColumnPixels(m_worksheet.Sheet, col)) : (int)(x * NpoiCells.EmuPerPixel);
			}
		}

		public int Height
		{
			get { return (int)System.Math.Round(Y(Anchor.Row2, Anchor.Dy2) - Y(Anchor.Row1, Anchor.Dy1)); }
			set
			{
				double y = Y(Anchor.Row1, Anchor.Dy1) + value;
				int row = 0;
				while (y >= NpoiCells.RowPixels(m_worksheet.Sheet, row) && row < 65535)
					y -= NpoiCells.RowPixels(m_worksheet.Sheet, row++);
				Anchor.Row2 = row;
				Anchor.Dy2 = Xls ? (int)System.Math.Min(255, y * 256 / NpoiCells.RowPixels(m_worksheet.Sheet, row)) : (int)(y * NpoiCells.EmuPerPixel);
			}
		}

		// Pixels from the sheet's left edge to an anchor point (.xls offsets are 1/1024 of the
		// column, .xlsx offsets EMU).
		double X(int col, int dx)
		{
			double x = 0;
			for (int c = 0; c < col; c++)
				x += NpoiCells.ColumnPixels(m_worksheet.Sheet, c);
			return x + (Xls ? dx / 1024.0 * NpoiCells.ColumnPixels(m_worksheet.Sheet, col) : dx / (double)NpoiCells.EmuPerPixel);
		}

		// Pixels from the sheet's top edge (.xls offsets are 1/256 of the row).
		double Y(int row, int dy)
		{
			double y = 0;
			for (int r = 0; r < row; r++)
				y += NpoiCells.RowPixels(m_worksheet.Sheet, r);
			return y + (Xls ? dy / 256.0 * NpoiCells.RowPixels(m_worksheet.Sheet, row) : dy / (double)NpoiCells.EmuPerPixel);
		}
	}
}
