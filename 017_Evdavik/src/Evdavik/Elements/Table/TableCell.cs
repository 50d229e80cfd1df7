/*
 * Lays out, paints and exports one table cell. TableCell holds the text, padding, alignment and
 * measured size. Render computes that size against a column width, and the row later overrides it
 * through SetWidth and SetHeight. Draw and TableCellDraw read that size, so drawing before layout
 * paints a zero-sized box. TableCellDraw pairs a cell with a Graphics and a top-left point, and
 * turns the cell's size, padding and alignment into rectangles and positions. Frame pens a cell
 * lacks fall back to its row, and the same cell can also write itself as an HTML td or into an
 * Excel range.
 */
using System;
using System.Drawing;
using System.Text;
using System.Web;
using Excel = Microsoft.Office.Interop.Excel;

namespace Evdavik.Elements.Table
{
    /// <summary>
    /// Helper built for each draw call. Every rectangle and point it returns is absolute: the
    /// constructor's point plus the cell's current width and height.
    /// </summary>
    public class TableCellDraw
    {
        protected readonly TableCell m_cell;
        protected readonly PointF m_point;
        protected readonly Graphics g;

        public TableCellDraw(Graphics graphics, TableCell cell, PointF point) {
            m_cell = cell;
            m_point = point;
            g = graphics;
        }
        /// <summary>
        /// the graphics, where we should print on (it has no transformations)
        /// </summary>
        public Graphics graphics { get { return g; } }

        public PointF pos { get { return m_point; } }
        
        public RectangleF FullRectangle 
        {
            get { return new RectangleF(m_point.X, m_point.Y, m_cell.width, m_cell.height); }
        }

        /// <summary>
        /// full rectangle minus padding
        /// </summary>
        public RectangleF PaddedRectangle
        {
            get
            {
                // Padding is subtracted on both sides. A cell 100 wide at X 10 with left padding 3
                // and right padding 5 gives X 13 and width 92.
                return new RectangleF(m_point.X + m_cell.LeftPadding, m_point.Y + m_cell.TopPadding,
                    m_cell.width - m_cell.LeftPadding - m_cell.RightPadding,
                    m_cell.height - m_cell.TopPadding - m_cell.BottomPadding);
            }
        }

        /// <summary>
        /// Paints the fill first and then each frame line the cell resolves, so frames sit on top
        /// of the fill. A null pen skips that side.
        /// </summary>
        public void DrawBackground()
        {
            RectangleF rect = FullRectangle;
            // Without a brush nothing is painted at all, frames included.
            if(m_cell.brush == null) throw new InvalidOperationException("No Default Brush in Table");
            // The fill is one pixel wider and taller than the cell, so it also covers the pixel
            // column at Right and the pixel row at Bottom where those frame lines are drawn.
            g.FillRectangle(m_cell.brush, rect.X, rect.Y, rect.Width + 1, rect.Height + 1);
            

            if (m_cell.TopFrame != null)
                g.DrawLine(m_cell.TopFrame, rect.X, rect.Y, rect.Right, rect.Y);

            if (m_cell.LeftFrame != null)
                g.DrawLine(m_cell.LeftFrame, rect.X, rect.Y, rect.X, rect.Bottom);

            if (m_cell.RightFrame != null)
                g.DrawLine(m_cell.RightFrame, rect.Right, rect.Y, rect.Right, rect.Bottom);

            if (m_cell.BottomFrame != null)
                g.DrawLine(m_cell.BottomFrame, rect.X, rect.Bottom, rect.Right, rect.Bottom);
        }

        /// <summary>
        /// draws the text of the cell
        /// </summary>
        public void DrawText()
        {
            //now draw the text
            RectangleF paddedrect = PaddedRectangle;
            // Text wraps and aligns inside the padded rectangle, using the same alignment mapping
            // as AlignedInnerPosition. The format, font and brush are created for this call and
            // disposed right after.
            using (StringFormat format = new StringFormat())
            {
            format.Alignment = m_cell.StringAlign();
            format.LineAlignment = m_cell.LineAlign();
            
            using (SolidBrush b = new SolidBrush(m_cell.textcolor))
            using (Font f = m_cell.font())
                g.DrawString(m_cell.text, f, b, paddedrect, format);
            }
        }

