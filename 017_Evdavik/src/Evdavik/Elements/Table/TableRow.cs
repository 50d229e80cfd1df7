/*
 * Holds one table row's cells and runs the row's share of table layout, drawing and export. Render
 * measures each cell against the ColumnWidths entry of the column it starts in and raises that
 * entry. CheckColumnSpan then widens columns for cells that span several, reading the widths
 * Render stored, so it must come after it. SetWidth gives cells the summed width of their columns,
 * and SetHeight gives all cells one height. Draw places cells left to right by width, and the HTML
 * and Excel writers step a column index by each cell's span.
 */
using System;
using System.Text;
using System.Drawing;
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;

namespace Evdavik.Elements.Table
{
    public class TableRow : TableItem
    {
        /// <summary>
        /// Cells in column order. A cell with colspan above one covers several columns but is a
        /// single entry here.
        /// </summary>
        public List<TableCell> cells;
        /// <summary>
        /// Lower bound for the row height computed in Render.
        /// </summary>
        public int minheight;
        private Size size;
        /// <summary>
        /// Bit set behind beginheader, endheader and keeptogether.
        /// </summary>
        private printflags pflags;

        public TableRow()
            : base()
        {
            cells = new List<TableCell>();
        }

        public int height { get { return size.Height; } }
        public int width { get { return size.Width; } }

        public void SetParent(TableDef parent)
        {
            this.parent = parent;
        }

        /// <summary>
        /// The parent is set before adding because the cell's frame fallback and first/last column
        /// checks read it.
        /// </summary>
        public TableCell AddCell(TableCell cell)
        {
            cell.SetParent(this);
            cells.Add(cell);
            return cell;
        }
        
        public TableCell AddCell()
        {
            TableCell cell = new TableCell();
            // When a style is registered as "empty", its properties are copied onto each new blank
            // cell.
            TableItem style = StyleCollection.Get["empty"];
            if (style != null)
                cell.CopyProperties(style);
            return AddCell(cell);
        }

        /// <summary>
        /// add a cell with a given string
        /// </summary>
        /// <param name="text">text of the cell (share)</param>
        /// <param name="isValue">is this cell a value, so we could do some sortings</param>
        public TableCell AddCell(string text, bool isValue = false)
        {
            return AddCell(new TableCell(text, isValue));
        }

        public TableCell AddCell(object value, string format)
        {
            return AddCell(new TableCell(value, format));
        }

        /// <summary>
        /// A row without a parent table counts as neither first nor last, so it takes no frame from
        /// a table.
        /// </summary>
        public bool IsLastRow { get { if (parent == null) return false; else return ((TableDef)parent).IsLastRow(this); } }
        public bool IsFirstRow { get { if (parent == null) return false; else return ((TableDef)parent).IsFirstRow(this); } }

        /// <summary>
        /// Compares references, so only this exact cell object matches. An empty row matches
        /// nothing.
        /// </summary>
        public bool IsFirstCell(TableCell cell)
        {
            if (cells.Count == 0) return false;
            return (cells[0] == cell);
        }
        public bool IsLastCell(TableCell cell)
        {
            if (cells.Count == 0) return false;
            return (cells[cells.Count - 1] == cell);
        }

        public override Pen TopFrame
        {
            get
            {
                // A pen set on the row wins. Otherwise only the first row takes the table's top
                // frame; other rows return null, which their cells then inherit.
                if (getProperty(CellProp.topframe, false) != null)
                    return (Pen)getProperty(CellProp.topframe, false);

                else if (parent != null && IsFirstRow)
                    return parent.TopFrame;
                else
                    return null;
            }
            set
            {
                base.TopFrame = value;
            }
        }

        public override Pen BottomFrame
        {
            get
            {
                // Mirrors TopFrame: only the last row takes the table's bottom frame.
                if (getProperty(CellProp.bottomframe, false) != null)
                    return (Pen)getProperty(CellProp.bottomframe, false);

                else if (parent != null && IsLastRow)
                    return parent.BottomFrame;
                else
                    return null;
            }
            set { base.BottomFrame = value; }
        }

        public void Draw(System.Drawing.Graphics g, Point pos)
        {
            // Each cell is drawn at the running X, which advances by that cell's current width, so
            // a spanning cell pushes later cells along by its whole width.
            for (int i = 0; i < cells.Count; i++)
            {
                cells[i].Draw(g, pos);
                pos.X += cells[i].width;
            }
        }

        /// <summary>
        /// A colspan of 1 or less counts as one column, e.g. colspans 1, 3 and 0 give 5.
        /// </summary>
        public int ColCount()
        {
            int count = 0;
            foreach (TableCell c in cells)
                count += (c.colspan > 1 ? c.colspan : 1);
            return count;
        }

