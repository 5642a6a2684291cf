/*
 * Draws small report bitmaps with GDI+. CreateBitmap gives a white canvas with a one-pixel black
 * border. CreateBitmapForDeflection draws on that canvas a bar from the centre toward a value
 * clamped to -1..1, tick marks at each eighth, and a gray arrow at the value.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Linq;

namespace ReportGenNet
{
   public class ImageUtil
   {
      public static Bitmap CreateBitmap(int width, int height, PixelFormat format = PixelFormat.Format24bppRgb)
      {
         Bitmap bmp = new Bitmap(width, height, format);
         using (Graphics g = Graphics.FromImage(bmp))
         {
            g.FillRectangle(Brushes.White, 0, 0, width, height);
            g.DrawRectangle(Pens.Black, 0, 0, width-1, height-1);
         }
         return bmp;
      }

      public static Bitmap CreateBitmapForDeflection(int width, int height, float value, Color color)
      {
         value = Math.Min(Math.Max(value, -1), 1);
         Bitmap bmp = CreateBitmap(width, height, PixelFormat.Format24bppRgb);
         Graphics g = Graphics.FromImage(bmp);
         try
         {
            // Maps -1 to the left edge, 0 to the centre and 1 to the right edge. With width 80,
            // value 0.5 gives pos 60 and a bar from 40 with width 20; value -0.5 gives pos 20 and
            // a bar from 20 with width 21.
            int pos = (int)Math.Truncate(width * (value / 2.0f + 0.5f));
            int left;
            int barWidth;
            if (value >= 0)
            {
               left = width / 2;
               barWidth = pos - left;
            }
            else
            {
               left = pos;
               barWidth = width / 2 - left + 1;
            }
            // A value that lands on the centre would draw nothing, so a 3-pixel bar centred on
            // width/2 marks zero.
            if (barWidth == 0)
            {
               left = width / 2 - 1;
               barWidth = 3;
            }
            using (SolidBrush brush = new SolidBrush(color))
            {
               g.FillRectangle(brush, left, 0, barWidth, height);
            }
            // Seven ticks, one at each eighth; the centre one starts at a quarter of the height,
            // and the rest start at two thirds.
            for (int i = 0; i < 7; ++i)
            {
               int posX = width * (i+1) / 8;
               int posY = i == 3 ? height / 4 : height * 2 / 3;
               g.DrawLine(Pens.Black, posX, posY, posX, height); // grid lines
            }
            g.DrawRectangle(Pens.Black, 0, 0, width-1, height-1);
            int t = height / 8;
            int h = height / 6;
            Point[] arrow = new[] {
               new Point(pos - h, 1),
               new Point(pos - h, t),
               new Point(pos, t + h),
               new Point(pos + h, t),
               new Point(pos + h, 1) };
            g.FillPolygon(Brushes.LightGray, arrow);
            g.DrawPolygon(Pens.SlateGray, arrow);
         }
         finally
         {
            if (g != null)
               g.Dispose();
         }

         return bmp;
      }
   }
}
