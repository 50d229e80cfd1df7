/*
 * Renders a flat table of the loans in the inventory passed to SetData, which must be called
 * before RenderTable. Each loan gets one row in inventory order with its name, an empty column,
 * the nominal with currency, and the term from its start to the end of its phases. Clicking a name
 * activates the loan stored as that cell's link.
 */
using Evdavik.Elements.Table;
using Evdavik.Render;
using System.Drawing;

namespace norlebex.KreditSpiegel
{
    public class RenderKredite : TableRenderInfo
    {
        private Kreditinventar ki;

        protected void ErgLine(BaseKredit kredit)
        {
            TableRow row = table.AddRow();
            TableCell cell = new TableCell(kredit.bezeichnung, false);
            cell.link = kredit;
            cell.Clicked += OnKreditClicked;
            row.AddCell(cell);
            row.AddCell(string.Empty, false);
            row.AddCell(string.Format("{0:#,##0} {1}", kredit.nominal, kredit.waehrung), false);
            row.AddCell(string.Format("{0}-{1}", kredit.anfang.ToShortDateString(), kredit.Kreditphasen.ende.ToShortDateString()), false);
        }

        protected void OnKreditClicked(object link)
        {
            ((BaseKredit)link).OnActivate();
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            table.align = ContentAlignment.MiddleRight;

            foreach (BaseKredit kredit in ki.kredite)
            {
                ErgLine(kredit);
            }
            table.KeepAllTogether();
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }

        public void SetData(Kreditinventar ki)
        {
            this.ki = ki;
        }
    }
}
