/*
 * Table cell that draws a colored ball centered in its area instead of text, at a fixed suggested
 * size.
 */
using System;
using System.Linq;
using Evdavik.Elements.Chart;
using System.Drawing;
using Evdavik.Elements.Table;
using Microsoft.VisualBasic;
using System.Windows.Forms;

namespace norlebex.BeteiligungsControlling
{
    public class CircleCell : TableCell
    {
        protected float diameter; protected int colorindex;
        protected Size ss ;

        public CircleCell(int colorindex, float diameter, Size suggestedsize) : base()
        {
            this.colorindex = colorindex;
            this.diameter = diameter;
            ss = suggestedsize;
        }
        public override void Draw(Graphics g, Point pos)
        {
            var rect = new RectangleF(pos.X, pos.Y, size.Width, size.Height);

            // Without a background brush the cell refuses to draw rather than leaving its area
            // unfilled.
            if (brush == null) throw new InvalidOperationException("No Default Brush in Table");

            g.FillRectangle(brush, rect.X, rect.Y, rect.Width, rect.Height);

            if (TopFrame != null) g.DrawLine(TopFrame, rect.X, rect.Y, rect.Right, rect.Y);
            if (LeftFrame != null) g.DrawLine(LeftFrame, rect.X, rect.Y, rect.X, rect.Bottom);
            if (RightFrame != null) g.DrawLine(RightFrame, rect.Right, rect.Y, rect.Right, rect.Bottom);
            if (BottomFrame != null) g.DrawLine(BottomFrame, rect.X, rect.Bottom, rect.Right, rect.Bottom);

            // The ball's color comes from DataCircle's rule for colorindex, and its diameter is
            // used exactly as passed.
            DataCircle.DrawBall(colorindex,g, new PointF(pos.X + width/2 ,pos.Y+ size.Height /2 ), diameter);
        }
        /// <summary>
        /// Always reports the suggested size and raises the column's realwidth to at least that
        /// width, keeping a larger one.
        /// </summary>
        public override Size Render(Graphics g, TableColumnWidth width)
        {
            size = ss;

            width.realwidth = Math.Max(width.realwidth, size.Width);

            return size;
        }
    }
}
