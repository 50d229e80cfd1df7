/*
 * Wraps an RPortfolioChart. setdata reads the business fields, success potential and industry
 * rating from the document and passes them to the chart. It then builds a legend table with one
 * row per field, holding a numbered circle and the field's name.
 */
using Evdavik.Render;
using Evdavik.Elements.Render;
using Evdavik.Elements.Table;
using Evdavik.Elements.Chart;
using Evdavik.Documents;
using Evdavik.Controls;

using teldarel.data;
using teldarel.data.value;
using teldarel.data.collection;
using teldarel.data.management;

namespace norlebex.GFAnalyse
{
    public class RenderMarktportfolio : ChartRenderInfo
    {
        public RenderMarktportfolio(bool printing)
        {
            chart = new RPortfolioChart(printing);
            // The portfolio chart's constructor already clears this flag, so this sets it again.
            chart.YAxis.witharrow = false;
        }

        public void setdata(ref IDocument unt)
        {
            ((RPortfolioChart)chart).setdata(
                unt.Get<Geschaeftsfelder>(GFExtension.SGF),
                unt.Get<Erfolgspotential>(GFExtension.EP),
                unt.Get<BranchenRating>(GFExtension.Branchenrating));

            chart.Legende.Table = new TableDef();
            int index = 0;
            foreach (var gf in unt.Get<Geschaeftsfelder>(GFExtension.SGF)._items)
            {
                var row = chart.Legende.Table.AddRow() as TableRow;
                // The circle number follows the field order in the document.
                row.AddCell(new CircleCell(index, 12, new System.Drawing.Size(16, 16)));
                index++;

                row.AddCell(gf.lang);
            }
            chart.Legende.Table.CellPadding = 2;
            chart.Legende.Table.BoxFrame = System.Drawing.Pens.DarkGray;
        }
    }
}
