/*
 * Shows annual financial figures in a tree-shaped grid and writes edited cells back into the year
 * objects. There is one row per report line of the "GuV" and "Bilanz" reports and one column per
 * year object assigned through Jahre. Setting Jahre builds the rows once, rebuilds the "J0", "J1",
 * ... columns and signals a background fill thread, which copies each year's values into its
 * column on the grid's thread. An edit is allowed only where the year's template marks the row's
 * property writable; the typed text is parsed to a double, stored with SetObject and followed by
 * another fill signal. Row index i is used as index into m_lines, and the row's Label cell value
 * is the property key for every lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.CompilerObjects;
// using Evdavik.Destiny.Common;
// using Evdavik.Elements.Common;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Properties;
using teldarel.data;
using teldarel.MJPlanung;
using teldarel.common;
using System.ComponentModel;
using Evdavik.Services;
using JAConfig = teldarel.data.JAConfig;

namespace norlebex.Risiken
{

    public partial class FormEditJahresabschluss : UserControl
    {

        /// <summary>
        /// Raised by the delete button with the year object of the current column, cast with as, so
        /// a year of another type arrives as null.
        /// </summary>
        public delegate void JADeleteDelegate(Jahresabschluss year);
        /// <summary>
        /// Raised by the insert button with the zero-based year index of the current column, or -1
        /// when the current cell is not in a year column.
        /// </summary>
        public delegate void JAInsertDelegate(int year);
        public event JADeleteDelegate JADelete;
        public event JAInsertDelegate JAInsert;

        /// <summary>
        /// One report line in display order. Level is positive for a line with children and
        /// negative for a leaf; its magnitude is the depth, starting at 1 for top-level lines.
        /// </summary>
        protected class Line
        {

            public int Level
            {
                get;
            }
            public JAConfig.ReportLine ReportLine
            {
                get;
            }

            public Line(int level, JAConfig.ReportLine line)
            {
                Level = level;
                ReportLine = line;
            }
        }

        /// <summary>
        /// Flattened report lines; grid row i shows m_lines[i], so this order must match the rows
        /// CreateLines added.
        /// </summary>
        private List<Line> m_lines;
        /// <summary>
        /// Runs WaitFill; created in the constructor but started only in OnLoad.
        /// </summary>
        private Thread m_fillthread;
        /// <summary>
        /// Auto-reset, so each Set wakes one fill pass, and several Sets before the thread wakes
        /// collapse into one pass.
        /// </summary>
        private readonly EventWaitHandle m_startfill;
        /// <summary>
        /// Manual-reset: once set it stays signalled and ends the fill loop for good.
        /// </summary>
        private readonly EventWaitHandle m_stop;
        /// <summary>
        /// Year objects; the column "Jn" shows m_Jahre[n].
        /// </summary>
        private PropertyProvider[] m_Jahre;
        private INumberConvertible<double> m_currency;

        public FormEditJahresabschluss()
        {
            InitializeComponent();

            // A new Thread is a foreground thread by default, so it keeps the process alive until
            // m_stop is set.
            m_fillthread = new Thread(WaitFill);
            m_startfill = new EventWaitHandle(false, EventResetMode.AutoReset);
            m_stop = new ManualResetEvent(false);
            // Setting m_stop on exit lets WaitFill leave its loop, so the fill thread does not
            // hold the process open.
            Application.ApplicationExit += Application_ApplicationExit;
        }

        private void Application_ApplicationExit(object sender, System.EventArgs e)
        {
            m_stop.Set();
        }

        /// <summary>
        /// Builds the row list and the frozen Label column once, then creates the rows and the year
        /// columns. m_lines is assigned before UpdateData runs at the end, so UpdateData's own call
        /// into this method is not repeated.
        /// </summary>
        protected void InitializeLines()
        {
            if (DesignMode)
                return;

            m_lines = new List<Line>();

            var rel = ((JAConfigN)Central.Instance.Catalog().JAConfig()).Reports;
            // GuV lines come before Bilanz lines, both starting at depth 1.
            AddLineDefinition(rel["GuV"].lines, 0);
            AddLineDefinition(rel["Bilanz"].lines, 0);

            treeGridView1.Columns.Add(new DataGridViewTextBoxColumn
            {
                Name = treeGridView1.GroupTitleColumn,
                HeaderText = "Position",
                Frozen = true,
                ReadOnly = true,
                Visible = true,
                SortMode = DataGridViewColumnSortMode.NotSortable,
            });

            treeGridView1.InitializeGroups(false);
            treeGridView1.Columns[treeGridView1.GroupTitleColumn].Visible = true;

            treeGridView1.Columns["Label"].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;

            // Rows are created before UpdateData signals the first fill, so that fill finds every
            // row in place.
            CreateLines();
            UpdateData();
        }

        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);
            if (DesignMode)
                return;
            // Only at runtime; in the designer no fill thread runs.
            m_fillthread.Start();
        }

        /// <summary>
        /// Signals the fill thread to stop when the control is finalized.
        /// </summary>
        ~FormEditJahresabschluss()
        {
            m_stop.Set();
            m_fillthread = null;
        }

        /// <summary>
        /// Loops while WaitAny returns 0, meaning m_startfill was signalled; a set m_stop returns 1
        /// and ends the thread. One pass fills the columns J0 to Jn-1 in order.
        /// </summary>
        protected void WaitFill()
        {
            while (EventWaitHandle.WaitAny(new System.Threading.WaitHandle[] { m_startfill, m_stop }) == 0)
            {
                for (int i = 0; i < m_Jahre.Length; i++)
                {
                    // A request arriving mid-pass is consumed here and restarts the pass from J0:
                    // i is set to -1 and continue raises it to 0. For example, an edit signalled
                    // while J2 is filling makes the pass go on with J0.
                    if (m_startfill.WaitOne(0))
                    {
                        i = -1;
                        continue;
                    }

                    // UpdateData may still be rebuilding the "J" columns. Wait briefly, request
                    // the fill again and go back to waiting so the pass retries once the columns
                    // exist. The columns are looked up on the grid's own thread; a column gone
                    // there leaves the pass: UpdateData requests a new one.
                    try
                    {
                        if (!(bool)treeGridView1.Invoke(new System.Func<bool>(() => treeGridView1.Columns.Contains("J" + i))))
                        {
                            Thread.Sleep(100);
                            m_startfill.Set();
                            break;
                        }

                        FillColumn(m_Jahre[i], "J" + i);
                    }
                    catch (System.Exception)
                    {
                        // Any exception ends the current pass; the loop then waits for the next
                        // signal.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Appends lines depth-first, each parent before its children. level is raised first, so a
        /// call with 0 gives top-level lines depth 1: a group at depth 1 is stored as 1 and its
        /// leaf children as -2.
        /// </summary>
        protected void AddLineDefinition(JAConfig.ReportLine[] lines, int level)
        {
            level++;

            for (int i = 0; i < lines.Length; i++)
            {
                var line = lines[i];

                if (line.Childs != null)
                {
                    m_lines.Add(new Line(level, line));
                    AddLineDefinition(line.Childs, level);
                    continue;
                }

                m_lines.Add(new Line(-level, line));
            }
        }

        /// <summary>
        /// Appends one row per entry of m_lines after any existing rows and writes its level and
        /// key. The Label cell holds formatcontent1, the property key; the text shown is produced
        /// in CellFormatting.
        /// </summary>
        public void CreateLines()
        {
            int baseindex = treeGridView1.Rows.Count;
            // Adding the rows raises RowsAdded, which reads m_lines to colour them, so m_lines
            // must be filled first.
            treeGridView1.Rows.Add(m_lines.Count);

            foreach (var line in m_lines)
            {
                var row = treeGridView1.Rows[baseindex++];
                row.Cells[treeGridView1.GroupLevelColumn].Value = line.Level;
                row.Cells["Label"].Value = line.ReportLine.formatcontent1;
            }
        }

        /// <summary>
        /// Resolves the column by name to its current index and fills it. Called from another
        /// thread, it runs itself on the grid's thread through Invoke, so the fill thread waits
        /// until the column is written.
        /// </summary>
        protected void FillColumn(PropertyProvider jahr, string column)
        {
            // The column is looked up on the grid's own thread, so its index is the current one.
            if (treeGridView1.InvokeRequired)
            {
                treeGridView1.Invoke(new System.Action(() => FillColumn(jahr, column)));
                return;
            }
            FillColumn(jahr, treeGridView1.Columns[column].Index);
        }

        /// <summary>
        /// Writes year values into one column, row by row. Called off the grid's thread, it only
        /// queues itself with BeginInvoke and returns at once.
        /// </summary>
        protected void FillColumn(PropertyProvider jahr, int column)
        {
            // The cells are written on the grid's own thread: writing one repaints the grid, and
            // painting from the fill thread races with the window's own painting.
            if (treeGridView1.InvokeRequired)
            {
                treeGridView1.BeginInvoke(new System.Action(() => FillColumn(jahr, column)));
                return;
            }
            // An exception stops the column at the row where it occurred and is dropped; cells
            // already written keep their values.
            try
            {
                // For each row, the cell in the target column is taken together with the text of
                // the row's Label cell, the key looked up in the year.
                var data = from DataGridViewRow x in treeGridView1.Rows
                           select new u<DataGridViewCell, string>(x.Cells[column], x.Cells["Label"].Value.ToString());

                foreach (var val in data)
                {
                    if (val.Cell.RowIndex < 0)
                        continue;

                    // A missing year, a key with no template, or a template of a non-double type
                    // clears the cell to DBNull.
                    if (jahr == null || jahr.Template.GetTemplate(val.id) == null || jahr.Template.GetTemplate(val.id).DataType != typeof(double))
                        val.Cell.Value = DBNull.Value;
                    else if (val.Cell.Value is double)
                    {
                        // A cell already holding a double is rewritten only when the value
                        // differs, so an unchanged year does not rewrite every cell on each pass.
                        if ((double)val.Cell.Value != jahr[val.id] && val.Cell.RowIndex >= 0)
                            val.Cell.Value = jahr[val.id];
                    }
                    else
                        val.Cell.Value = jahr[val.id];
                }
            }
            catch (System.Exception e)
            {

            }
        }

        /// <summary>
        /// Fills every year column in order through the name-based overload, like one WaitFill pass
        /// without its restart and missing-column checks; state is not read.
        /// </summary>
        protected void Fill(object state)
        {
            for (int i = 0; i < m_Jahre.Length; i++)
            {
                FillColumn(m_Jahre[i], "J" + i);
            }
        }

        /// <summary>
        /// Row e.RowIndex is read as m_lines[e.RowIndex]. Any exception is swallowed, leaving the
        /// cell with whatever was already set on e.
        /// </summary>
        private void treeGridView1_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            try
            {
                JAConfig.ReportLine line = m_lines[e.RowIndex].ReportLine;

                if (treeGridView1.Columns[e.ColumnIndex].Name == "Label")
                {

                    string value1 = null;
                    string value2 = null;
                    string value3 = null;

                    if (!string.IsNullOrEmpty(line.formatcontent1))
                        value1 = CulturePositionLabel.GetLabel(line.formatcontent1);

                    if (!string.IsNullOrEmpty(line.formatcontent2))
                        value2 = CulturePositionLabel.GetLabel(line.formatcontent2);

                    if (!string.IsNullOrEmpty(line.formatcontent3))
                        value3 = CulturePositionLabel.GetLabel(line.formatcontent3);

                    // string.Format turns null arguments into empty text, so for "{0} {1}" with
                    // only formatcontent1 set the result is the first label followed by a space.
                    e.Value = string.Format(line.formatstring, value1, value2, value3);
                    e.FormattingApplied = true;
                }
                else
                {

                    // Empty report lines and null values show as blank in every column except
                    // Label.
                    if (line.empty || e.Value == null)
                    {
                        e.Value = string.Empty;
                        e.FormattingApplied = true;
                    }
                    else
                    {

                        e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;

                        var col = treeGridView1.Columns[e.ColumnIndex];

                        if (col.Name.StartsWith("J"))
                        {
                            // The template comes from the year's SourceTemplate, keyed by the
                            // line's formatcontent1.
                            PropertyValueTemplate pvt = GetPVT(col.Name, e.RowIndex);

                            if (pvt != null)
                            {
                                numberstyle style = pvt.NumberStyleFormat();

                                if (m_currency != null)
                                {
                                    e.CellStyle.FormatProvider = new CurrencyFormatter(m_currency);
                                    e.CellStyle.Format = style.ToString();
                                }
                                else
                                {
                                    // The custom "%" format multiplies by 100, so a stored 0.125
                                    // shows as 12.5 %; CellParsing divides typed percentages by
                                    // 100 to match.
                                    if (style == numberstyle.Prozent)
                                        e.CellStyle.Format = "0.## %";
                                    else
                                        e.CellStyle.Format = "#,##0.00";
                                }

                                // Only lines with no style or "regular" get the writable or
                                // read-only colouring; styled lines keep the colours set in
                                // RowsAdded.
                                if (string.IsNullOrEmpty(line.style) || string.Equals(line.style, "regular", System.StringComparison.OrdinalIgnoreCase))
                                {
                                    if (pvt.Writeable)
                                        e.CellStyle.BackColor = System.Drawing.Color.White;
                                    else
                                        e.CellStyle.BackColor = System.Drawing.Color.LemonChiffon;
                                }
                            }
                            else
                            {
                                // LightGray marks a year with no template for the row's key.
                                e.CellStyle.BackColor = System.Drawing.Color.LightGray;
                            }

                            // A provider that is an ICustomFormatter is applied by hand. The
                            // grid's own formatting passes the provider to double.ToString, which
                            // only asks it for a NumberFormatInfo and never calls
                            // ICustomFormatter.Format.
                            ICustomFormatter iif = e.CellStyle.FormatProvider as ICustomFormatter;

                            if (iif != null)
                            {
                                e.Value = iif.Format(e.CellStyle.Format, e.Value, iif as System.IFormatProvider);
                                e.FormattingApplied = true;
                            }
                        }
                    }
                }
            }

            catch (System.Exception exc)
            {

            }
        }

        /// <summary>
        /// For example, year 1 and row 4 look up m_lines[4]'s formatcontent1 in m_Jahre[1]'s
        /// SourceTemplate.
        /// </summary>
        protected PropertyValueTemplate GetPVT(int year, int row)
        {
            return m_Jahre[year].Template.SourceTemplate.GetTemplate(m_lines[row].ReportLine.formatcontent1);
        }

        /// <summary>
        /// Takes the year index from the column name after the "J", so "J3" gives 3; a name without
        /// a number after the J throws FormatException.
        /// </summary>
        protected PropertyValueTemplate GetPVT(string columname, int row)
        {
            return GetPVT(int.Parse(columname.Substring(1)), row);
        }

        /// <summary>
        /// Colours new rows from the global isttemplate rather than a year's template, so it needs
        /// no year to be assigned. Row i is read as m_lines[i].
        /// </summary>
        private void treeGridView1_RowsAdded(object sender, System.Windows.Forms.DataGridViewRowsAddedEventArgs e)
        {
            var template = Central.Instance.GlobalTemplates().isttemplate;
            for (int i = e.RowIndex; i < e.RowIndex + e.RowCount; i++)
            {
                // White by default; a row whose key has no template keeps it.
                treeGridView1.Rows[i].DefaultCellStyle.BackColor = System.Drawing.Color.White;
                JAConfig.ReportLine line = m_lines[i].ReportLine;

                PropertyValueTemplate pvt = template.GetTemplate(line.formatcontent1);

                if (pvt != null)
                {
                    if (string.IsNullOrEmpty(line.style) || string.Equals(line.style, "regular", System.StringComparison.OrdinalIgnoreCase))
                    {
                        // Read-only properties get LemonChiffon, the same colour CellFormatting
                        // uses for read-only year cells.
                        if (!pvt.Writeable)
                            treeGridView1.Rows[i].DefaultCellStyle.BackColor = System.Drawing.Color.LemonChiffon;
                    }
                    else
                    {
                        // Other style names take background and text colour from the shared style
                        // collection; the item's brush must be a SolidBrush or the cast throws,
                        // and an unknown style leaves the row white.
                        TableItem item = StyleCollection.Get[line.style];

                        if (item != null)
                        {
                            treeGridView1.Rows[i].DefaultCellStyle.BackColor = ((System.Drawing.SolidBrush)item.brush).Color;
                            treeGridView1.Rows[i].DefaultCellStyle.ForeColor = item.textcolor;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Hidden from the designer and not serialized; setting it rebuilds the year columns and
        /// starts a fill.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public PropertyProvider[] Jahre
        {
            get
            {
                return m_Jahre;
            }
            set
            {
                m_Jahre = value;
                UpdateData();
            }
        }

        /// <summary>
        /// Used by later formatting and parsing; setting it redraws nothing by itself.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public INumberConvertible<double> Currency
        {
            get { return m_currency; }
            set { m_currency = value; }
        }

        /// <summary>
        /// Builds the rows on the first call. With Jahre null nothing more happens; otherwise the
        /// year columns are rebuilt with each year's end date as header, and the fill thread is
        /// signalled.
        /// </summary>
        protected void UpdateData()
        {
            if (m_lines == null)
                InitializeLines();

            if (m_Jahre != null)
            {
                // ToArray copies the matches first, so the collection is not changed while it is
                // enumerated. Label does not start with "J" and stays, but any other column named
                // with a leading J is removed.
                foreach (var item in (from DataGridViewColumn x in treeGridView1.Columns where x.Name.StartsWith("J") select x).ToArray())
                    treeGridView1.Columns.Remove(item);

                for (int i = 0; i < m_Jahre.Length; i++)
                {
                    treeGridView1.Columns.Add(new DataGridViewTextBoxColumn
                    {
                        Name = "J" + i.ToString(),
                        ValueType = typeof(double),
                        SortMode = DataGridViewColumnSortMode.NotSortable,
                        HeaderText = m_Jahre[i].get_ItemObject<System.DateTime>("enddate").ToShortDateString()
                    });
                }

                // The values are written later by the fill thread, not here.
                m_startfill.Set();
            }
        }

        /// <summary>
        /// Turns typed text into a double for writable year cells; all other cells keep the grid's
        /// own parsing.
        /// </summary>
        private void treeGridView1_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            var col = treeGridView1.Columns[e.ColumnIndex];

            if (col.Name.StartsWith("J"))
            {
                int fy = int.Parse(col.Name.Substring(1));
                string label = treeGridView1.Rows[e.RowIndex].Cells["Label"].Value.ToString();
                PropertyValueTemplate pvt = m_Jahre[fy].Template.SourceTemplate.GetTemplate(label);
                if (pvt != null && pvt.Writeable)
                {
                    numberstyle numstyle = pvt.NumberStyleFormat();
                    switch (numstyle)
                    {
                        // Typing 12.5 stores 0.125, which matches the percent display in
                        // CellFormatting.
                        case numberstyle.Prozent:
                            {
                                double outval;
                                if (double.TryParse(e.Value.ToString(), out outval))
                                {
                                    e.Value = outval / 100;
                                    e.ParsingApplied = true;
                                }
                                break;
                            }
                        case numberstyle.String:
                            {
                                double outval;
                                if (double.TryParse(e.Value.ToString(), out outval))
                                {
                                    e.Value = outval;
                                    e.ParsingApplied = true;
                                }
                                break;
                            }
                        // Other styles use the currency's parser when Currency is set, otherwise
                        // double.TryParse with the current culture.
                        default:
                            {
                                if (m_currency != null)
                                {
                                    double double1;
                                    if (m_currency.TryParse(e.Value.ToString(), out double1))
                                    {
                                        e.Value = double1;
                                        e.ParsingApplied = true;
                                    }
                                }
                                else
                                {
                                    double double2;
                                    if (double.TryParse(e.Value.ToString(), out double2))
                                    {
                                        e.Value = double2;
                                        e.ParsingApplied = true;
                                    }
                                }

                                break;
                            }
                    }

                    // Text that could not be parsed puts the cell's current value back, so a bad
                    // entry leaves the old value instead of going to the grid's own parsing.
                    if (!e.ParsingApplied)
                    {
                        e.Value = this.treeGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                        e.ParsingApplied = true;
                    }
                }
            }
        }

        /// <summary>
        /// Wired to CellEndEdit, so the cell already holds the parsed value. It is stored in the
        /// year under the row's key, and a fill is requested so the grid shows the year's values
        /// after the change.
        /// </summary>
        private void treeGridView1_CellValidated(object sender, DataGridViewCellEventArgs e)
        {
            var col = treeGridView1.Columns[e.ColumnIndex];

            if (col.Name.StartsWith("J"))
            {
                int fy = int.Parse(col.Name.Substring(1));
                string label = treeGridView1.Rows[e.RowIndex].Cells["Label"].Value.ToString();
                PropertyValueTemplate pvt = m_Jahre[fy].Template.SourceTemplate.GetTemplate(label);
                if (pvt != null && pvt.Writeable)
                {
                    m_Jahre[fy].SetObject(label, treeGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
                    m_startfill.Set();
                }
            }
        }

        /// <summary>
        /// Cancels every edit except in year cells whose key has a writable template in the year's
        /// Template; this also blocks the Label column.
        /// </summary>
        private void treeGridView1_CellBeginEdit(object sender, System.Windows.Forms.DataGridViewCellCancelEventArgs e)
        {
            var col = treeGridView1.Columns[e.ColumnIndex];

            if (col.Name.StartsWith("J"))
            {
                int fy = int.Parse(col.Name.Substring(1));
                string label = treeGridView1.Rows[e.RowIndex].Cells["Label"].Value.ToString();

                var pvt = m_Jahre[fy].Template.GetTemplate(label);

                if (pvt != null && pvt.Writeable)
                    return;
            }

            e.Cancel = true;
        }

        private void treeGridView1_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            
        }

        /// <summary>
        /// Only asks the owner to delete the year of the current cell's column; the grid's columns
        /// change only when Jahre is set again.
        /// </summary>
        private void btnDelete_Click(object sender, System.EventArgs e)
        {
            var col = treeGridView1.CurrentCell;

            if (col.OwningColumn.Name.StartsWith("J"))
            {
                int fy = int.Parse(col.OwningColumn.Name.Substring(1));
                JADelete?.Invoke(m_Jahre[fy] as Jahresabschluss);
            }
        }

        /// <summary>
        /// Passes the current year index, or -1 outside year columns; what is inserted, and where,
        /// is up to the JAInsert handler.
        /// </summary>
        private void btnInsert_Click(object sender, System.EventArgs e)
        {
            var col = treeGridView1.CurrentCell;

            if (col.OwningColumn.Name.StartsWith("J"))
            {
                int fy = int.Parse(col.OwningColumn.Name.Substring(1));
                JAInsert?.Invoke(fy);
            }
            else
                JAInsert?.Invoke(-1);

        }

        /// <summary>
        /// Delete is enabled only while the current cell is in a year column, the same check
        /// btnDelete_Click makes.
        /// </summary>
        private void treeGridView1_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            btnDelete.Enabled = treeGridView1.Columns[e.ColumnIndex].Name.StartsWith("J");
        }
    }
}