        public Size Render(Graphics g, ref ColumnWidths widths)
        {
            // Width is rebuilt from the cells, and height starts from minheight.
            size = new Size(0, minheight);

            if (cells.Count > 0)
            {
                Size sz;
                int w = 0, mh = minheight;
                for (int i = 0; i < cells.Count; i++)
                {
                    // Spanning cells are measured against a fresh width entry, so they change no
                    // single column's realwidth. CheckColumnSpan handles them afterwards.
                    if (cells[i].cspan() == 1)
                        sz = cells[i].Render(g, widths[w]);
                    else
                        sz = cells[i].Render(g, new TableColumnWidth());
                    // w is the column index, so after a span of 2 the next cell reads the entry
                    // two columns further on.
                    w += cells[i].cspan();
                    size.Width += sz.Width;
                    // E.g. minheight 20 and cell heights 18 and 25 give 25, which SetHeight then
                    // pushes to every cell.
                    mh = Math.Max(mh, sz.Height);
                }
                SetHeight(mh);
            }

            return size;
        }

        /// <summary>
        /// For each spanning cell wider than the summed realwidth of its columns, the shortfall
        /// goes to the first column it covers.
        /// </summary>
        public void CheckColumnSpan(Graphics g, ref ColumnWidths widths)
        {
            if (cells.Count > 0)
            {
                int totalWidth = 0;
                int index = 0;
                for (int i = 0; i < cells.Count; i++)
                {
                    if (cells[i].cspan() > 1)
                    {
                        // E.g. a cell 100 wide over columns of 40 and 30 is 30 short. Without a
                        // maxwidth the first column grows to 70 and the span to 100.
                        totalWidth = widths.RealWidth(index, cells[i].cspan());
                        if (totalWidth < cells[i].width)
                        {
                            // The column is picked by the column index where this cell starts.
                            if (widths[index].maxwidth > 0 && widths[index].maxwidth <= widths[index].realwidth + cells[i].width - totalWidth)
                            {
                                // Growing the first column would reach its maxwidth, so it is
                                // capped there. The cell is then re-rendered to wrap within the
                                // span's new total, which can make it, and so the row, taller.
                                widths[index].realwidth = widths[index].maxwidth;
                                TableColumnWidth w = new TableColumnWidth();
                                w.fixedwidth = widths.RealWidth(index, cells[i].cspan());
                                cells[i].Render(g, w);
                                SetHeight(Math.Max(size.Height, cells[i].height));
                            }
                            else
                                widths[index].realwidth += cells[i].width - totalWidth;
                        }
                    }
                    // Stepping by the span keeps index on the column where the next cell starts.
                    index += cells[i].cspan();
                }
            }
        }

        /// <summary>
        /// Spanning cells take the summed width only when includecolspan is set; otherwise they
        /// keep their rendered width. The row width counts the covered columns either way.
        /// </summary>
        public void SetWidth(ref ColumnWidths widths, bool includecolspan)
        {
            size.Width = 0;
            int index = 0;
            for (int i = 0; i < cells.Count; i++)
            {
                if (cells[i].cspan() <= 1 | includecolspan)
                    cells[i].SetWidth(widths.RealWidth(index, cells[i].cspan()));
                // Every covered column adds to the row width, so a spanning cell adds its full
                // span.
                size.Width += widths.RealWidth(index, cells[i].cspan());
                index += cells[i].cspan();
            }
        }
        /// <summary>
        /// Every cell receives the row height. A cell whose fixedheight differs throws here.
        /// </summary>
        public void SetHeight(int height)
        {
            size.Height = height;
            for (int i = 0; i < cells.Count; i++)
            {
                cells[i].SetHeight(size.Height);
            }

        }

        public string HtmlString(ColumnWidths widths)
        {
            StringBuilder sb = new StringBuilder();
            // Row style goes on the tr. Each cell writes its own td with the width of the column
            // it starts in.
            sb.AppendFormat("\t<tr{0}>\r\n", HtmlStyle(false));
            int index = 0;
            for (int i = 0; i < cells.Count; i++)
            {
                // The width is the largest of min, fixed and real width, e.g. min 40, fixed 0,
                // real 55 gives 55; widths is indexed by column, not by cell position.
                sb.Append(cells[i].HtmlString(Math.Max(Math.Max(widths[index].minwidth, widths[index].fixedwidth), widths[index].realwidth)));
                index += cells[i].cspan();
            }

            sb.Append("\t</tr>\r\n");
            return sb.ToString();
        }

