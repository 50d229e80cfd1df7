/*
 * Renders a one-column table with two labelled comment blocks from the document's SuP record, each
 * followed by a 40-high spacer row. It is laid out like the Bonitaet footnote, and SetDocument
 * must run before RenderTable.
 */
using System;
using Evdavik.Render;
using Evdavik.Elements.Table;
using System.Drawing;
using Evdavik.Documents;
using norlebex.uprofil;
using Evdavik.Services;
using Evdavik.Key;
using Evdavik;

namespace norlebex.Bonitaet
{
    public class RenderFootnoteSuP: TableRenderInfo, IRenderDocument
    {


        #region Data

        private IDocument m_doc;

        #endregion
        #region Constructors

        public RenderFootnoteSuP()
        {
            HorzCenterOnPage = false;
        }


        #endregion
        #region Methods

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            // The SuP record is read at render time, so the latest document state is shown.
            var sup = m_doc.Get(BonitaetExtension.SuP);

            table.CopyProperties(TableStyles.Regular);
            table.align = ContentAlignment.TopLeft;
            table.AddRow().AddCell("Kommentar 1");
            table.AddRow().AddCell(sup.KommentarAllg1);
            table.AddRow().minheight = 40;

            table.AddRow().AddCell("Kommentar 2");
            table.AddRow().AddCell(sup.KommentarAllg2);
            table.AddRow().minheight = 40;

            // The column is at least 40 wide and at most the page width minus 20; usefullwidth
            // then applies the full page width.
            table.Columns[0].minwidth = 40;
            table.Columns[0].maxwidth = (int)Math.Round(r.pagewidth) - 20;
            table.Render(r.g);
            table.usefullwidth(r.g, (int)(Math.Round(r.pagewidth)));
        }

        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
        }
        #endregion
    }
}
