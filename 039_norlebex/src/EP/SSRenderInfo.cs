/*
 * Renders strengths beside weaknesses in a framed two-column table, from data set by SetData. Each
 * column gets a heading only when its list has entries, and the shorter list is padded with empty
 * cells. Both lists must be non-null; when both are empty, an empty table is rendered.
 */
using norlebex.Risiken;
using teldarel.data.erfolgspotentiale;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Services;
using System;
using System.Drawing;

namespace norlebex.EP
{
    public class SSRenderInfo : TableRenderInfo
    {
        Erfolgspotential.staerkenschwaechen ss;
        public SSRenderInfo() => HorzCenterOnPage = true;

        public override void RenderTable(RenderLayoutArgs r)
        {
            if (ss.staerken == null) throw new ArgumentNullException("SSRenderInfo-staerken");
            if (ss.schwaechen == null) throw new ArgumentNullException("SSRenderInfo-schwaechen");

            table = new TableDef() { };
            if (ss.staerken.Count != 0 || ss.schwaechen.Count != 0)
            {
                TableRow row = table.AddRow(); row.bold = true; row.fontsize = 10;
                var translate = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
                // A heading appears only over a non-empty list; otherwise that header cell stays
                // blank.
                if (ss.staerken.Count > 0) row.AddCell(translate["EP.Staerken"], false); else row.AddCell();
                if (ss.schwaechen.Count > 0) row.AddCell(translate["Ep.Schwaechen"], false); else row.AddCell();

                // The row count is the length of the longer list: 3 strengths and 1 weakness give
                // 3 rows, and the right cells of the last two stay empty.
                for (var i = 0; i <= Math.Max(ss.staerken.Count, ss.schwaechen.Count) - 1; i++)
                {
                    row = table.AddRow();
                    if (i >= ss.staerken.Count) row.AddCell(); else row.AddCell(ss.staerken[i].ToString(), false);
                    if (i >= ss.schwaechen.Count) row.AddCell(); else row.AddCell(ss.schwaechen[i].ToString(), false);
                }

                table.LeftPadding = 4;
                table.RightPadding = 4;
                table.TopPadding = 2;
                table.BottomPadding = 2;
                table.BoxFrame = new Pen(Color.DarkBlue, 2);
                table.setInnerFrame(new Pen(Color.LightGray, 1));
                // Minimum widths of 250 are set only when the table actually has two columns.
                if (table.ColumnCount() > 1)
                {
                    table.Columns[0].minwidth = 250;
                    table.Columns[1].minwidth = 250;
                }
            }

            table.Render(r.g);
        }

        public void SetData(Erfolgspotential.staerkenschwaechen ss) => this.ss = ss;
    }
}
