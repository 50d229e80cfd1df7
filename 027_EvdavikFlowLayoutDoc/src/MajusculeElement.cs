/*
 * Lays out a large character in Times New Roman at size 20, with optional elements stacked above
 * it (IndexTo) and below it (IndexFrom), and an optional element to its right (Vector). Layout
 * sizes every part, then places the centred column and the side element relative to the current
 * location. Later moves go through FlowElement.MoveTo, which shifts everything returned by
 * ChildElements by the same delta.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
namespace Evdavik.FlowLayoutDoc
{
    public class MajusculeElement : FlowElement
    {
        MajusculeMode m_mode;
        FlowTextElement m_majuscule;
        IFlowElement m_indexfrom;
        IFlowElement m_indexto;
        IFlowElement m_vector;

        public IFlowElement IndexFrom
        {
            get { return m_indexfrom; }
            set { m_indexfrom = value; }
        }

        public IFlowElement IndexTo
        {
            get { return m_indexto; }
            set { m_indexto = value; }
        }

        public IFlowElement Vector
        {
            get { return m_vector; }
            set { m_vector = value; }
        }

        public MajusculeElement(MajusculeMode mode, short majuscule)
        {
            this.m_mode = mode;
            this.m_majuscule = new FlowTextElement(((char)majuscule).ToString(), new CellFormat() { fontname = "Times New Roman", fontsize = 20 });
        }

        public override LineAlignment PreferedAlignment { get { return LineAlignment.Center; } }

        public override void Layout(FlowLayout l)
        {
            m_majuscule.Format.Parent = this.Format;
            m_majuscule.Layout(l);
            float iWidth = m_majuscule.Size.Width;
            float iHeight = m_majuscule.Size.Height;

            if (IndexFrom != null)
            {
                IndexFrom.Format.Parent = this.Format;
                IndexFrom.Layout(l);
                iWidth = Math.Max(iWidth, IndexFrom.Size.Width);
                iHeight += IndexFrom.Size.Height;
            }
            if (IndexTo != null)
            {
                IndexTo.Format.Parent = this.Format;
                IndexTo.Layout(l);
                iWidth = Math.Max(iWidth, IndexTo.Size.Width);
                iHeight += IndexTo.Size.Height;
            }
            // w0 and h0 keep the column size before Vector is added; they are used to centre the
            // column and to place Vector to its right.
            float w0 = iWidth, h0 = iHeight;
            if (Vector != null)
            {
                Vector.Format.Parent = this.Format;
                Vector.Layout(l);
                iWidth = iWidth + Vector.Size.Width;
                iHeight = Math.Max(iHeight, Vector.Size.Height);
            }
            // The column is centred vertically in the full height. With a 20x24 character, IndexTo
            // 8x10, IndexFrom 12x10 and Vector 30x50: w0 is 20, h0 is 44 and the size is 50x50.
            // The column starts 3 below Top, IndexTo sits at Left+6, the character at Top+13,
            // IndexFrom at Left+4 and Top+37, and Vector at Left+20, centred on the character at
            // Top+0.
            m_size = new SizeF(iWidth, iHeight);

            //placer la majuscule (élément 0)
            float majTop = Top + iHeight / 2 - h0 / 2;
            if (IndexTo != null)
            {
                IndexTo.MoveTo(new PointF(Left + w0 / 2 - IndexTo.Size.Width / 2, majTop));
                majTop += m_indexto.Size.Height;
            }
            m_majuscule.MoveTo(new PointF(Left + w0 / 2 - m_majuscule.Size.Width / 2, majTop));
            majTop += m_majuscule.Size.Height;
            if (IndexFrom != null)
            {
                IndexFrom.MoveTo(new PointF(Left + w0 / 2 - IndexFrom.Size.Width / 2, majTop));
            }
            if (Vector != null)
            {
                Vector.MoveTo(new PointF(Left + w0, m_majuscule.Top + m_majuscule.Size.Height / 2 - Vector.Size.Height / 2));
            }
        }

        public override void GetAlignment(AlignArg align)
        {
            switch (align.Origin)
            {
                case LineAlignment.Top:
                    align.Y = 0;
                    break;
                case LineAlignment.Bottom:
                    align.Y = this.Size.Height;
                    break;
                case LineAlignment.Center:
                    align.Y = this.Size.Height / 2;
                    break;
                case LineAlignment.Base:
                    // The base line is taken as three quarters of the height, not read from the
                    // parts.
                    align.Y = this.Size.Height * 3 / 4;
                    break;
                default:
                    align.Y = float.NaN;
                    break;
            }
        }

        public override IEnumerable<IFlowElement> ChildElements()
        {
            // The inherited Draw and MoveTo work over this list, in this order.
            var l = new List<IFlowElement>();
            l.Add(m_majuscule);
            if (IndexFrom != null) l.Add(IndexFrom);
            if (IndexTo != null) l.Add(IndexTo);
            if (Vector != null) l.Add(Vector);
            return l;
        }
    }
}
