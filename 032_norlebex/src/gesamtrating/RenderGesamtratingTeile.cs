/*
 * Draws a table with one row for each rating part. Each row holds the part's label, a five-column
 * ball chart of its display value under "negativ"/"positiv" headers, and its internal value. The
 * table is rendered once to measure it. The five chart columns are then widened evenly to use any
 * free page width, and the table is rendered again.
 */
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Services;
using System.Collections.Generic;
using System.Drawing;

namespace norlebex.gesamtrating
{
    public class RenderGesamtratingTeile : Evdavik.Render.TableRenderInfo
    {
        private IEnumerable<IRatingPart> parts;

        public RenderGesamtratingTeile()
        {
            padding.Bottom = 20;
        }

        public override void RenderTable(Evdavik.Render.RenderLayoutArgs r)
        {
            this.table = new TableDef
            {
                CellPadding = 4,
                align = ContentAlignment.TopLeft
            };
            var ls = Evdavik.Central.Instance.Translator();

            // The header row has eight cells laid out as empty, "negativ" spanning two, empty,
            // "positiv" spanning two, empty, empty. This matches the part rows: label, chart
            // spanning five, value, blank.
            var row = table.AddRow();

            row.AddCell();
            var cell = row.AddCell(ls["negativ"]);
            cell.align = ContentAlignment.MiddleLeft;
            cell.colspan = 2;
            row.AddCell();
            cell = row.AddCell(ls["positiv"]);
            cell.align = ContentAlignment.MiddleRight;
            cell.colspan = 2;
            row.AddCell();
            row.AddCell();

            row.CopyProperties(TableStyles.Header);
            row.minheight = 14;

            var ball = new Ball(Color.LightBlue, Color.Blue);

            foreach (var part in parts)
            {
                row = table.AddRow();
                row.AddCell(part.Label).fontsize = 11;

                // The display value is negated and drawn on a -5 to -1 range. A display value of
                // 3, for example, is plotted at -3.
                var c = row.AddCell(new Evdavik.Elements.Chart.RatingCell(ball, (float)(-part.DisplayValue), -5, -1, true, 15));
                c.colspan = 5;

                row.AddCell(part.InternalValue.ToString("0.#")).align = ContentAlignment.MiddleRight;
                row.AddCell(" ").align = ContentAlignment.MiddleRight;
            }

            // The second-to-last row gets a blue bottom rule. With three parts, that is the second
            // part's row.
            var r15Row = table.rows[table.rows.Count - 2];
            r15Row.BottomFrame = new Pen(Color.Blue, 2);
            r15Row.BottomPadding = 10;

            r15Row.BottomPadding = 20;

            table.Columns[1].minwidth = 40;
            table.Columns[2].minwidth = 40;
            table.Columns[3].minwidth = 40;
            table.Columns[4].minwidth = 40;
            table.Columns[5].minwidth = 40;

            table.Render(r.g);
            // Example: a chart span of 200, a table width of 400 and a page width of 500 give (200
            // + 100) / 5 = 60 per column.
            float colw = table.RealColumnSpanWidth(1, 5);
            if(table.size.Width<r.pagewidth)
                colw+= (r.pagewidth - table.size.Width);
            colw /= 5;

            for (int i = 1; i <= 5; i++)
                table.Columns[i].fixedwidth = (int)System.Math.Round(colw);

            table.Render(r.g);

            table.KeepAllTogether();
        }

        public void SetData(IEnumerable<IRatingPart> parts)
        {
            this.parts = parts;
        }

    }
}
