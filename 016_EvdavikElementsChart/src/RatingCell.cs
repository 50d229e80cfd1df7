using System;
using System.Drawing;
using Evdavik.Elements.Table;

namespace Evdavik.Elements.Chart
{
    /// <summary>
    /// Table cell showing a rating as a ball on a track from minvalue (left) to maxvalue (right);
    /// the track is drawn when showTrack is set, the ball only for values inside the range. Used
    /// by the rating reports (026, 034).
    /// </summary>
    public class RatingCell : TableCell
    {
        readonly Ball ball;
        readonly float value, minvalue, maxvalue, diameter;
        readonly bool showTrack;

        public RatingCell(Ball ball, float value, float minvalue, float maxvalue, bool showTrack, float diameter = 12)
        {
            // Values just outside the range (float error) are put onto the bound.
            if (minvalue - value > 0 && minvalue - value < 1e-4) value = minvalue;
            if (maxvalue - value < 0 && maxvalue - value > -1e-4) value = maxvalue;
            this.ball = ball;
            this.value = value;
            this.minvalue = minvalue;
            this.maxvalue = maxvalue;
            this.showTrack = showTrack;
            this.diameter = diameter;
            LeftPadding = 10;
            RightPadding = 10;
        }

        public override void Draw(Graphics g, Point pos)
        {
            if (brush != null) g.FillRectangle(brush, pos.X, pos.Y, size.Width, size.Height);
            if (TopFrame != null) g.DrawLine(TopFrame, pos.X, pos.Y, pos.X + size.Width, pos.Y);
            if (BottomFrame != null) g.DrawLine(BottomFrame, pos.X, pos.Y + size.Height, pos.X + size.Width, pos.Y + size.Height);
            if (LeftFrame != null) g.DrawLine(LeftFrame, pos.X, pos.Y, pos.X, pos.Y + size.Height);
            if (RightFrame != null) g.DrawLine(RightFrame, pos.X + size.Width, pos.Y, pos.X + size.Width, pos.Y + size.Height);
            float left = pos.X + LeftPadding + diameter / 2, right = pos.X + size.Width - RightPadding - diameter / 2;
            float y = pos.Y + size.Height / 2f;
            if (showTrack) g.DrawLine(Pens.DarkGray, left, y, right, y);
            if (!float.IsNaN(value) && value >= minvalue && value <= maxvalue && maxvalue != minvalue)
            {
                float x = left + (value - minvalue) * (right - left) / (maxvalue - minvalue);
                ball.Draw(g, new RectangleF(x - diameter / 2, y - diameter / 2, diameter, diameter));
            }
        }

        public override Size Render(Graphics g, TableColumnWidth width)
        {
            size = new Size((int)Math.Round(diameter + LeftPadding + RightPadding), (int)Math.Round(diameter + TopPadding + BottomPadding));
            width.realwidth = Math.Max(width.realwidth, size.Width);
            return size;
        }
    }
}
