/*
 * Wraps one inner element in a frame that adds space around it. Padding holds the four amounts of
 * space. FrameElement lays out the inner element, takes its size plus that space, and keeps the
 * inner element offset by the left and top space. Subclasses assign m_framespace; SetSize, Replace
 * and base-line alignment read it directly, while MoveTo treats null as no offset.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class Padding
    {
        public float left, top, right, bottom;

        public float horizontal { get { return left + right; } }
        public float vertical { get { return top + bottom; } }
        public SizeF LocationOffset { get { return new SizeF(left, top); } }
        public SizeF SizeOffset { get { return new SizeF(horizontal, vertical); } }
        /// <summary>
        /// Write-only shortcut that sets all four sides to one value.
        /// </summary>
        public float all { set { left = top = right = bottom = value; } }
    }

    public class FrameElement : FlowElement
    {
        protected IFlowElement m_inside;
        protected Padding m_framespace;

        public FrameElement(IFlowElement inside)
        {
            this.m_inside = inside;
        }

        /// <summary>
        /// The new element is placed at the inner offset, but the frame size is not recomputed
        /// until the next Layout.
        /// </summary>
        public void Replace(IFlowElement newElement)
        {
            newElement.MoveTo(this.Location + m_framespace.LocationOffset);
            m_inside = newElement;
        }

        protected void SetSize()
        {
            m_size = m_inside.Size + m_framespace.SizeOffset;
            m_inside.MoveTo(this.Location + m_framespace.LocationOffset);
        }

        public override IEnumerable<IFlowElement> ChildElements()
        {
            return new IFlowElement[] { m_inside };
        }

        public override LineAlignment PreferedAlignment
        {
            get { return m_inside.PreferedAlignment; }
        }

        public override void Layout(FlowLayout l)
        {
            m_inside.Layout(l);
            SetSize();
        }

        public override void Draw(Graphics g)
        {
            DrawBackground(g);
            m_inside.Draw(g);
        }

        public override void MoveTo(PointF location)
        {
            // base.MoveTo shifts the inner element by the delta, and the next call then pins it to
            // the exact inner offset.
            base.MoveTo(location);
            m_inside.MoveTo(location + (m_framespace == null ? SizeF.Empty : m_framespace.LocationOffset));
        }

        public override void GetAlignment(AlignArg arg)
        {
            switch (arg.Origin)
            {
                case LineAlignment.Top:
                    arg.Y = 0;
                    break;
                case LineAlignment.Bottom:
                    arg.Y = this.Size.Height;
                    break;
                case LineAlignment.Center:
                    arg.Y = this.Size.Height / 2;
                    break;
                case LineAlignment.Base:
                    // The base line is the inner element's base line pushed down by the top space:
                    // an inner base line of 10 with top 2 gives 12.
                    m_inside.GetAlignment(arg);
                    arg.Y += m_framespace.top;
                    break;
                default:
                    arg.Y = float.NaN;
                    break;
            }
        }
    }
}
