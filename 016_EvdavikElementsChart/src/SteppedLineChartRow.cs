/*
 * Draws a segment as horizontal-then-vertical steps instead of straight diagonals; single points
 * and empty lists go to the base class.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace Evdavik.Elements.Chart
{
    public class SteppedLineChartRow : LineChartRow
    {
        protected override void DrawLine(Graphics g, List<Point> points)
        {
            int n = points.Count;
            if (n <= 1)
            {
                base.DrawLine(g, points);
                return;
            }
            // neue punkte dazwischen erstellen
            for (int i = 0; i < n - 1; i++)
            {
                // Each inserted corner takes the next point's X and the current point's Y, so n
                // points become 2n-1, e.g. (0,5),(10,8) gives (0,5),(10,5),(10,8).
                points.Insert((i * 2) + 1, new Point(points[(i * 2) + 1].X,points[(i * 2)].Y));
            }
            g.DrawLines(pen,points.ToArray());
            points.Clear();
        }
    }
}