        /// <summary>
        /// Returns the top-left point for a block of size inner inside the padded rectangle under
        /// the cell's alignment. E.g. padded X 10 and width 100 with inner width 40: Near gives 10,
        /// Center gives 10 + 30 = 40, Far gives 110 - 40 = 70. A block larger than the rectangle
        /// lands left of or above it under Center or Far.
        /// </summary>
        public PointF AlignedInnerPosition(SizeF inner)
        {
            PointF pos = new PointF();
            RectangleF rect = PaddedRectangle;
            switch (m_cell.StringAlign())
            {
                case StringAlignment.Near:
                    pos.X = rect.X; break;
                case StringAlignment.Center:
                    pos.X = rect.X + (rect.Width - inner.Width) / 2; break;
                case StringAlignment.Far:
                    pos.X = rect.Right - inner.Width; break;
            }
            
            switch (m_cell.LineAlign())
            {
                case StringAlignment.Near:
                    pos.Y = rect.Y; break;
                case StringAlignment.Center:
                    pos.Y = rect.Y + (rect.Height - inner.Height) / 2; break;
                case StringAlignment.Far:
                    pos.Y = rect.Bottom - inner.Height; break;
            }
            
            return pos;
        }

        /// <summary>
        /// Moves the Graphics origin to the cell corner so content can use cell-relative
        /// coordinates. ResetOrigin undoes exactly this shift and must follow before the Graphics
        /// is used for other cells.
        /// </summary>
        public void TranslateOrigin()
        {
            g.TranslateTransform(m_point.X, m_point.Y);
        }

        public void ResetOrigin()
        {
            g.TranslateTransform(- m_point.X, - m_point.Y);
        }
    }

    /// <summary>
    /// A cell of a TableRow. Its size field holds the width and height that Render measures and the
    /// row's SetWidth and SetHeight later overwrite.
    /// </summary>
    public class TableCell : TableItem
    {
        protected Size size;
        public string text;
        /// <summary>
        /// the clicked link (only with button type table item)
        /// </summary>
        public object link;
        public int fixedheight;
        public int colspan;


        public delegate void ClickedHandler(object link);
        public event ClickedHandler Clicked;

        /// <summary>
        /// Raises Clicked with this cell's own link. The overload below passes a link chosen by the
        /// caller instead.
        /// </summary>
        public virtual void OnClicked() {
            if (Clicked != null)
                Clicked(link);
        }
        public void OnClicked(object link) {
            if (Clicked != null)
                Clicked(link);
        }

        public bool IsValue { get; set; }

        public teldarel.common.currency CurrencyFormat { get; set; }
        public object Value { get; set; }
        public string Format { get; set; }
        /// <summary>
        /// A value of 0 or more makes the cell a sort button (see IsSortButton); -1 means it is not
        /// one.
        /// </summary>
        public int SortOption { get; set; } = -1;


        public TableCell()
        	:base()
        {
            text = "";
            colspan = 1;
            SortOption = -1;
        }

        public TableCell(string text, bool isValue = false)
            : base()
        {
            // Null text becomes empty, so measuring, HtmlString and ExportExcel can always call
            // string methods on it.
            this.text = text ?? string.Empty;
            colspan = 1;
            SortOption = -1;
            IsValue = isValue;
        }

        /// <summary>
        /// The text is the value run through a composite format. E.g. 3.5 with "N2" gives "3.50" in
        /// a culture that uses a dot. Value and Format are kept so ExportExcel can write the raw
        /// value instead of the text.
        /// </summary>
        public TableCell(object value, string format)
            :this(string.Format("{0:" + format + "}", value))
        {
            Format = format;
            Value = value;
            IsValue = true;
        }

        public bool IsSortButton { get { return SortOption >= 0; } }

        /// <summary>
        /// Maps the horizontal part of align: centre positions give Center, right positions give
        /// Far, and left or any other value gives Near.
        /// </summary>
        public StringAlignment StringAlign() {
            switch (align) {
                case System.Drawing.ContentAlignment.BottomCenter:
                case System.Drawing.ContentAlignment.MiddleCenter:
                case System.Drawing.ContentAlignment.TopCenter:
                    return StringAlignment.Center;

                case System.Drawing.ContentAlignment.BottomRight:
                case System.Drawing.ContentAlignment.MiddleRight:
                case System.Drawing.ContentAlignment.TopRight:
                    return StringAlignment.Far;

                default:
                    return StringAlignment.Near;
            }
        }

