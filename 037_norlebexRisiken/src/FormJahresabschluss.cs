/*
 * Shows the lines of the GuV and Bilanz reports as a grouped tree grid, with one value column per
 * year provider. On Load the nested report definitions are flattened into m_lines, and one table
 * row is created per entry in the same order, so a grid row index also indexes m_lines in the
 * formatting and row-styling handlers. Setting Jahre replaces the year columns J0, J1, … and fills
 * each cell by looking up the row's label key in the matching provider, while the column-added
 * handler titles those columns with each provider's end date. Load must run before Jahre is set,
 * because Load creates the table.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Services;
using System.Threading;
using Evdavik.TGV;
// using Evdavik.Elements.Basics.Number;
using Evdavik.Formatting;
using Evdavik.Aggr;
using Evdavik.Elements.Table;
using teldarel.MJPlanung;
using teldarel.data;
using JAConfig = teldarel.data.JAConfig;

namespace norlebex.Risiken
{
    public partial class FormJahresabschluss : UserControl
    {
        protected class Line
        {
            /// <summary>
            /// Nesting depth, counted from 1 at the top; stored positive for a line with children
            /// and negative for a leaf.
            /// </summary>
            public int level;
            public JAConfig.ReportLine line;
        }

        /// <summary>
        /// Bound to the grid: the three fixed columns added in Load, followed by the year columns.
        /// </summary>
        DataTable dt;
        List<Line> m_lines;
        /// <summary>
        /// The year columns now in dt, kept so the Jahre setter can remove them before adding new
        /// ones; its count also drives Fill.
        /// </summary>
        List<DataColumn> m_yearcolumns;
        PropertyProvider[] m_Jahre;

        #region constructor
        public FormJahresabschluss()
        {
            InitializeComponent();
            // Only the year-column list exists before Load; dt and m_lines stay null until Load
            // runs.
            m_yearcolumns = new List<DataColumn>();
        }

        /* Ordner der Zeilenbeschreibungen ist evtl. hierarchisch
         * deshalb werden die unterordner bzw. unterlisten
         * hinzugefügt.
         */
        protected void AddLineDefinition(JAConfig.ReportLine[] lines, int level)
        {
            // Depth is raised before the loop, so a call with 0 gives the top level 1. Example: a
            // top group is stored as 1, its leaf child as -2, and a child group as 2.
            level = level + 1;
            foreach (JAConfig.ReportLine line in lines)
            {
                if (line.Childs != null)
                {
                    // The group is added before recursing, so its children follow it directly in
                    // m_lines, which is the display order.
                    m_lines.Add(new Line() { level = level, line = line });
                    AddLineDefinition(line.Childs, level);
                }
                else
                {
                    m_lines.Add(new Line() { level = -level, line = line });
                }
            }
        }

        private void FormJahresabschluss_Load(object sender, EventArgs e)
        {
            // The catalog is only queried at run time; in the designer the grid stays empty.
            if (!DesignMode)
            {
                dt = new DataTable();
                m_lines = new List<Line>();
                teldarel.MJPlanung.JAConfig JAC = Evdavik.Central.Instance.Catalog().JAConfig();

                // GuV lines come first, then Bilanz, in one list; the row order and every
                // m_lines[rowIndex] lookup depend on this order.
                AddLineDefinition(((JAConfigN)JAC).Reports["GuV"].lines, 0);
                AddLineDefinition(((JAConfigN)JAC).Reports["Bilanz"].lines, 0);

                // These two hidden columns carry the level and collapsed state the tree grid reads
                // for indenting and grouping; they are hidden after binding.
                dt.Columns.Add(new DataColumn("_GroupLevel_", typeof(int)));
                dt.Columns.Add(new DataColumn("_GroupCollapsed_", typeof(bool)));
                dt.Columns.Add(new DataColumn("Label"));
                CreateLines();

                this.treeGridView1.DataSource = dt;
                this.treeGridView1.Columns["Label"].Frozen = true;
                this.treeGridView1.InitializeGroups(false);

                this.treeGridView1.Columns["_GroupLevel_"].Visible = false;
                this.treeGridView1.Columns["_GroupCollapsed_"].Visible = false;
                this.treeGridView1.Columns["Label"].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            }
        }

        /* Es wird für jede Zeilenbeschreibung eine Zeile angelegt
         * die Ebene wird im Versteckten Feld _GroupLevel_ abgelegt
         * DataGridView benutzt bei diesem Wert Zeilen zur Gruppierung/Einrückung/etc.
         */
        public void CreateLines()
        {
            foreach (Line line in m_lines)
            {
                DataRow row = dt.NewRow();
                // The level keeps its sign, so group rows and leaf rows stay distinguishable.
                row["_GroupLevel_"] = line.level;
                // Label holds the raw formatcontent1 key, not display text; FillColumn uses it as
                // the lookup key, and CellFormatting replaces it with readable text only on
                // screen.
                row["Label"] = line.line.formatcontent1;
                dt.Rows.Add(row);
            }
        }

        protected void FillColumn(PropertyProvider jahr, string column)
        {
            // the table's own column: a grid bound to it need not show the column yet (Mono's grid makes none for a column added to the bound table)
            FillColumn(jahr, dt.Columns[column].Ordinal);
        }

        /// <summary>
        /// Overwrites every row of the column: with DBNull when no provider is given, otherwise
        /// with the provider's value for that row's label key.
        /// </summary>
        protected void FillColumn(PropertyProvider jahr, int column)
        {
            foreach (DataRow row in dt.Rows)
            {
                if (jahr == null) row[column] = DBNull.Value;
                else
                {
                    string label = row["Label"].ToString();
                    row[column] = jahr[label];
                }
            }
        }

        /// <summary>
        /// state is not read. Column Ji is filled from m_Jahre[i]; the Jahre setter makes both
        /// lists the same length.
        /// </summary>
        protected void Fill(object state)
        {

            for (int i = 0; i < m_yearcolumns.Count; i++)
            {
                FillColumn(m_Jahre[i], "J" + i);
            }
        }
        #endregion

        #region event handling

        private void DefaultView_ListChanged(object sender, ListChangedEventArgs e)
        {
        }

        private void treeGridView1_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            /* Wert für die Spalte berechnen
             */
            if (this.treeGridView1.Columns[e.ColumnIndex].Name == "Label")
            {
                var template = Central.Instance.GlobalTemplates().isttemplate.GetTemplate(e.Value.ToString());
                JAConfig.ReportLine infoline = m_lines[e.RowIndex].line;
                string po1 = null, po2 = null, po3 = null;
                if (!string.IsNullOrEmpty(infoline.formatcontent1))
                {
                    po1 = CulturePositionLabel.GetLabel(infoline.formatcontent1);
                }
                if (!string.IsNullOrEmpty(infoline.formatcontent2))
                {
                    po2 = CulturePositionLabel.GetLabel(infoline.formatcontent2);
                }
                if (!string.IsNullOrEmpty(infoline.formatcontent3))
                {
                    po3 = CulturePositionLabel.GetLabel(infoline.formatcontent3);
                }
                e.Value = string.Format(infoline.formatstring, po1, po2, po3);
                e.FormattingApplied = true;
                return;

            }
            // Value columns are right-aligned and formatted from the plan template of the row's
            // key; without a template the default format stays.
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            var numbertemplate = Central.Instance.GlobalTemplates().plantemplate.SourceTemplate.GetTemplate(m_lines[e.RowIndex].line.formatcontent1);
            if (numbertemplate == null) return;
            numberstyle style = numbertemplate.NumberStyleFormat();
            // The % specifier multiplies by 100, so 0.125 shows as 12.5 %; number shows 1234.5 as
            // 1,234.50; any other style adds the euro sign.
            e.CellStyle.Format = style == numberstyle.percent ? "0.## %" : (style == numberstyle.number ? "#,##0.00" : "#,##0.00 €");
        }

        private void treeGridView1_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            // Rows are styled once, when added, from the template of the line at the same index in
            // m_lines.
            ProviderTemplate templates = Central.Instance.GlobalTemplates().isttemplate;
            for (int ix = e.RowIndex; ix < e.RowIndex + e.RowCount; ix++)
            {
                // White is set first, so a row whose key has no template, or whose named style is
                // unknown, keeps a white background.
                treeGridView1.Rows[ix].DefaultCellStyle.BackColor = Color.White;
                JAConfig.ReportLine infoline = m_lines[ix].line;
                PropertyValueTemplate template = templates.GetTemplate(infoline.formatcontent1);
                if (template != null)
                {
                    // An empty or "regular" style marks read-only values with a LemonChiffon
                    // background; any other style name is looked up in StyleCollection.
                    if (string.IsNullOrEmpty(infoline.style) || string.Equals(infoline.style, "regular", StringComparison.OrdinalIgnoreCase))
                    {
                        if (!template.Writeable)
                        {
                            treeGridView1.Rows[ix].DefaultCellStyle.BackColor = Color.LemonChiffon;
                        }
                        treeGridView1.Rows[ix].DefaultCellStyle.ForeColor = Color.Black;
                    }
                    else
                    {
                        TableItem item = StyleCollection.Get[infoline.style];
                        if (item != null)
                        {
                            if (item.brush != null)
                            {
                                treeGridView1.Rows[ix].DefaultCellStyle.BackColor = (item.brush as SolidBrush).Color;
                            }
                            treeGridView1.Rows[ix].DefaultCellStyle.ForeColor = item.textcolor;
                        }
                    }
                }
            }
        }
        #endregion

        #region properties
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public PropertyProvider[] Jahre
        {
            get { return m_Jahre; }
            set
            {
                // Stored before the columns change, so treeGridView1_ColumnAdded can read the end
                // date for each new J column.
                m_Jahre = value;
                // alte Datenspalten löschen
                foreach (DataColumn column in m_yearcolumns)
                {
                    dt.Columns.Remove(column);
                    if (treeGridView1.Columns.Contains(column.ColumnName)) treeGridView1.Columns.Remove(column.ColumnName); // the one added below
                }
                m_yearcolumns.Clear();
                // neue Datenspalten anlegen
                for (int ix = 0; ix < m_Jahre.Length; ix++)
                {
                    // Typed as object so each cell keeps whatever type the provider returns.
                    DataColumn column = new DataColumn("J" + ix, typeof(object));
                    m_yearcolumns.Add(column);
                    dt.Columns.Add(column);
                    // the grid's column for it, which Mono's grid does not make for a column added to its bound table
                    if (!treeGridView1.Columns.Contains(column.ColumnName)) treeGridView1.Columns.Add(new DataGridViewTextBoxColumn { Name = column.ColumnName, DataPropertyName = column.ColumnName });
                }
                // spaltenwerte neu vergeben
                Fill(null);
            }

        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool[] Abortions
        {
            // Write-only. Each true entry grays the text of one year column; the offset 3 skips
            // _GroupLevel_, _GroupCollapsed_ and Label, so entry 0 targets J0. A null array
            // changes nothing, and false entries leave earlier gray styling as it is.
            set
            {
                if (value != null)
                {
                    for (int ix = 0; ix < value.Length; ix++)
                    {
                        if (value[ix])
                        {
                            this.treeGridView1.Columns[3 + ix].DefaultCellStyle.ForeColor = Color.LightGray;
                        }
                    }
                }
            }
        }
        #endregion

        private void treeGridView1_ColumnAdded(object sender, DataGridViewColumnEventArgs e)
        {
            if (e.Column.Name == "Label")
            {
                // The Label column is headed "Position".
                e.Column.HeaderText = "Position";
            }
            else if (e.Column.Name.StartsWith("J"))
            {
                // The text after J is the provider index: J2 gets the short end date of
                // m_Jahre[2].
                int ix = int.Parse(e.Column.Name.Substring(1));
                e.Column.HeaderText = m_Jahre[ix].ItemObject<DateTime>("enddate").ToShortDateString();
            }
        }

    }
}
