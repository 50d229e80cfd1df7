/*
 * Renders an annual-statement table for the last (at most three) actual statements, with benchmark
 * columns. A delta cell follows each value, and each row ends with a small trend line. SetDocument
 * builds a JJdoc and hands it to the base class through SetData. During rendering, CreateContent
 * sets the column span, and AddRow collects the per-year values that AddCell reports into m_line
 * to decide what goes in the row's last cell.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.uprofil;
using Evdavik.Render;
using static teldarel.data.JAConfig;
using norlebex.uprofil.data;
using Evdavik.Elements.Table;
using Evdavik.Properties;
using Evdavik.Elements.Diagram;
using Evdavik.Services;

namespace norlebex.Bonitaet
{
    public class RenderBonitaetJahresabschluss : RenderJahresabschluesse
    {
        #region Data

        private JJdoc m_jdoc;
        /// <summary>
        /// Values of the row being built, one per year, filled by AddCell and cleared at the start
        /// of each AddRow.
        /// </summary>
        private List<double> m_line;

        #endregion

        #region Constructors

        public RenderBonitaetJahresabschluss(teldarel.data.JAConfig.ReportLine[] lines)
            : base( lines )
        {
            WithBenchmark = true;
            // The base class's own delta handling is switched off. The delta cells here come from
            // the AddCell and AddTitleCell overrides.
            WithDelta = false;
            ForcePageBreakBefore = false;
            m_line = new List<double>();
        }

        #endregion


        #region Methods

        protected override void AddCell(TableRow row, PropertyProvider j, ReportLine kl, ref double v, ref double s)
        {
            base.AddCell(row, j, kl, ref v, ref s);
            AddDeltaCell(row, v, s);
            m_line.Add(s);
        }

        protected override void AddTitleRow(ReportLine kl, PropertyTemplate template)
        {
            base.AddTitleRow(kl, template);
            // Title rows get an empty trailing cell so they line up with the trend column of the
            // data rows.
            table.rows.Last().AddCell(String.Empty);
        }

        protected override void CreateContent()
        {
            // Two cells per year (value and delta) plus one; three years give a span of 7.
            m_span = m_jdoc.jahre.Length * 2 + 1;
            base.CreateContent();
        }

        protected override void AddRow(ReportLine kl, PropertyTemplate template)
        {
            m_line.Clear();
            base.AddRow(kl, template);
            // A trend line needs at least two points. Otherwise an empty cell keeps the column
            // count equal across rows.
            if (m_line.Count > 1)
            {
                table.rows.Last().AddCell(new TrendCell(m_line.ToArray()));
            }
            else
            {
                table.rows.Last().AddCell(String.Empty);
            }
        }

        protected override void AddTitleCell(PropertyProvider j, TableRow row)
        {
            base.AddTitleCell(j, row);
            AddTitleDeltaCell(j, row);
        }

        public void SetDocument(Evdavik.Documents.IDocument doc)
        {
            var ja = doc.IstJahresabschluesse();
            var currency = doc.Currency();
            var allgemeines = doc.Get(teldarel.data.UP.Allgemeines);
            var company = ja.ItemArray.OfType<PropertyProvider>();
            // Only the last three statements are kept: five statements skip two, and two
            // statements skip none, since Math.Max keeps the skip at zero or above.
            m_jdoc = new JJdoc(currency, new JTree(company.Skip(Math.Max(0, ja.Length - 3)), null, -1), allgemeines.groesse, allgemeines.branchenindex);
            SetData(m_jdoc);
        }
        #endregion
    }
}
