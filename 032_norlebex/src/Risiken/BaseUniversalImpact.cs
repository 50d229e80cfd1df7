/*
 * Shared base for impact tables. A subclass computes an ImpactResult in OnDocumentChanged once a
 * document is attached. RenderTable then rebuilds the table through the subclass's RenderContent,
 * which calls TitleLine for the header rows. The table is drawn twice: first to measure natural
 * column widths, then with equalised fixed widths.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

using Evdavik;
using Evdavik.Algebra;
using Evdavik.Elements.Table;
using Evdavik.Properties;
using Evdavik.Aggr;
using Evdavik.Render;
using teldarel.data;
using norlebex.Risiken.Zielwert;
using norlebex.Massnahmen;
using Evdavik.Documents;

namespace norlebex.Risiken
{
    public abstract class BaseUniversalImpact : TableRenderInfo, IRenderDocument
    {
        /// <summary>
        /// doc is still null at this point, so SetData only stores the empty data and does not
        /// compute anything.
        /// </summary>
        public BaseUniversalImpact() { SetData(new ImpactData()); }
        protected Evdavik.Aggr.RDoc doc;
        protected ImpactData m_data;
        protected ImpactResult m_result;
        public void SetData(ImpactData data)
        {
            m_data = data;
            if (doc == null) return;
            OnDocumentChanged();
        }
        /// <summary>
        /// Wraps the given document anew on every call and then recomputes through
        /// OnDocumentChanged.
        /// </summary>
        public void SetDocument(IDocument doc)
        {
            this.doc = new Evdavik.Aggr.RDoc(doc);
            OnDocumentChanged();
        }
        protected abstract void OnDocumentChanged();
        protected abstract void CreateColumns();
        protected readonly List<ZColumn> m_columns = new List<ZColumn>();
        protected abstract void RenderContent(RenderLayoutArgs r);

        /// <summary>
        /// Adds two rows and does nothing before a result exists. The first row holds the result
        /// name and each column title. The second, 'Aktuell', row holds each target column's
        /// original value.
        /// </summary>
        protected void TitleLine()
        {
            if (m_result == null) return;

            var first = table.AddRow();
            first.CopyProperties(TableStyles.Title);
            var translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            first.AddCell(translator["RI.Value"] + " " + m_result.Bezeichnung);
            foreach (var c in m_columns) first.AddCell(c.Title());

            var row = table.AddRow();
            row.BottomFrame = Pens.Black;
            { row.AddCell("Aktuell").align = ContentAlignment.MiddleLeft; }
            foreach (var c in m_columns)
            {
                if (c is ZielwertColumn z)
                {
                    var col = m_result.C(z.Zielposition, z.Grenzwert, z.Period);
                    if (col == null) row.AddCell();
                    else row.AddCell(col.FormatString?.Format(col.OrgValue) ?? string.Empty);
                    continue;
                }
                row.AddCell(string.Empty).RightFrame = Pens.Black;
            }
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            // Without a valid first target position, the fresh table stays empty and nothing is
            // drawn.
            if (m_data?.Zielposition?.FirstOrDefault() is not Zielposition z || !z.IsValid) return;

            RenderContent(r);
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);

            var width = 0;
            // Columns 1 and 2 share the wider of their measured widths, so 80 and 120 both become
            // 120. The columns after them, one per requested level, all take the widest width in
            // that group.
            table.Columns[1].fixedwidth = Math.Max(table.Columns[1].realwidth, table.Columns[2].realwidth);
            table.Columns[2].fixedwidth = table.Columns[1].fixedwidth;
            var nivlen = Evdavik.Services._Framework.NiveausRequested(Evdavik.Central.Instance).Length;
            for (int i = 3; i < 3 + nivlen; ++i) width = Math.Max(width, table.Columns[i].realwidth);
            for (int i = 3; i < 3 + nivlen; ++i) table.Columns[i].fixedwidth = width;

            table.KeepAllTogether();
            table.Render(r.g);
        }
    }

    public abstract class ZColumn
    {
        public abstract TableCell Title();
        public abstract TableCell Content(string value);
    }
}
