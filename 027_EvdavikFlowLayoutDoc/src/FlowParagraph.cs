/*
 * Wraps text as a vertical stack of lines. Layout lays out each line below the previous one, and
 * when a layout width is enforced it splits an overlong line and inserts the remainder as the next
 * line, which the same loop then lays out and may split again. Reset undoes this by joining all
 * lines into the first. The paragraph's size is the widest line by the sum of the line heights.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
    /// <summary>
    /// A paragraph is built with a list of flowlines
    /// </summary>
    public class FlowParagraph : List<FlowLine>,IFlowElement
    {
        PointF m_location;
        SizeF m_size;
        public string ToolTip { get; set; }
        CellFormat m_cf;

        public FlowParagraph() : base()
        {
            m_cf = new CellFormat();
            // Starting with one empty line gives the document's AddText and AddElement a line to
            // append to.
            this.Add(new FlowLine());
        }
        public string Name { get; set; }

        public override string ToString()
        {
            List<string> items = new List<string>();
            foreach (var item in this)
            {
                items.Add(item.ToString());
            }

            return string.Join("\n", items.ToArray());
        }


        public void NewLine()
        {
            this.Add(new FlowLine());
        }

        public IEnumerable<IFlowElement> ChildElements()
        {
            return this.Cast<IFlowElement>();
        }

        public bool IsEmpty { get { if (this.Count == 0) return true; if (this[0].Count == 0) return true; return false; } }

        public void Layout(FlowLayout l)
        {
            float yOffs = 0;
            float width = 0;
            for (int k = 0; k < Count; k++)
            {
                FlowLine line = this[k];
                // Links the line's format to the paragraph's format before the line measures its
                // font.
                line.Format.Parent = Format;
                // Lines keep their horizontal position and are stacked down from the paragraph's
                // top.
                line.MoveTo(new PointF(line.Left, Location.Y + yOffs));

                line.Layout(l);
                if (l.EnforcedWidth > 0)
                {
                    if (line.Size.Width > l.EnforcedWidth)
                    {
                        FlowLine other = line.SplitAt(l, l.EnforcedWidth);
                        if (other != null)
                        {
                            line.Layout(l); // On the first source line, as it have been modified
                            // Inserted right after the current line so the loop's next iteration
                            // lays it out and wraps it again if needed.
                            this.Insert(k + 1, other);
                        }
                    }
                }
                yOffs += line.Size.Height;
                width = Math.Max(line.Size.Width, width);
            }

            m_size = new SizeF(width, yOffs);
        }

        /// <summary>
        /// Reset the paragraph layout, combining all lines to a single one
        /// </summary>
        public void Reset()
        {
            // Relies on at least one line, which the constructor provides; with a single line
            // nothing is joined or removed.
            FlowLine line = this[0];
            for (int i = 1; i < Count; i++)
            {
                line.Join(this[i]);
            }
            this.RemoveRange(1, Count - 1);
        }

        public void Draw(Graphics g)
        {
            foreach (var line in this)
            {
                line.Draw(g);
            }

        }

        public PointF Location => this.m_location;

        public SizeF Size => this.m_size;

        public float Top => m_location.Y;

        public float Left => m_location.X;

        public void MoveTo(PointF location)
        {
            foreach (FlowLine line in this)
            {
                // Every line is moved to the same point; Layout later stacks them using their
                // heights.
                line.MoveTo(location);
            }
            m_location = location;
        }

        public CellFormat Format { get => m_cf; set => m_cf = value; }
        public virtual LineAlignment PreferedAlignment { get => LineAlignment.Top; }

        public void GetAlignment(AlignArg arg)
        {
            switch (arg.Origin)
            {
                case LineAlignment.Top:
                    arg.Y = 0;
                    break;
                case LineAlignment.Bottom:
                    arg.Y = Size.Height;
                    break;
                case LineAlignment.Center:
                    arg.Y = Size.Height / 2;
                    break;
                case LineAlignment.Base:
                    // No font metrics are used here: the baseline is approximated at three
                    // quarters of the height, so a paragraph 40 units high reports 30.
                    arg.Y = Size.Height * 3 / 4;
                    break;
                default:
                    arg.Y = float.NaN;
                    break;
            }
        }

    }
}
