using System;
using System.Drawing;
using Spire.Xls;

namespace ReportGenNet.Xls
{
	internal static class XlsUtil
	{
		/// <summary>
		/// Size in screen pixels of a range: its columns' widths and its rows' heights added up.
		/// </summary>
		public static Size GetPixelSizeOfCellRange(CellRange range)
		{
			Worksheet ws = range.Worksheet;
			int width = 0, height = 0;
			for (int col = range.Column; col < range.Column + range.ColumnCount; col++)
				width += ws.GetColumnWidthPixels(col);
			for (int row = range.Row; row < range.Row + range.RowCount; row++)
				height += ws.GetRowHeightPixels(row);
			return new Size(width, height);
		}
	}
}
