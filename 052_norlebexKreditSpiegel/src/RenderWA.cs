/*
 * Renders a flat table of the currency hedges passed to SetData, which must precede RenderTable.
 * Each hedge gets one row in stored order with name, empty cell, nominal with currency,
 * begin-to-end period and type name. The hedge itself is kept as the name cell's link, so a click
 * activates it.
 */
using Evdavik.Elements.Table;
using Evdavik.Render;
using System.Drawing;

namespace norlebex.KreditSpiegel
{
    public class RenderWA : TableRenderInfo
    {
        private Waehrungsabsicherungen ki;

        protected void ErgLine(Waehrungsabsicherung kredit)
        {
            TableRow row = table.AddRow();
            TableCell cell = new TableCell(kredit.bezeichnung, false);
            cell.link = kredit;
            cell.Clicked += OnKreditClicked;
            row.AddCell(cell);
            row.AddCell();
            row.AddCell(string.Format("{0:#,##0} {1}", kredit.nominal, kredit.waehrung), false);
            row.AddCell(string.Format("{0}-{1}", kredit.begin.ToShortDateString(), kredit.ende.ToShortDateString()), false);
            row.AddCell(kredit.TypeName(), false);
        }

        /// <summary>
        /// Casts back the hedge that ErgLine stored as the cell link.
        /// </summary>
        protected void OnKreditClicked(object link)
        {
            ((Waehrungsabsicherung)link).OnActivate();
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            table.align = ContentAlignment.MiddleRight;

            foreach (Waehrungsabsicherung kredit in ki.absicherungen)
            {
                ErgLine(kredit);
            }
            table.KeepAllTogether();
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }

        public void SetData(Waehrungsabsicherungen ki)
        {
            this.ki = ki;
        }
    }
}
