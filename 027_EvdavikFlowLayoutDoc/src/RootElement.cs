/*
 * Draws a radical sign around an inner element, using the frame's space on the left and top to
 * hold it. The sign is a polyline in absolute coordinates, so it is rebuilt after every Layout and
 * MoveTo. Draw needs one of them to have run first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class RootElement : FrameElement
    {
        PointF[] m_rootshape;

        public RootElement(IFlowElement inside)
            : base(inside)
        {
            m_framespace = new Padding() { left = 11, top = 2, right = 2 }; //space around root
        }

        void UpdateShape()
        {
            var points = new List<PointF>();
            // The sign starts at the left edge, 12 above the bottom or at mid-height, whichever is
            // lower. For height 40 it starts 28 below Top, dips to 2 above the bottom, rises to
            // the top at x+10, and ends in a short hook at the right.
            points.Add(new PointF(this.Location.X, Location.Y + Math.Max(Size.Height / 2, Size.Height - 12)));
            points.Add(new PointF(this.Location.X + 4, Location.Y + Math.Max(Size.Height / 2, Size.Height - 12)));
            points.Add(new PointF(this.Location.X + 7, Location.Y + Size.Height - 2));
            points.Add(new PointF(this.Location.X + 10, Location.Y + 1));
            points.Add(new PointF(this.Location.X + Size.Width - 1, Location.Y + 1));
            points.Add(new PointF(this.Location.X + Size.Width - 1, Location.Y + 3));
            m_rootshape = points.ToArray();
        }

        public override void Layout(FlowLayout l)
        {
            m_inside.Layout(l);
            SetSize();
            UpdateShape();
        }

        public override void MoveTo(PointF location)
        {
            base.MoveTo(location);
            UpdateShape();
        }

        public override void Draw(Graphics g)
        {
            DrawBackground(g);
            m_inside.Draw(g);
            using (var p = (Pen)Pens.Black.Clone())
            {
                p.StartCap = System.Drawing.Drawing2D.LineCap.Round;
                p.EndCap = System.Drawing.Drawing2D.LineCap.Round;
                g.DrawLines(p, m_rootshape);
            }
        }
    }
}
