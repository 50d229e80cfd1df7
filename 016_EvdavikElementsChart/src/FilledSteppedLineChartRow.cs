/*
 * Turns a segment into steps, then hands it to the filled line drawing so the area under the steps
 * is filled too.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Elements.Chart
{
    public class FilledSteppedLineChartRow : FilledLineChartRow
    {

        protected override void DrawLine(Graphics g, List<Point> points)
        {
            if (points.Count > 1)
            {
                int n = points.Count;
                for (int i = 0; i < n - 1; i++)
                {
                    // Example: (0,5),(10,8) becomes (0,5),(10,5),(10,8); the caller's list is
                    // changed in place.
                    points.Insert((i * 2) + 1, new Point(points[(i * 2) + 1].X, points[(i * 2)].Y));
                }
                base.DrawLine(g, points);
            }
            else
            {
                base.DrawLine(g, points);
            }
        }
    }
}
