/*
 * Chart paragraph for the business-field matrix; it starts on a new page and builds a legend from
 * the business fields.
 */
using System.Drawing;
using Evdavik.Render;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Render;
using Evdavik.Documents;

namespace norlebex.GFAnalyse
{
  public class RenderFVMatrix : ChartRenderInfo
  {
    public Color[] farben;

    public RenderFVMatrix(bool printing)
      : base() {
      // The palette has nine colours.
      farben = new Color[] { Color.White, Color.Yellow, Color.Red, Color.Orange, Color.Green, Color.Olive, Color.Blue, Color.DarkBlue, Color.Black };
      this.chart = new RFVMatrixChart(printing);
      ForcePageBreakBefore = true;
    }

    public void setdata(ref Geschaeftsfelder sgf) {
      ((RFVMatrixChart)chart).SetData(sgf);
      this.chart.Legende.Table = new TableDef();
      int i = 0;
      // Legend rows follow _items order; row i gets colour index i, a 12-pixel circle in a 16×16
      // cell, and the field's long name.
      foreach (SGF f in sgf._items) {
        TableRow r = this.chart.Legende.Table.AddRow();
        r.AddCell(new CircleCell(i, 12, new Size(16, 16)));
        i++;
        r.AddCell(f.lang, false);
      }
      this.chart.Legende.Table.CellPadding = 2;
      this.chart.Legende.Table.BoxFrame = Pens.DarkGray;
    }
  }
}
