/*
 * Renders plausibility messages as a framed table: a bold caption spanning both columns, then one
 * title/message row per entry. SetData must supply the list before rendering, and an empty list
 * renders an empty table.
 */
using teldarel.data.erfolgspotentiale.definition;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace norlebex.EP
{
    public class PlausibelRenderInfo : TableRenderInfo
    {
        List<information> plausibel;

        public PlausibelRenderInfo() => HorzCenterOnPage = true;



        public override void RenderTable(RenderLayoutArgs r)
        {
            if (plausibel == null) throw new ArgumentNullException("plausibel");

            table = new TableDef() { };
            if (plausibel.Count > 0)
            {
                TableRow row = table.AddRow(); row.bold = true; row.fontsize = 10;
                var translate = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
                // The caption spans both columns above the title and message pairs.
                TableCell ppp = row.AddCell(translate["EP.Plausibel"], false); ppp.colspan = 2;

                foreach (var p in plausibel)
                {
                    row = table.AddRow();
                    TableCell b = row.AddCell(p.title, false);
                    b.align = ContentAlignment.MiddleLeft;
                    b = row.AddCell(p.message, false);
                    b.align = ContentAlignment.MiddleLeft;
                }
                table.Columns[1].maxwidth = 550;

                // This first render measures the table, so its width can be checked against the
                // page before styling.
                table.Render(r.g);

                table.LeftPadding = 4;
                table.RightPadding = 4;
                table.TopPadding = 2;
                table.BottomPadding = 2;
                table.BoxFrame = new Pen(Color.DarkBlue, 2);
                table.setInnerFrame(new Pen(Color.LightGray, 1));
                // Shrinks column 0 by the overflow: a table 620 wide on a 600 page, with column 0
                // at 150, fixes column 0 to 130.
                if (table.size.Width > r.pagewidth)
                    table.Columns[0].fixedwidth = (int)Math.Round(table.Columns[0].realwidth - (table.size.Width - r.pagewidth));
            }
            // The final render applies the frame and any narrowed column; with an empty list it
            // renders a table without rows.
            table.Render(r.g);
        }

        public void SetData(List<information> plausibel) => this.plausibel = plausibel;
    }
}