        /// <summary>
        /// Produces the same markup as HtmlString but appends it straight to ho, with LF line ends
        /// on the row tags.
        /// </summary>
        public void CreateHTML(HtmlOutput ho, ColumnWidths widths)
        {
            ho.htmltext.AppendFormat("\t<tr{0}>\n", HtmlStyle(false));
            int index = 0;
            for (int i = 0; i < cells.Count; i++)
            {
                cells[i].CreateHTML(Math.Max(Math.Max(widths[index].minwidth, widths[index].fixedwidth), widths[index].realwidth), ho);
                index += cells[i].cspan();
            }
            ho.htmltext.Append("\t</tr>\n");

        }

        /// <summary>
        /// Sets the right frame of every cell except the last, drawing lines between cells. The
        /// last cell keeps its own right edge, and a row with fewer than two cells is left
        /// unchanged.
        /// </summary>
        public void setInnerVertical(Pen pen)
        {
            if (cells.Count > 1)
                for (int i = 0; i <= cells.Count - 2; i++)
                    cells[i].RightFrame = pen;
        }

        /// <summary>
        /// A cell counts as set when its RightFrame getter returns a pen. That includes the
        /// getter's fallback lookup, not only a pen set on the cell.
        /// </summary>
        public void setInnerVerticalIfNotSet(Pen pen)
        {
            if (cells.Count > 1)
                for (int i = 0; i <= cells.Count - 2; i++)
                    if (cells[i].RightFrame == null)
                        cells[i].RightFrame = pen;
        }

        /// <summary>
        /// Each value is a separate bit, so the three flags combine in pflags.
        /// </summary>
        private enum printflags
        {
            beginheader = 1,
            endheader = 2,
            keeptogether = 4
        }

        public bool beginheader
        {
            get { return (pflags & printflags.beginheader) != 0; }
            set
            {
                if (value)
                    pflags |= printflags.beginheader;
                else
                    pflags &= ~printflags.beginheader;
            }
        }

        public bool endheader
        {
            get { return (pflags & printflags.endheader) != 0; }
            set
            {
                if (value)
                    pflags |= printflags.endheader;
                else
                    pflags &= ~printflags.endheader;
            }
        }

        /// <summary>
        /// Setting changes both flags. Reading is true only when both are set, so a row with just
        /// one of them is not a header.
        /// </summary>
        public bool isheader
        {
            set { beginheader = value; endheader = value; }
            get { return (beginheader && endheader); }
        }

        public bool keeptogether
        {
            get { return (pflags & printflags.keeptogether) != 0; }
            set
            {
                if (value)
                    pflags |= printflags.keeptogether;
                else
                    pflags &= ~printflags.keeptogether;
            }
        }

        /// <summary>
        /// The separator goes only between cells, e.g. "a" and "b" with ';' give "a;b". An empty
        /// row gives an empty string.
        /// </summary>
        public string TextString(char separator)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < cells.Count; i++)
            {
                sb.Append(cells[i].text);
                if (i < cells.Count - 1)
                    sb.Append(separator);
            }
            return sb.ToString();
        }

        public override void ExportExcel(Excel.Range range) {
            base.ExportExcel(range);
            // 1-based column counter. RCtoA1 receives the 0-based offset pos - 1 inside range.
            int pos = 1;
            for (int i = 0; i < cells.Count; i++) {
                Excel.Range cellrange;
                // A spanning cell's covered columns are merged into one Excel cell. E.g. colspans
                // 2 then 1 use offsets 0 to 1 and then offset 2.
                if (cells[i].colspan > 1) {
                    cellrange = range.Range[excelexport.RCtoA1(0, pos - 1), excelexport.RCtoA1(0, pos - 1 + cells[i].colspan - 1)];
                    cellrange.Merge(null);
                    pos += cells[i].colspan;
                } else {
                    cellrange = range.Range[excelexport.RCtoA1(0, pos - 1), excelexport.RCtoA1(0, pos - 1)];
                    pos++;
                }
                // A currency set on the row replaces each cell's own before export. Without one,
                // each cell keeps its setting.
                if (CurrencyFormat != null) cells[i].CurrencyFormat = CurrencyFormat;
                cells[i].ExportExcel(cellrange);
            }

            ExportExcelBorder(range);
        }

        public teldarel.common.currency CurrencyFormat { get; set; }
        /// <summary>
        /// Finds the cell under x offset pos by summing cell widths. A pos exactly on a boundary
        /// belongs to the left cell, and one past the row's total width gives null. The returned
        /// point holds the cell index, not the column index.
        /// </summary>
        public TableCellPos CellFromPoint(int pos, int row)
        {
            int width = 0;
            for (int i = 0; i < cells.Count; i++)
            {
                width += cells[i].width;
                if (width >= pos)
                    return new TableCellPos(cells[i], new Point(i, row));
            }
            return null;
        }

    }//end of class TableRow

}
