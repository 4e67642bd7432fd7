/*
 * Renders a curve of Yi against Xi into a fixed-size bitmap. It first scans the paired points for
 * their extremes, then maps data to pixels through two linear functions, px and py. With those it
 * draws the frame, the zero line and the labels, and finally fills the area between the curve and
 * the zero line before stroking the curve over it.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using TORVONIXAnalysisOutput;

namespace BrisaTro
{
    /// <summary>
    /// Draws result diagrams into images for the report.
    /// </summary>
    public static class ImageUtilities
    {
        /// <summary>
        /// Draws the diagram of Yi (in unit) against Xi (m along the span) on a 600 × 250 bitmap at
        /// 96 dpi, with the axes, the zero line, the extreme values and the unit. Empty data gives
        /// the axes only.
        /// </summary>
        public static Image DiaImg(LorvaraTORVONIXGraphOutput data, string unit)
        {
            const int width = 600, height = 250, left = 60, right = 20, top = 20, bottom = 40;
            var bmp = new Bitmap(width, height);
            bmp.SetResolution(96, 96);
            // Only paired points are used, so any extra entries in the longer list are ignored.
            int count = Math.Min(data.Xi.Count, data.Yi.Count);
            // The Y range starts at 0, so it always contains zero and the zero line at py(0) lies
            // inside the plot; Yi from 2 to 5 gives a range of 0 to 5. With no points, X stays 0
            // to 1.
            double minX = 0, maxX = 1, minY = 0, maxY = 0;
            for (int i = 0; i < count; i++)
            {
                // The first point seeds both X extremes, replacing the initial 0 and 1.
                if (i == 0 || data.Xi[i] < minX) minX = data.Xi[i];
                if (i == 0 || data.Xi[i] > maxX) maxX = data.Xi[i];
                minY = Math.Min(minY, data.Yi[i]);
                maxY = Math.Max(maxY, data.Yi[i]);
            }
            // A single X value would make the division in px zero, so the range is widened to 1.
            if (maxX - minX < 1e-9) maxX = minX + 1;
            // Since zero is always in range, this only triggers when every Yi is about 0, giving
            // -1 to 1.
            if (maxY - minY < 1e-9) { maxY += 1; minY -= 1; }

            // The plot area is 520 × 190 pixels, starting at (60, 20).
            var plot = new RectangleF(left, top, width - left - right, height - top - bottom);
            Func<double, float> px = x => (float)(plot.Left + (x - minX) / (maxX - minX) * plot.Width);
            // Pixel y grows downward, so minY maps to plot.Bottom and maxY to plot.Top.
            Func<double, float> py = y => (float)(plot.Bottom - (y - minY) / (maxY - minY) * plot.Height);

            using (Graphics g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 9f, GraphicsUnit.Pixel))
            using (var curvePen = new Pen(Color.Blue, 2f))
            using (var fill = new SolidBrush(Color.FromArgb(60, Color.Blue)))
            {
                g.Clear(Color.White);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                g.DrawRectangle(Pens.Gray, plot.X, plot.Y, plot.Width, plot.Height);
                g.DrawLine(Pens.Black, plot.Left, py(0), plot.Right, py(0));
                g.DrawString(unit, font, Brushes.Black, 4, 2);
                g.DrawString("m", font, Brushes.Black, plot.Right - 10, plot.Bottom + 18);
                g.DrawString(minX.ToString("0.##", CultureInfo.InvariantCulture), font, Brushes.Black, plot.Left, plot.Bottom + 4);
                g.DrawString(maxX.ToString("0.##", CultureInfo.InvariantCulture), font, Brushes.Black, plot.Right - 20, plot.Bottom + 4);
                g.DrawString(maxY.ToString("0.##", CultureInfo.InvariantCulture), font, Brushes.Black, 4, py(maxY) - 5);
                g.DrawString(minY.ToString("0.##", CultureInfo.InvariantCulture), font, Brushes.Black, 4, py(minY) - 5);
                // DrawLines needs at least two points; returning inside the using blocks still
                // disposes the graphics and pens.
                if (count < 2)
                    return bmp;

                var points = new PointF[count];
                for (int i = 0; i < count; i++)
                    points[i] = new PointF(px(data.Xi[i]), py(data.Yi[i]));
                using (var area = new GraphicsPath())
                {
                    // The figure rises from the zero line to the first point, follows the curve,
                    // drops back to the zero line at the last point and closes along it, so areas
                    // below zero are filled too.
                    area.AddLine(points[0].X, py(0), points[0].X, points[0].Y);
                    area.AddLines(points);
                    area.AddLine(points[count - 1].X, points[count - 1].Y, points[count - 1].X, py(0));
                    area.CloseFigure();
                    g.FillPath(fill, area);
                }
                g.DrawLines(curvePen, points);
            }
            return bmp;
        }
    }
}
