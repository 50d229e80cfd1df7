/*
 * Fills the polygon between a segment and the line y = pen width in the pen's color, then lets the
 * base class draw the segment over it.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace Evdavik.Elements.Chart
{
    public class FilledLineChartRow : LineChartRow
    {
        protected override void DrawLine(Graphics g, List<Point> points)
        {
            if (points.Count > 1)
            {
                List<Point> p = new List<Point>();
                p.AddRange( points);
                // Corners at the last and first X close the polygon along that edge.
                p.Add(new Point(points[points.Count - 1].X, (int)pen.Width));
                p.Add(new Point(points[0].X, (int)pen.Width));
                using (SolidBrush brush = new SolidBrush( pen.Color))
                    g.FillPolygon(brush,p.ToArray());
            }
            base.DrawLine(g, points);
        }
    }
}
