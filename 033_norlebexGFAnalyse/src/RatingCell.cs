/*
 * Table cell that draws a gray horizontal track and places a ball along it in proportion to a
 * value between a minimum and a maximum. Render fixes the cell size from the ball diameter and
 * padding and widens the column if needed. Draw fills the cell, draws whichever frame pens are
 * set, then draws the track and, when the value is in range, the ball.
 */
using System;
using System.Linq;

using System.Drawing;
using Evdavik.Render;
using Evdavik.Elements.Table;
using Evdavik.Elements.Chart;


namespace norlebex.GFAnalyse
{
    public class RatingCell : TableCell
    {
        readonly float diameter;
        readonly Ball ball;
        readonly float Value;
        readonly float minvalue;
        readonly float maxvalue;

        public RatingCell(Ball ball, float value, float minvalue, float maxvalue, float diameter = 12)
        {
            // vernünftig runden wegen Blaukreis-Verschiebung
            if ((minvalue - value > 0) && (minvalue - value < 1e-4))
                value = minvalue;
            // Values at most 1e-4 above the maximum are snapped to it. For example, 4.00005 with a
            // maximum of 4 becomes 4.
            if ((maxvalue - value < 0) && (maxvalue - value > -1e-4))
                value = maxvalue;
            this.ball = ball;
            this.Value = value;
            this.minvalue = minvalue;
            this.maxvalue = maxvalue;
            this.LeftPadding = 10;
            this.RightPadding = 10;
            this.diameter = diameter + 0;

        }
        public override void Draw(System.Drawing.Graphics g, System.Drawing.Point pos)
        {
            var cellrect = new RectangleF(pos.X, pos.Y, size.Width, size.Height);

            // The table must have set a brush before the cell is drawn.
            if (brush == null) throw new InvalidOperationException("No Default Brush in Table");
            g.FillRectangle(brush, cellrect.X, cellrect.Y, cellrect.Width, cellrect.Height);

            if (this.TopFrame != null)
                g.DrawLine(this.TopFrame, cellrect.X, cellrect.Y, cellrect.Right, cellrect.Y);
            if (this.LeftFrame != null)
                g.DrawLine(this.LeftFrame, cellrect.X, cellrect.Y, cellrect.X, cellrect.Bottom);
            if (this.RightFrame != null)
                g.DrawLine(this.RightFrame, cellrect.Right, cellrect.Y, cellrect.Right, cellrect.Bottom);
            if (this.BottomFrame != null)
                g.DrawLine(this.BottomFrame, cellrect.X, cellrect.Bottom, cellrect.Right, cellrect.Bottom);
            // In a checked block, converting a rounded double that is out of int range throws an
            // OverflowException.
            checked
            {
                // zeige auch Nil-Werte an
                g.DrawLine(Pens.DarkGray,
    pos.X + LeftPadding + diameter / 2, (int)Math.Round(pos.Y + size.Height / 2.0),
    pos.X + size.Width - RightPadding - diameter / 2, (int)Math.Round(pos.Y + size.Height / 2.0));

                // The ball is drawn only for a finite value inside the range, and never when min
                // equals max, which would divide by zero.
                if ((!float.IsNaN(Value)) && (Value >= minvalue) & (Value <= maxvalue)
                    & (maxvalue != minvalue))
                {
                    // Example: pos.X 0, paddings 10, diameter 12, width 100, range 0..4 and value
                    // 2 give a centre at 16 + 2*68/4 = 50.
                    var positionX = (pos.X + LeftPadding + diameter / 2) +
                        (Value - minvalue) * (size.Width - LeftPadding - RightPadding - diameter)
                            / (maxvalue - minvalue);

                    ball.Draw(g, new RectangleF(positionX - diameter / 2, pos.Y + (size.Height - diameter) / 2, diameter, diameter));
                }
            }
        }
        public override System.Drawing.Size Render(System.Drawing.Graphics g, TableColumnWidth width)
        {
            // With the default diameter of 12 and side paddings of 10, the width is 32.
            size = new Size((int)Math.Round(diameter + LeftPadding + RightPadding),
                (int)Math.Round(diameter + TopPadding + BottomPadding));
            // The column keeps the largest width any cell asks for.
            width.realwidth = Math.Max(width.realwidth, size.Width);
            return size;
        }
    }
}
