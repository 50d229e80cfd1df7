/*
 * Stacks child elements vertically, each centred horizontally in the widest child's width, and
 * FlowDivElement adds a horizontal bar under the first child. Layout lays out every child before
 * placing any, so the final width is known when children are positioned. MoveTo shifts every child
 * by the same delta as the stack.
 */
using System;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowStackElement : FlowLine
    {
        protected virtual float Gap { get { return 0; } }
        protected virtual float Overlap { get { return 0; } }

        public override void Layout(FlowLayout l)
        {
            float iMaxWidth = 0;
            float iCurrentHeight = 0;
            float gap = Gap;
            foreach (var e in this)
            {
                e.Format.Parent = this.Format;
                e.Layout(l);
                iMaxWidth = Math.Max(iMaxWidth, e.Size.Width);
            }
            // Overlap widens the stack on both sides. With child widths 10 and 20 and Overlap 2,
            // the width is 24, so the first child goes at Left+7 and the second at Left+2.
            iMaxWidth = iMaxWidth + 2 * Overlap;
            foreach (var e in this)
            {
                e.MoveTo(new PointF(Left + (iMaxWidth - e.Size.Width) / 2, Top + iCurrentHeight));
                iCurrentHeight += e.Size.Height + gap;
                // Gap is added only after the first child; clearing it keeps the later children
                // touching each other.
                gap = 0;
            }
            this.Size = new SizeF(iMaxWidth, iCurrentHeight);
        }

        public override void MoveTo(PointF location)
        {
            SizeF move = new SizeF(location.X - m_location.X, location.Y - m_location.Y);
            m_location = location;
            foreach (var e in this)
            {
                e.MoveTo(e.Location + move);
            }
        }
    }

    public class FlowDivElement : FlowStackElement
    {
        protected override float Gap { get { return 3; } }
        protected override float Overlap { get { return 2; } }

        public override void Draw(Graphics g)
        {
            base.Draw(g);
            if (this.Count > 0)
            {
                using (var pen = new Pen(this.Format.textcolor, 1))
                {
                    g.DrawLine(pen, new PointF(Left, m_CenterLine + Top), new PointF(Left + Size.Width, m_CenterLine + Top));
                }
            }
        }

        public override void Layout(FlowLayout l)
        {
            base.Layout(l);
            // The bar sits midway in the gap under the first child. An empty stack has no first
            // child and draws no bar, so it is skipped here.
            if (this.Count > 0)
            {
                m_CenterLine = this[0].Size.Height + Gap / 2;
            }
        }

        public override LineAlignment PreferedAlignment
        {
            get
            {
                return LineAlignment.Center;
            }
        }
    }
}
