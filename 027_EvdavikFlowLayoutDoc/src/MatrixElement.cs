/*
 * Arranges a jagged array of cells as a grid. Layout lays out every cell and sets each column's
 * width and each row's height to the largest among its cells. It can optionally make all rows and
 * columns equal, then places each cell within its slot according to Alignment. Rows may differ in
 * length; a column's width comes only from the rows that reach it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Evdavik.FlowLayoutDoc
{
    public class MatrixElement : FlowElement
    {
        IFlowElement[][] m_cells;
        SizeMode m_sizemode;
        ContentAlignment m_alignment;

        public ContentAlignment Alignment
        {
            get { return m_alignment; }
            set { m_alignment = value; }
        }
        public SizeMode Sizemode
        {
            get { return m_sizemode; }
            set { m_sizemode = value; }
        }
        public IFlowElement[][] Cells
        {
            get { return m_cells; }
            set { m_cells = value; }
        }
        public override LineAlignment PreferedAlignment
        {
            get
            {
                return LineAlignment.Center;
            }
        }
        protected virtual float Gap { get { return 0; } }
        protected virtual float Overlap { get { return 0; } }

        public override void Layout(FlowLayout l)
        {
            var widths = new List<float>();
            float[] heights = new float[m_cells.Length];

            int iRow = 0;
            foreach (var row in m_cells)
            {
                int iCol = 0;
                foreach (var e in row)
                {
                    e.Layout(l);
                    // A column is added when a longer row first reaches it, so widths ends with as
                    // many entries as the longest row.
                    if (widths.Count <= iCol) widths.Add(0);
                    widths[iCol] = Math.Max(widths[iCol], e.Size.Width);
                    iCol++;
                    heights[iRow] = Math.Max(heights[iRow], e.Size.Height);
                }
                iRow++;
            }
            // Symmetric mode gives every row the tallest height and every column the widest width.
            // It needs at least one row and one column, since Max of an empty sequence throws.
            if (m_sizemode == SizeMode.symmetric)
            {
                float height = heights.Max();
                float width = widths.Max();
                for (int i = 0; i < heights.Length; i++)
                {
                    heights[i] = height;
                }
                for (int i = 0; i < widths.Count; i++)
                {
                    widths[i] = width;
                }
            }
            // Gap goes only between rows and between columns: two columns of 10 and 20 with Gap 3
            // give a width of 33.
            m_size = new SizeF(widths.Sum() + Gap * (widths.Count - 1), heights.Sum() + Gap * (heights.Length - 1));

            //appliquer alignement
            iRow = 0;
            // Placement starts at the current location, so cells get absolute coordinates; later
            // moves shift them through FlowElement.MoveTo and ChildElements.
            var fy = this.Location.Y;
            foreach (var row in m_cells)
            {
                int iCol = 0;
                float fx = this.Location.X;
                foreach (var e in row)
                {
                    float x = fx;
                    float y = fy;
                    switch (m_alignment)
                    {
                        case ContentAlignment.MiddleLeft:
                        case ContentAlignment.MiddleCenter:
                        case ContentAlignment.MiddleRight:
                            // Middle alignments add half the spare row height and bottom
                            // alignments add all of it; top alignments add nothing. A 10-high cell
                            // in a 30-high row moves down 10 when middle-aligned.
                            y += Math.Max(0, (heights[iRow] - e.Size.Height) / 2);
                            break;
                        case ContentAlignment.BottomLeft:
                        case ContentAlignment.BottomCenter:
                        case ContentAlignment.BottomRight:
                            y += Math.Max(0, heights[iRow] - e.Size.Height);
                            break;
                    }
                    switch (m_alignment)
                    {
                        case ContentAlignment.TopCenter:
                        case ContentAlignment.MiddleCenter:
                        case ContentAlignment.BottomCenter:
                            // The same rule applies across the column width for centre and right
                            // alignments.
                            x += Math.Max(0, (widths[iCol] - e.Size.Width) / 2);
                            break;
                        case ContentAlignment.TopRight:
                        case ContentAlignment.MiddleRight:
                        case ContentAlignment.BottomRight:
                            x += Math.Max(0, widths[iCol] - e.Size.Width);
                            break;
                    }
                    e.MoveTo(new PointF(x, y));
                    fx += widths[iCol++] + Gap;
                }
                fy += heights[iRow++] + Gap;
            }
        }

        /// <summary>
        /// Cells are yielded row by row and lazily, so each enumeration reads the current Cells
        /// array.
        /// </summary>
        public override IEnumerable<IFlowElement> ChildElements()
        {
            foreach (IFlowElement[] ar in m_cells)
            {
                foreach (IFlowElement e in ar)
                {
                    yield return e;
                }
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
                    // The base line is taken as three quarters of the height.
                    align.Y = this.Size.Height * 3 / 4;
                    break;
                default:
                    align.Y = float.NaN;
                    break;
            }
        }
    }
}
