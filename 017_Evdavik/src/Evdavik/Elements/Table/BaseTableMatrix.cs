/*
 * Provides the abstract core of an editable table grid. Subclasses supply the cell values through
 * Rows, Columns, GetEditValue and SetEditValue. The base class wraps any position in a short-lived
 * TableCell view, whose value and property changes are routed back through the matrix as
 * CellChanging and CellChanged events. Row heights and column widths live in the Row and Column
 * collections, which renderprint uses to split the print area into page bands; the Page queries
 * return zero or false until renderprint has run. CreateTable turns a rectangle of cells into a
 * TableDef for HTML, tab-separated text or bitmap output.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Evdavik;
using System.Xml.Serialization;
using Evdavik.Formatting;

namespace Evdavik.Elements.Table
{
    public abstract class BaseTableMatrix
    {
        #region CellChangedArgs
        /// <summary>
        /// Carries the format object, its position and the property that changed; row-wide and
        /// column-wide events put -1 in the coordinate they do not use.
        /// </summary>
        public class CellChangedArgs
        {
            public CellFormat cf;
            public int row;
            public int column;
            public CellProp prop;

            public CellChangedArgs(CellFormat cf, int row, int column, CellProp prop)
            {
                this.cf = cf;
                this.row = row;
                this.column = column;
                this.prop = prop;
            }
        }
        #endregion CellChangedArgs

        #region TableCell
        /// <summary>
        /// A view of one matrix position that keeps no value of its own. It reads and writes
        /// through the owning matrix, and is built on the property table the matrix keeps for that
        /// cell together with the matrix's table format.
        /// </summary>
        public class TableCell : CellFormat
        {
            BaseTableMatrix m_matrix;
            int m_row;
            int m_column;
            #region constructors
            public TableCell(BaseTableMatrix m, int row, int column, System.Collections.Hashtable ht)
                : base(ht, m.tableformat)
            {
                m_matrix = m;
                m_row = row;
                m_column = column;
            }
            #endregion constructors
            public object Value
            {
                get
                {
                    return m_matrix.GetEditValue(m_row, m_column);
                }
                set
                {
                    if (value != m_matrix.GetEditValue(m_row, m_column))
                    {
                        // A change is written only if raising the changing notification completes.
                        // Any exception from the base class or a CellChanging handler vetoes it
                        // silently, so the stored value stays put and CellChanged is not raised.
                        bool accept = false;
                        try
                        {
                            OnPropertyChanging(CellProp.value, value);
                            accept = true;
                        }
                        catch (Exception)
                        {
                        }
                        if (accept == true)
                        {
                            m_matrix.SetEditValue(m_row, m_column, value);
                            this.OnPropertyChanged(CellProp.value);
                        }
                    }
                }
            }
            public CellEditor Editor
            {
                get
                {
                    return m_matrix.GetEditor(m_row, m_column);
                }
            }
            /// <summary>
            /// Turns the value into display text. Null gives an empty string, and double and float
            /// go through FormatString as a double number format when one is set, otherwise through
            /// ToString. DateTime uses the short date form. Any other type falls back to ToString,
            /// but throws if a FormatString is set for it.
            /// </summary>
            public virtual string StringValue()
            {
                object value = this.Value;
                if (value != null)
                {
                    if (value is double)
                    {
                        double v = (double)value;
                        return ((INumberFormat<double>)this.FormatString)?.Format(v, false) ?? v.ToString();
                    }
                    if (value is float)
                    {
                        float v = (float)value;
                        return ((INumberFormat<double>)this.FormatString)?.Format(v, false) ?? v.ToString();
                    }
                    if (value is DateTime)
                    {
                        DateTime v = (DateTime)value;
                        return v.ToShortDateString();
                    }
                }
                else
                {
                    return string.Empty;
                }

                if (this.FormatString != null)
                {
                    throw new System.InvalidOperationException(string.Format("FormatString not supported for type {0}", Value.GetType().Name));
                }
                return Value.ToString();
            }

            public override void SetProperty(CellProp key, object value)
            {
                // A property is stored only when it differs from the current local value, so
                // repeating an assignment raises no event.
                if (!Equals(value, this.GetProperty(key, false)))
                {
                    // The first local property asks the matrix to create the table for this
                    // position, so the matrix keeps it and later TableCell views of the same cell
                    // see it.
                    if (prop == null)
                    {
                        prop = m_matrix.CreatePropertyTable(m_row, m_column);
                    }
                    prop[key] = value;
                    this.OnPropertyChanged(key);
                }
            }

            public int row { get { return m_row; } }
            public int column { get { return m_column; } }
            /// <summary>
            /// X holds the column and Y the row, the order the Point indexer reads back.
            /// </summary>
            public System.Drawing.Point Location { get { return new System.Drawing.Point(m_column, m_row); } }
            /// <summary>
            /// Cell-level notification runs first, then the matrix-wide CellChanged event.
            /// </summary>
            public override void OnPropertyChanged(CellProp prop)
            {
                base.OnPropertyChanged(prop);
                m_matrix.OnCellChanged(this, prop);
            }

            public override void OnPropertyChanging(CellProp prop, object value)
            {
                base.OnPropertyChanging(prop, value);
                m_matrix.OnCellChanging(this, prop, value);
            }

            public BaseTableMatrix matrix { get { return m_matrix; } }

        }
        #endregion TableCell

        #region Event, On
        public class CellChangingArgs : CellChangedArgs
        {
            public object newvalue;
            public bool cancel;
            public CellChangingArgs(CellFormat cf, int row, int column, CellProp prop, object value)
                : base(cf, row, column, prop)
            {
                newvalue = value;
                cancel = false;
            }
        }

        public delegate void CellChangedHandler(CellChangedArgs c);
        public event CellChangedHandler CellChanged;

        /// <summary>
        /// Each On method raises its event only when a handler is attached, building a fresh
        /// argument object per call.
        /// </summary>
        public virtual void OnCellChanged(TableCell cell, CellProp prop)
        {
            if (CellChanged != null)
                CellChanged((new CellChangedArgs(cell, cell.row, cell.column, prop)));
        }

        public delegate void CellChangingHandler(CellChangingArgs c);
        public event CellChangingHandler CellChanging;

        public virtual void OnCellChanging(TableCell cell, CellProp prop, object value)
        {
            if (CellChanging != null) CellChanging((new CellChangingArgs(cell, cell.row, cell.column, prop, value)));
        }

        public delegate void RowChangedHandler(CellChangedArgs c);
        public event RowChangedHandler RowChanged;

        /// <summary>
        /// The entry is looked up in Row to get its index, and -1 stands for the column.
        /// </summary>
        public virtual void OnRowChanged(Column row, CellProp prop)
        {
            if (RowChanged != null) RowChanged((new CellChangedArgs(row, Row.IndexOf(row), -1, prop)));
        }

        public delegate void ColumnChangedHandler(CellChangedArgs c);
        public event ColumnChangedHandler ColumnChanged;

        public virtual void OnColumnChanged(Column column, CellProp prop)
        {
            if (ColumnChanged != null)
                ColumnChanged((new CellChangedArgs(column, -1, this.Column.IndexOf(column), prop)));
        }

        public delegate void ZoomChangedHandler(BaseTableMatrix m);
        public event ZoomChangedHandler ZoomChanged;

        public virtual void OnZoomChanged()
        {
            if (ZoomChanged != null) ZoomChanged(this);
        }

        public delegate void DimensionChangedHandler(BaseTableMatrix m);
        public event DimensionChangedHandler DimensionChanged;

        public virtual void OnDimensionChanged()
        {
            if (DimensionChanged != null) DimensionChanged(this);
        }
        #endregion Event, On

        /// <summary>
        /// Row and column metrics: rc backs Row, whose entries carry heights, and coc backs Column,
        /// whose entries carry widths; both use ColumnCollection.
        /// </summary>
        protected ColumnCollection rc;
        protected ColumnCollection coc;
        /// <summary>
        /// Table-wide format handed to every TableCell the indexer builds.
        /// </summary>
        protected CellFormat tableformat;
        protected float m_zoom;
        /// <summary>
        /// Print state: the requested area and, after renderprint, the first column and first row
        /// index of each page band.
        /// </summary>
        protected cellRectangle m_PrintArea;
        protected int[] m_printrows;
        protected int[] m_printcolumns;
        protected SizeF m_PageSize;
        public abstract int Rows { get; }
        public abstract int Columns { get; }
        protected abstract object GetEditValue(int row, int column);
        protected abstract void SetEditValue(int row, int column, object value);
        /// <summary>
        /// Defaults are zoom 1 and a 600 by 1000 page, in the same units as column widths and row
        /// heights.
        /// </summary>
        protected BaseTableMatrix()
        {
            rc = new ColumnCollection();
            coc = new ColumnCollection();
            tableformat = new CellFormat();
            m_zoom = 1.0f;
            m_PageSize = new SizeF(600.0f, 1000.0f);
        }

        protected int[] printrows { get { return m_printrows; } }
        protected int[] printcolumns { get { return m_printcolumns; } }

        /// <summary>
        /// Whole grid from (0,0), with width Columns and height Rows.
        /// </summary>
        protected cellRectangle FullArea { get { return new cellRectangle(new Rectangle(0, 0, Columns, Rows)); } }

        /// <summary>
        /// Origin-anchored area reaching the last row and the rightmost column that hold a non-null
        /// value; a grid with no values still yields a 1 by 1 area. It scans every cell, so cost
        /// grows with Rows times Columns.
        /// </summary>
        protected cellRectangle UsedArea
        {
            get
            {
                int mc = 0, mr = 0;
                for (int r = 0; r < Rows; r++)
                    for (int c = 0; c < Columns; c++)
                        if (GetEditValue(r, c) != null)
                        {
                            if (mc < c) mc = c; else c = mc;
                            mr = r;
                        }
                return new cellRectangle(new Rectangle(0, 0, mc + 1, mr + 1));
            }
        }

        /// <summary>
        /// Each read clips the stored area to the current grid size, then falls back to UsedArea
        /// when nothing is left, so printing without a set area covers the filled cells.
        /// </summary>
        public cellRectangle PrintArea
        {
            get
            {
                m_PrintArea.Intersect(Columns, Rows);
                return !m_PrintArea.IsEmpty ? m_PrintArea : UsedArea;
            }
            set { m_PrintArea = value; }
        }

        /// <summary>
        /// Assigning a page size repaginates at once through renderprint.
        /// </summary>
        public SizeF PageSize { get { return m_PageSize; } set { renderprint(value); } }

        /// <summary>
        /// True when a page band begins at this column, found by scanning the band starts from the
        /// last renderprint.
        /// </summary>
        public bool PageFirstColumn(int column)
        {
            if (PrintArea.IsEmpty) return false;
            if (m_printcolumns == null) return false;
            for (int i = 0; i < m_printcolumns.Length; i++) if (m_printcolumns[i] == column) return true;
            return false;
        }

        /// <summary>
        /// A column ends a page when it lies inside the print area and either the next column
        /// starts a new band or it is the last column of the area.
        /// </summary>
        public bool PageLastColumn(int column)
        {
            if (PrintArea.IsEmpty) return false;
            if (m_printcolumns == null) return false;

            if (column < PrintArea.cells.Left || column >= PrintArea.cells.Right) return false;
            if (PageFirstColumn(column + 1)) return true;
            return column == PrintArea.cells.Right - 1;
        }

        public bool PageFirstRow(int row)
        {
            if (PrintArea.IsEmpty) return false;
            if (m_printrows == null) return false;
            for (int i = 0; i < m_printrows.Length; i++) if (m_printrows[i] == row) return true;
            return false;
        }

        public bool PageLastRow(int row)
        {
            if (PrintArea.IsEmpty) return false;
            if (m_printrows == null) return false;
            if (row < PrintArea.cells.Top || row >= PrintArea.cells.Bottom) return false;
            if (PageFirstRow(row + 1)) return true;
            return row == PrintArea.cells.Bottom - 1;
        }

        /// <summary>
        /// Returns the cell range of one page, numbering pages across column bands first. With
        /// column bands starting at 0 and 2, page 3 is column band 1 in row band 1. The last band
        /// in each direction reaches the right or bottom edge of the print area. Pages outside 0 to
        /// PageCount-1 give Rectangle.Empty.
        /// </summary>
        public Rectangle PageArea(int page)
        {
            Rectangle r = Rectangle.Empty;
            if (page >= 0 && page < PageCount())
            {
                int cols = PageColumnCount();
                r.X = m_printcolumns[page % cols];
                r.Y = m_printrows[page / cols];
                r.Width = (page % cols + 1 == cols ? PrintArea.cells.Right : m_printcolumns[page % cols + 1]) - r.X;
                r.Height = (page / cols == m_printrows.Length - 1 ? PrintArea.cells.Bottom : m_printrows[page / cols + 1]) - r.Y;
            }
            return r;
        }

        /// <summary>
        /// Zero until renderprint has produced bands, or when the print area is empty.
        /// </summary>
        public int PageCount()
        {
            return PageRowCount() * PageColumnCount();
        }

        public int PageRowCount()
        {
            if (PrintArea.IsEmpty) return 0;
            if (m_printrows == null) return 0;
            return m_printrows.Length;
        }

        public int PageColumnCount()
        {
            if (PrintArea.IsEmpty) return 0;
            if (m_printcolumns == null) return 0;
            return m_printcolumns.Length;
        }

        public void renderprint()
        {
            renderprint(m_PageSize);
        }

        /// <summary>
        /// Greedy pagination: columns join the current band until the next one would pass the page
        /// width, and a new band starts there. A band always holds at least one column, even one
        /// wider than the page. With widths 300, 250, 100, 400 and page width 600, the sums run
        /// 300, 550, then 650, which breaks before column 2, giving band starts 0 and 2. Rows split
        /// the same way by height.
        /// </summary>
        public void renderprint(SizeF pagesize)
        {
            m_PageSize = pagesize;
            // Cleared first so that an empty print area leaves no stale bands behind.
            m_printrows = null;
            m_printcolumns = null;
            if (!PrintArea.IsEmpty)
            {
                List<int> rp = new List<int>();
                float width = 0.0f;
                int h0 = PrintArea.cells.Left;
                for (int c = h0; c < PrintArea.cells.Right; c++)
                {
                    if (c > h0 && width + Column[c].width > pagesize.Width)
                    {
                        rp.Add(h0);
                        h0 = c;
                        width = 0.0f;
                    }
                    width += Column[c].width;
                }
                // The final band is recorded only if its width is positive, so an area of
                // zero-width columns yields no bands.
                if (width > 0) rp.Add(h0);
                m_printcolumns = rp.ToArray();
                rp.Clear();
                width = 0.0f;
                h0 = PrintArea.cells.Top;
                for (int ro = h0; ro < PrintArea.cells.Bottom; ro++)
                {
                    if (ro > h0 && width + Row[ro].height > pagesize.Height)
                    {
                        rp.Add(h0);
                        h0 = ro;
                        width = 0.0f;
                    }
                    width += Row[ro].height;
                }
                if (width > 0) rp.Add(h0);
                m_printrows = rp.ToArray();
            }
        }

        /// <summary>
        /// The setter raises ZoomChanged on every assignment, even when the value is unchanged.
        /// </summary>
        public float Zoom
        {
            set
            {
                m_zoom = value;
                OnZoomChanged();
            }
            get
            {
                return m_zoom;
            }
        }
        /// <summary>
        /// The default is a string editor for every cell.
        /// </summary>
        public virtual CellEditor GetCellEditor(int row, int column)
        {
            return new CellEditor(typeof(string));
        }
        /// <summary>
        /// Gets the editor for the cell or column of a cell.
        /// This method is more convenient because any function need only handle an cell reference to 
        /// retrieve all necessary informations. Default is to redirect to the GetCellEditor-method
        /// All overwriting methods may differ from the original to use eventually column-information,
        /// different from the specified cell.
        /// </summary>
        /// <param name="row">row of the cell</param>
        /// <param name="column">column of the cell</param>
        /// <returns></returns>
        public virtual CellEditor GetEditor(int row, int column)
        {
            return GetCellEditor(row, column);
        }
        public ColumnCollection Row { get { return rc; } }
        public ColumnCollection Column { get { return coc; } }
        /// <summary>
        /// Subclass hooks: GetValueType and CreatePropertyTable throw unless overridden, while
        /// GetProperties may return null for a cell without local properties.
        /// </summary>
        protected virtual System.Type GetValueType(int row, int column)
        {
            throw new System.InvalidOperationException("Feature not implemented");
        }
        protected virtual System.Collections.Hashtable CreatePropertyTable(int row, int column)
        {
            throw new System.InvalidOperationException("Feature not implemented");
        }
        protected virtual System.Collections.Hashtable GetProperties(int row, int column)
        {
            return null;
        }

        public virtual void PaintItem(Graphics g, RectangleF r, int row, int column, bool selected)
        {
        }

        /// <summary>
        /// Each access builds a new view, so comparing two results by reference says nothing about
        /// the cell; all state lives in the matrix.
        /// </summary>
        [XmlIgnore]
        public virtual TableCell this[int row, int column]
        {
            get
            {
                return new TableCell(this, row, column, GetProperties(row, column));
            }
        }
        /// <summary>
        /// Point X is the column and Y the row.
        /// </summary>
        [XmlIgnore]
        public TableCell this[Point pt]
        {
            get
            {
                return this[pt.Y, pt.X];
            }
        }
        /// <summary>
        /// Copies a cell rectangle into a TableDef. Each cell gets its display text and properties,
        /// and light gray pens fill any missing frame side. Row heights and column widths are
        /// truncated to int and become minimum heights and fixed widths.
        /// </summary>
        public TableDef CreateTable(Rectangle cells)
        {
            TableDef t = new TableDef();
            for (int r = cells.Top; r < cells.Bottom; r++)
            {
                TableRow tr = t.AddRow();
                for (int c = cells.Left; c < cells.Right; c++)
                {
                    TableCell cell = this[r, c];
                    Evdavik.Elements.Table.TableCell tc = tr.AddCell(cell.StringValue(), false);
                    tc.CopyProperties(cell);
                    if (tc.LeftFrame == null) tc.LeftFrame = Pens.LightGray;
                    if (tc.RightFrame == null) tc.RightFrame = Pens.LightGray;
                    if (tc.TopFrame == null) tc.TopFrame = Pens.LightGray;
                    if (tc.BottomFrame == null) tc.BottomFrame = Pens.LightGray;
                }
                tr.minheight = (int)Row[r].height;
            }
            for (int c = cells.Left; c < cells.Right; c++)
            {
                t.Columns[c - cells.Left].fixedwidth = (int)Column[c].width;
            }
            return t;
        }
        public string HtmlString(Rectangle cells)
        {
            return CreateTable(cells).HtmlString();
        }
        public string TextString(Rectangle cells)
        {
            // Cells are separated by tab characters.
            return CreateTable(cells).TextString('\t');
        }

        /// <summary>
        /// Renders once on the given Graphics to learn the table size, then draws onto a new white
        /// 32-bit ARGB bitmap of that size. The caller owns the returned image and should dispose
        /// it.
        /// </summary>
        public System.Drawing.Image PaintToImage(Graphics gr, Rectangle cells)
        {
            TableDef table = CreateTable(cells);
            table.Render(gr);
            Bitmap image = new Bitmap(table.size.Width, table.size.Height,
                  System.Drawing.Imaging.PixelFormat.Format32bppArgb);
            Graphics g = Graphics.FromImage(image);
            g.FillRectangle(Brushes.White, 0, 0, table.size.Width, table.size.Height);
            table.Draw(g, new Point(0, 0));
            g.Dispose();
            return image;
        }
    }
}