        /// <summary>
        /// Maps the vertical part of align: middle positions give Center, bottom positions give
        /// Far, and top or any other value gives Near.
        /// </summary>
        public StringAlignment LineAlign()
		{
            switch (align)
            {
                case System.Drawing.ContentAlignment.MiddleCenter:
                case System.Drawing.ContentAlignment.MiddleLeft:
                case System.Drawing.ContentAlignment.MiddleRight:
                    return StringAlignment.Center;

                case System.Drawing.ContentAlignment.BottomCenter:
                case System.Drawing.ContentAlignment.BottomRight:
                case System.Drawing.ContentAlignment.BottomLeft:
                    return StringAlignment.Far;

                default:
                    return StringAlignment.Near;
            }
		}

		public int width { get { return size.Width; } }

		public void SetParent(TableRow parent)
		{
			this.parent = parent;
		}

        /// <summary>
        /// A cell without a parent row is neither first nor last. The cast expects the TableRow
        /// that SetParent stores.
        /// </summary>
        public bool IsLastColumn { get { return ((parent == null) ? false : ((TableRow)parent).IsLastCell(this)); } }
        public bool IsFirstColumn { get { return ((parent == null) ? false : ((TableRow)parent).IsFirstCell(this)); } }

        public override Pen LeftFrame
        {
            get
            {
                // A pen set on the cell itself wins. Only when there is none is the property read
                // again with IsFirstColumn as the second argument, so the fallback can differ
                // between the first column and the others.
                if (getProperty(CellProp.leftframe, false) != null)
                    return (Pen)getProperty(CellProp.leftframe, false);
                else
                    return (Pen)getProperty(CellProp.leftframe, IsFirstColumn);
            }
            set { base.LeftFrame = value; }
        }

        public override Pen RightFrame
        {
            get
            {
                // Same pattern as LeftFrame, with IsLastColumn as the second argument of the
                // fallback lookup.
                if (getProperty(CellProp.rightframe, false) != null)
                    return (Pen)getProperty(CellProp.rightframe, false);
                else
                    return (Pen)getProperty(CellProp.rightframe, IsLastColumn);
            }
            set { base.RightFrame = value; }
        }

        public override Pen TopFrame
        {
            // The row's TopFrame falls back to the table only for the first row. So a cell in an
            // inner row draws no top line unless the cell or its row sets one.
            get
            {
                //return the frame of the cell
                if (getProperty(CellProp.topframe, false) != null)
                    return (Pen)getProperty(CellProp.topframe, false);

                //else: return the frame of the row, or null if its not a valid row
                else
                    return (parent == null ? null : parent.TopFrame);
            }
            set { base.TopFrame = value; }
        }

        public override Pen BottomFrame
        {
            get
            {
                if (getProperty(CellProp.bottomframe, false) != null)
                    return (Pen)getProperty(CellProp.bottomframe, false);

                else
                    return (parent == null ? null : parent.BottomFrame);
            }
            set { base.BottomFrame = value; }
        }

        /// <summary>
        /// The background is drawn first so the text ends up on top of it.
        /// </summary>
        public virtual void DrawCell(TableCellDraw tcd)
        {
            tcd.DrawBackground();
            tcd.DrawText();
        }

        public virtual void Draw(Graphics g, Point pos)
        {
            DrawCell(new TableCellDraw(g, this, pos));
        }

        /// <summary>
        /// Measures the cell and stores the result in size. With a fixed column width the text
        /// wraps to that width minus padding, and only the height comes from measuring. Otherwise
        /// the text wraps to maxwidth when one is set, or is measured on a single line.
        /// </summary>
        public virtual Size Render(Graphics g, TableColumnWidth width)
        {
            using (Font f = font())
            {
                if (width.fixedwidth > 0)
                {
                    // Here the measured height is truncated to an int, while the other branch
                    // rounds it up first.
                    SizeF sz = g.MeasureString(text, f, new SizeF(width.fixedwidth - LeftPadding - RightPadding, int.MaxValue));
                    size = new Size(width.fixedwidth, (int)(sz.Height + TopPadding + BottomPadding));
                }
                else
                {
                    SizeF sz;
                    if (width.maxwidth > 0)
                        sz = g.MeasureString(text, f, new SizeF(width.maxwidth - LeftPadding - RightPadding, int.MaxValue));
                    else
                        sz = g.MeasureString(text, f);
                    // E.g. text measured 37.2 wide with padding 2 and 2 gives 38 + 4 + 1 = 43. A
                    // height of 15.1 with padding 1 and 1 gives 16 + 2 = 18.
                    size = new Size((int)(Math.Ceiling(sz.Width) + LeftPadding + RightPadding) + 1, (int)(Math.Ceiling(sz.Height) + TopPadding + BottomPadding));
                    // A cell narrower than the column is widened to it. The column then keeps the
                    // larger of the two, so each later cell in that column starts from the widest
                    // width measured so far.
                    if (size.Width < width.realwidth) size.Width = width.realwidth;
                    width.realwidth = Math.Max(width.realwidth, size.Width);
                }
            }

            return size;
        }

