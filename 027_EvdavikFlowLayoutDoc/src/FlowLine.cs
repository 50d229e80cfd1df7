/*
 * Arranges a line's elements left to right and aligns them vertically on a shared reference.
 * Layout measures the line's own font to get its baseline and center, lays out each child, and
 * moves it so the child's preferred alignment point meets the same point of the line. If any child
 * ends up above or left of the line's origin, the whole row is shifted back, and the line's size
 * becomes the children's bounding box. SplitAt breaks a too-wide line into the part that fits and
 * a returned remainder, and Join and Replace edit the list during rewrapping.
 */
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowLine : List<IFlowElement>, IFlowElement
    {
        /// <summary>
        /// Baseline distance from the line's top, taken from the line's font and raised by any
        /// downward shift in Layout; GetAlignment reads it.
        /// </summary>
        float m_BaseLine;
        protected float m_CenterLine;
        public string ToolTip { get; set; }
        public string Name { get; set; }
        SizeF m_size;

        CellFormat m_cf;
        protected PointF m_location;

        public FlowLine() : base()
        {
            m_cf = new CellFormat();
        }

        public override string ToString()
        {
            List<string> items = new List<string>();
            foreach (var item in this)
            {
                items.Add(item.ToString());
            }

            return string.Join(" ", items.ToArray());
        }


        public IEnumerable<IFlowElement> ChildElements()
        {
            return this;
        }

        public virtual void Layout(FlowLayout l)
        {
            // Running x offset from the line's left edge; each element adds its width plus a
            // 2-unit gap.
            float offs = 0;

            PointF pos = Location;
            float yorigin = Location.Y;
            FontMetrics fm = new FontMetrics(this.Format.Font);
            fm.Update(l.g);
            m_BaseLine = fm.Baseline;
            m_CenterLine = fm.Center;

            AlignArg align = new AlignArg(l);

            foreach (var element in this)
            {
                element.Layout(l);

                align.Origin = element.PreferedAlignment;


                GetAlignment(align);
                float orgOff = align.Y;

                // Example: a line baseline of 12 and a larger-font child with baseline 15 give y =
                // top + 12 - 15, placing the child 3 units above the line's top.
                element.GetAlignment(align);
                float eltOff = align.Y;


                element.MoveTo(new PointF(offs + Location.X, yorigin + orgOff - eltOff));


                offs += element.Size.Width + 2;
            }

            RectangleF brect = SFlowElement.BoundingRectangle(this);
            SizeF offSize = SizeF.Empty;


             // In that example the bounding box starts 3 units above Top, so every child moves
             // down by 3 and the baseline and center lines move with them, which keeps the
             // alignment.
             if (brect.Top < Top)
            {
                m_BaseLine -= (brect.Top - Top);
                m_CenterLine -= (brect.Top - Top);
                offSize.Height = -(brect.Top - Top);
            } 

            if (brect.Left < Left)
            {
                offSize.Width = -(brect.Left - Left);
            }

            // Comparing with Empty skips the pass when nothing lies above or left of the origin.
            if (offSize != SizeF.Empty)
            {
                foreach (var item in this)
                {
                    SFlowElement.MoveBy(item, offSize);
                }
            }

            // The line's size is the children's bounding box measured before the shift; moving the
            // children does not change it.
            Size = brect.Size;
        }

        public void GetAlignment(AlignArg align)
        {
            // Gives the distance from the line's top to the requested reference; Bottom uses Size,
            // which holds the value left by the last completed Layout, and an unknown origin gives
            // NaN.
            switch (align.Origin)
            {
                case LineAlignment.Top:
                    align.Y = 0;
                    break;
                case LineAlignment.Bottom:
                    align.Y = Size.Height;
                    break;
                case LineAlignment.Center:
                    align.Y = m_CenterLine;
                    break;
                case LineAlignment.Base:
                    align.Y = m_BaseLine;
                    break;
                default:
                    align.Y = float.NaN;
                    break;
            }
        }

        /// <summary>
        /// In case the array to wide for the layout, break the element in two, and leave in the original array the element that fits in the layout width
        /// </summary>
        /// <param name="l"></param>
        /// <param name="width"></param>
        /// <returns>The element that do not fits in the layout width</returns>
        public FlowLine SplitAt(FlowLayout l, float width)
        {
            // Returns null when the line already fits; otherwise elements are scanned against a
            // shrinking budget, so widths 40, 50 and 30 against 100 leave 60 and then 10, and the
            // break happens at the third element.
            if (Size.Width <= width)
                return null;


            float remaining = width;

            for (int i = 0; i < Count; i++)
            {
                if (this[i].Size.Width >= remaining)
                {

                    // A text element at the start is split against the whole width; on success
                    // this line keeps only the shortened text, and the cut tail plus all later
                    // elements move to the returned line; if it cannot be split, its width is
                    // charged and the scan continues.
                    if (i == 0 && this[i] is FlowTextElement)
                    {
                        FlowTextElement ft = (FlowTextElement)this[i];
                        FlowTextElement ftbis = ft.SplitAt(l, width);
                        if (ftbis != null)
                        {
                            var res = new FlowLine() as FlowLine;
                            res.Add(ftbis as IFlowElement);
                            for(int k = 1; k<Count;k++)
                            {
                                res.Add(this[k]);
                            }

                            this.RemoveRange(1, Count - 1);
                            return res;
                        }
                        else
                            remaining -= this[i].Size.Width;
                    }
                    else
                    {
                        FlowLine res;
                        // A later text element is split against what is left of the budget, and
                        // its head stays on this line.
                        if (this[i] is FlowTextElement)
                        {
                            FlowTextElement ft = (FlowTextElement)this[i];
                            FlowTextElement ftbis = ft.SplitAt(l, remaining);
                            if (ftbis != null)
                            {
                                res = new FlowLine() as FlowLine;
                                res.Add(ftbis as IFlowElement);
                                for(int k = i+1; k <Count; k++)
                                {
                                    res.Add(this[k]);
                                }
                                this.RemoveRange(i+1, Count - (i+1));

                                return res;
                            }
                        }

                        // When the overflowing element is not text or cannot be split, it and
                        // everything after it move whole to the returned line.
                        res = new FlowLine() as FlowLine;


                        for (int k = i; k < Count; k++)
                        {
                            res.Add(this[k]);
                        }

                        this.RemoveRange(i, Count - i);
                        return res;
                    }
                }
                else
                {
                    remaining -= this[i].Size.Width;
                }
            }

            // Reached when no single element meets the remaining budget; the line is left
            // unchanged.
            return null;
        }

        public void Join(FlowLine line)
        {
            // Appends the other line's elements after this line's own; the other line keeps its
            // elements, and its location and size are not merged.
            this.AddRange(line);
        }



        public bool Replace(IFlowElement oldElement, IFlowElement newElement)
        {
            // Elements are compared by reference and only the first occurrence is replaced; the
            // method returns false when the old element is absent.
            for (int i = 0; i < Count; i++)
            {
                if (this[i] == oldElement)
                {
                    this[i] = newElement;
                    return true;
                }
            }
            return false;
        }

        public virtual void Draw(Graphics g)
        {
            // The line's rectangle is filled only when its format carries a brush property, and
            // this happens before the children are drawn so they paint on top.
            if (Format.GetProperty(CellProp.brush, false) != null)
            {
                var rect = new RectangleF(Location, Size);
                g.FillRectangle(Format.brush, rect);
            }

            foreach (var item in this)
            {
                item.Draw(g);
            }
        }

        public PointF Location => this.m_location;



        /// <summary>
        /// Move this line and all the elements to the new position.
        /// The position is given as an absolute position for the newly computed position of this first one.
        /// </summary>
        /// <param name="location"></param>
        public virtual void MoveTo(PointF location)
        {
            // Children move by the difference from the old location rather than to absolute
            // points, so their arrangement within the line is kept whether the line is moved
            // before or after Layout.
            SizeF diff = new SizeF(location.X - m_location.X, location.Y - m_location.Y);
            {
                foreach (var item in this)
                {
                    SFlowElement.MoveBy(item, diff);
                }
                m_location = location;
            }
        }

        public float Top => m_location.Y;

        public float Left => m_location.X;

        public SizeF Size { get => m_size; set => m_size = value; }
        public CellFormat Format { get => m_cf; set => m_cf = value; }
        public virtual LineAlignment PreferedAlignment { get => LineAlignment.Top; }
    }
}
