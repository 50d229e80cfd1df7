/*
 * Draws the overall-rating table. It has a row for the balance-sheet rating, one for the
 * soft-facts score, a row of clickable grades from AA to CC, and an informational risk row. The
 * owner passes in the soft facts and document through SetData before rendering. Clicking a grade
 * stores its position in sfdata.gesamt and raises InternalUpdate, so the owner can redraw with the
 * highlight on the new choice.
 */
using Evdavik;
using System.Drawing;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Render;
// using Evdavik.Values;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using teldarel.common;
using teldarel.data;
using teldarel.rating;

namespace norlebex.FinanzNav
{
    public class RenderGesamtrating : TableRenderInfo
    {

        public delegate void InternalUpdateEventHandler();
        public event InternalUpdateEventHandler InternalUpdate;
        protected RDoc data;
        protected SoftFacts sfdata;

        public RenderGesamtrating()
            : base()
        {
            padding.Bottom = 20;
        }


        /// <summary>
        /// link is the 1-based position set in RenderTable, so clicking "BBB" (index 2) stores 3.
        /// </summary>
        protected void OnLinkClicked(object link)
        {
            sfdata.gesamt = (int)link;
            InternalUpdate?.Invoke();
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            //
            // Rendern des reinen Ratings gesamt
            //
            table = new TableDef();
            table.CellPadding = (object)4;
            table.align = ContentAlignment.TopLeft;

            int i;
            TableRow row = table.AddRow();
            row.AddCell();
            TableCell cell = row.AddCell("positiv");
            cell.align = ContentAlignment.MiddleLeft;
            cell.colspan = 5;
            row.AddCell();
            cell = row.AddCell("negativ");
            cell.align = ContentAlignment.MiddleRight;
            cell.colspan = 5;
            row.AddCell() ;
            row.AddCell() ;
            row.CopyProperties(TableStyles.Header);
            row.minheight = 14;

            Ball ball = new Ball(Color.LightBlue, Color.Blue);
            string[] titles = new string[] { "AA", "A", "BBB+", "BBB", "BBB-", "BB+", "BB", "B+", "B-", "CCC", "CC" };
            // Rating
            double r15 = ((PropertyProvider)data.planungen[0])["finanzrating"];
            row = table.AddRow();
            row.AddCell("Bilanzrating").fontsize = 10f;
            norlebex.KreditSpiegel.DispoKennzahl dkr = norlebex.KreditSpiegel.KSSetup.Dispokennzahlen().Kennzahlen[0];
            // The rating and both bounds of the first Dispo ratio are negated together, so the
            // ball keeps its relative place. For example, a rating of 3 with WorstCase 5 and
            // BestCase 1 is drawn as -3 on a scale from -5 to -1, the same halfway point.
            row.AddCell(new RatingCell(ball, (float)(-r15), (float)(-dkr.WorstCase), (float)(-dkr.BestCase), true, 12f)).colspan = titles.Length;
            row.AddCell();

            // Soft Facts
            row = table.AddRow();
            row.AddCell("Soft-Facts").fontsize = 10f;
            // softgesamt is the 1-to-5 choice made in the soft-rating table, drawn here on a fixed
            // 1 to 5 scale.
            row.AddCell(new RatingCell(ball, (float)(sfdata.softgesamt), 1f, 5f, true, 12f)).colspan = titles.Length;
            row.AddCell();
            row.BottomPadding = 10;

            //  Gesamtrating
            row = table.AddRow();
            row.TopFrame = new Pen(Color.DarkBlue, 2f);
            row.AddCell("Gesamtrating (bitte auswählen)").fontsize = 10f;
            // Each grade cell carries its 1-based position as its link, and the cell matching
            // sfdata.gesamt is highlighted. A stored value outside 1 to 11 highlights none.
            for (i = 0; i < titles.Length; i++)
            {
                cell = new TableCell(titles[i]);
                cell.link = (i + 1);
                cell.Clicked += OnLinkClicked;
                if (i + 1 == sfdata.gesamt)
                    cell.brush = Brushes.Orange;
                row.AddCell(cell);
            }
            row.AddCell();
            row.BottomPadding = 10;

            //  Risiken (zur info)
            row = table.AddRow();
            row.AddCell("Risiken (zur Info)").fontsize = 10f;
            float rf;
            teldarel.data.Risikoinventar ri = Evdavik.Services._RIServicesExtension.Risikoinventar(data.doc);
            // The overall risk result for the inventory is computed with the risk simulation
            // options and the first planning, then converted with P_To_R15 for this row.
            rf = BaseRatingData.P_To_R15(new GesamtRating1().RRisikoGesamtrating(ri.Risiken, SimOptions.RisikoOptions(), data.planungen[0]));
            row.AddCell(new RatingCell(ball, rf, 1f, 5f, true, 15f)).colspan = titles.Length;
            row.AddCell(" ").align = ContentAlignment.MiddleRight;
            row.BottomPadding = 20;


            // Columns 1 to 11 are the grade columns, one per title.
            for (i = 1; i <= titles.Length; i++)
                table.Columns[i].fixedwidth = 45;
            table.Render(r.g);
            table.KeepAllTogether();
        }

        public void SetData(SoftFacts sfd, IDocument data)
        {
            sfdata = sfd;
            this.data = new RDoc(data);
        }
    }
}
