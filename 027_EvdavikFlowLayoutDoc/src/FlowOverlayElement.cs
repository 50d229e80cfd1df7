/*
 * Stacks several flow elements on one spot so they overlap: every child is moved to the same
 * location, the composite takes the largest child size plus padding, and children draw in array
 * order, so later ones paint over earlier ones. The elements array must be assigned before any
 * move, layout or draw call.
 */
using System;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowOverlayElement : FlowElement
    {
        public IFlowElement[] elements;

        public FlowOverlayElement(CellFormat cf, bool wrapafter) : base(cf, wrapafter) { }

        public override void MoveTo(PointF location) { 
            foreach(IFlowElement e in elements) e.MoveTo(location);
            base.MoveTo(location);
        }

        public override void Layout(FlowLayout l)
        {
            SizeF max = new SizeF(0, 0);
            foreach (IFlowElement e in elements)
            {
                e.Layout(l);
                // Width and height are maximized separately, so children of 30x10 and 20x40 give
                // 30x40 before padding.
                max.Width = Math.Max(max.Width, e.Size.Width);
                max.Height = Math.Max(max.Height, e.Size.Height);
            }
            m_size = max + (SizeF)Format.Padding.Size;
        }

        public override void Draw(Graphics g){
            foreach (IFlowElement e in elements) e.Draw(g);
        }

        public override void GetAlignment(AlignArg align)
        {
            switch (align.Origin)
            {
                case LineAlignment.Top:
                    align.Y = 0;
                    break;
                case LineAlignment.Bottom:
                    align.Y = Size.Height;
                    break;
                case LineAlignment.Center:
                    align.Y = Size.Height / 2;
                    break;
                case LineAlignment.Base:
                    // The baseline is placed at three quarters of the height, so a height of 40
                    // gives 30.
                    align.Y = Size.Height * 3 / 4;
                    break;
                default:
                    // Any other origin yields NaN instead of a position.
                    align.Y = float.NaN;
                    break;
            }
        }
    }
}
