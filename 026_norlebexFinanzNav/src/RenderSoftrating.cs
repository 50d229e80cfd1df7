/*
 * Draws the soft-facts table. For each perspective of the soft-facts definition there is a bold
 * title row, then one row per group with a ball showing that group's stored score on a 1 to 5
 * scale. A row of five clickable grades follows. Clicking a grade stores it in sfdata.softgesamt
 * and raises InternalUpdate so the owner can redraw; the overall-rating table shows that same
 * value in its Soft-Facts row.
 */
using Evdavik;
using System.Drawing;
using Evdavik.Render;
// using Evdavik.Values;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Documents;
using norlebex.FinanzNav.definition;

namespace norlebex.FinanzNav
{
    public class RenderSoftrating : TableRenderInfo
    {
        public delegate void InternalUpdateEventHandler();
        public event InternalUpdateEventHandler InternalUpdate;

        protected IDocument data;
        protected SoftFacts sfdata;

        public RenderSoftrating() : base()
        { 
            padding.Bottom = 20;
        }


        /// <summary>
        /// link is 1 for "++" up to 5 for "--", so clicking "o" stores 3.
        /// </summary>
        protected void OnLinkClicked(object link)
        {

            sfdata.softgesamt = (int)link;
            InternalUpdate?.Invoke();
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            //
            // Rendern der einzelnen Perspektiven
            //
            table = new TableDef();
            table.CellPadding = (object)4;
            table.align = ContentAlignment.TopLeft;

            int i;
            TableRow row = table.AddRow();
            row.AddCell();
            TableCell cell = row.AddCell("++");
            cell = row.AddCell("+");
            cell = row.AddCell("o");
            cell = row.AddCell("-");
            cell = row.AddCell("--");
            row.align = ContentAlignment.MiddleLeft;
            row.CopyProperties(TableStyles.Header);
            row.minheight = 14;

            Ball ball = new Ball(Color.LightBlue, Color.Blue);
            var sf = SFExtension.SoftFacts;

            for (i = 0; i < sf.perspektiven.Length; i++)
            {
                row = table.AddRow();
                cell = row.AddCell(sf.perspektiven[i].title);
                cell.fontsize = 10f;
                cell.bold = true;
                row.AddCell().colspan = 5;
                row.AddCell();
                for (int j = 0; j < sf.perspektiven[i].gruppen.Length; j++)
                {
                    row = table.AddRow();
                    row.AddCell(sf.perspektiven[i].gruppen[j].bezeichnung).fontsize = 10f;
                    // The score is looked up in sfdata by the group's nr, not by its position in
                    // the loop.
                    row.AddCell(new RatingCell(ball, (float)sfdata[sf.perspektiven[i].gruppen[j].nr], 1f, 5f, true, 12f)).colspan = 5;
                    row.AddCell();
                }
            }
            string[] titles = new string[] { "++", "+", "o", "-", "--" };
            // The padding goes on the last row added in the loops, which spaces it from the
            // selection row below.
            row.BottomPadding = 10;
            row = table.AddRow();
            row.TopFrame = new Pen(Color.DarkBlue, 2f);
            row.AddCell("Softrating (bitte auswählen)").fontsize = 10f;
            // The cell whose 1-based position equals softgesamt is highlighted orange; a value
            // outside 1 to 5 highlights none.
            for (i = 0; i < titles.Length; i++)
            {
                cell = new TableCell(titles[i]);
                cell.link = (i + 1);
                cell.align = ContentAlignment.MiddleCenter;
                cell.Clicked += OnLinkClicked;
                if (i + 1 == sfdata.softgesamt)
                    cell.brush = Brushes.Orange;
                row.AddCell(cell);
            }
            row.AddCell();
            row.BottomPadding = 10;
            // Column 0 holds titles, and columns 1 to 5 line up with the five grade headings.
            table.Columns[0].maxwidth = 400;
            table.Columns[1].fixedwidth = 40;
            table.Columns[2].fixedwidth = 40;
            table.Columns[3].fixedwidth = 40;
            table.Columns[4].fixedwidth = 40;
            table.Columns[5].fixedwidth = 40;
            table.Render(r.g);
            table.KeepAllTogether();
        }

        public void SetData(SoftFacts sfd, IDocument data)
        {
            sfdata = sfd;
            this.data = data;
        }

    }
}