        public void SetWidth(int realwidth)
        {
			size.Width = realwidth;
		}

		/// <summary>
		/// A cell with a fixedheight accepts only that exact height. Because the row passes one
		/// height to all its cells, a row of any other height throws here.
		/// </summary>
		public void SetHeight(int minheight)
		{
            if ((fixedheight > 0) && (minheight != fixedheight))
				throw new InvalidOperationException("Cell-SetHeight Invalid Fixed Height");
			size.Height = minheight;
		}

		public virtual string HtmlString(int width)
		{
			StringBuilder sb = new StringBuilder();
			string szcolspan = string.Empty;
			// cspan never returns less than 1, so the attribute appears only for real spans.
			if (cspan() > 1)
                szcolspan = " colspan=\"" + cspan().ToString() + "\"";
			sb.AppendFormat("\t\t<td{0}{1} width={2}>", HtmlStyle(true), szcolspan, width.ToString());

			// Empty text is written as a non-breaking space rather than an empty element.
			if (text.Length == 0)
				sb.Append("&nbsp;");
			else
                sb.Append(HttpUtility.HtmlEncode(text).Replace("\r\n", "<br>").Replace("€", "&euro;"));
			sb.Append("</td>\r\n");
			return sb.ToString();
		}

        public int height { get { return size.Height; } }

		public virtual void CreateHTML(int width, HtmlOutput ho)
		{
            ho.htmltext.Append(HtmlString(width));
		}

		/// <summary>
		/// A colspan of zero or below counts as 1. Every layout, HTML and text loop advances its
		/// column index by this value.
		/// </summary>
		public int cspan()
		{
			return colspan <= 1 ? 1 : colspan;
		}

        /// <summary>
        /// Writes the cell in one of three ways. A currency value becomes a parsed number with a
        /// number format. A cell built from value and format gets its raw Value with Format.
        /// Anything else gets its text.
        /// </summary>
        public override void ExportExcel(Excel.Range range) {
            base.ExportExcel(range);
            // Excel breaks lines inside a cell on LF, so CRLF pairs are reduced to it.
            object usetext = text.Replace("\r\n", "\n");
            // A leading apostrophe makes Excel keep text that starts with "=" as a literal string
            // rather than a formula.
            if (usetext.ToString().StartsWith("=")) {
                usetext = "'" + usetext;
            }
            // The unit and currency text are stripped from the string, e.g. unit "EUR" turns
            // "1,200.50 EUR" into "1,200.50". The number format then shows the currency text after
            // a space.
            if (CurrencyFormat != null && CurrencyFormat.unit != "" && IsValue && !string.IsNullOrEmpty(usetext.ToString())) {
                usetext = usetext.ToString().Replace(" " + CurrencyFormat.unit, "");
                usetext = usetext.ToString().Replace(CurrencyFormat.unit, "");
                usetext = usetext.ToString().Replace(CurrencyFormat.text, "");
                usetext = usetext.ToString().Replace(" " + CurrencyFormat.text, "");
                range.NumberFormat = CurrencyFormat.FormatStringWithoutConversionWithoutUnit + " ";
                range.NumberFormat += "\"" + CurrencyFormat.text + "\"";

                double d;
                // If parsing fails, the stripped string is written as text, still under the
                // currency number format.
                if (double.TryParse(usetext.ToString(), out d)) usetext = d;
            } else if (Value != null && !string.IsNullOrEmpty(Format) && IsValue) {
                range.NumberFormat = Format;
                range.FormulaR1C1 = Value;
                ExportExcelBorder(range);
                return;
            }
            range.FormulaR1C1 = usetext;
			ExportExcelBorder(range);
		}
    }
}
