/*
 * Turns the row's values into pixel points through the ChartScale and draws them as connected
 * segments, breaking the line wherever a value is NaN or infinite. Each segment goes to the
 * virtual DrawLine, which subclasses override to fill or step it; DrawLine empties the list it
 * gets, so Draw can keep reusing the same list.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace Evdavik.Elements.Chart
{
    public class LineChartRow:ChartRow
    {
        /// <summary>
        /// Its color is also used for fills and single-point dots.
        /// </summary>
        public Pen pen { get; set; } = Pens.Blue;

        public LineChartRow()
        {

        }

        public override void Draw(Graphics g, ChartScale c)
        {
            if (Length > 0)
            {
                List<Point> points = new List<Point>();
                for (int i = 0; i < Length; i++)
                {
                    PointF px = this[i];
                    // ist der punkt ungültig wird der pfad unterbrochen
                    if (!px.X.IsValid() | !px.Y.IsValid())
                    {
                        DrawLine(g, points);
                        points.Clear();
                        continue;
                    }
                        
                    // Values below the Y axis minimum are clamped to it before scaling, and both
                    // coordinates are rounded to whole pixels.
                    Point newpoint =new Point((int)Math.Round( c.ScaleX(px.X)), (int)Math.Round(c.ScaleY(Math.Max(c.y.minvalue,px.Y))));
                    // Punkte die doppelt sind überspringen
                    if (points.Count > 0)
                        if (points[points.Count- 1].Equals(newpoint))
                            continue;
                    points.Add(newpoint);
                }
                DrawLine(g, points);
            }
        }

        protected virtual void DrawLine(Graphics g, List<Point> points)
        {
            // Direktes verbinden der punkte
            if (points.Count > 1)
                g.DrawLines(pen, points.ToArray());
            else
                if (points.Count == 1)
            {

                // A lone point is drawn as a 3x3 dot centered on it.
                Point p = points[0];
                using (SolidBrush brush = new SolidBrush(pen.Color))
                    g.FillEllipse(brush, p.X - 1, p.Y - 1, 3, 3);
            }
            points.Clear();
        }
    }
}
