namespace norlebex.BeteiligungsControlling
{
    using Evdavik.Elements.Chart;
    using Evdavik.Elements.Table;
    using Evdavik.Documents;
    using Evdavik.Formatting;
    using Evdavik.Render;
    using System.Drawing;

    public class RenderPortfoliomatrix : ChartRenderInfo, IRenderDocument
    {
        public Color[] farben;

        public RenderPortfoliomatrix(string titel, string xtitel, string ytitel, bool printing)
        {
            this.farben = new Color[] { Color.White, Color.Yellow, Color.Red, Color.Orange, Color.Green, Color.Olive, Color.Blue, Color.DarkBlue, Color.Black };
            this.chart = new RPortfolioChart(titel, xtitel, ytitel, printing);
            this.MaxSize = new Point(450, 200);
            this.MinSize = new Point(200, 100);
            this.padding.Bottom = 10;
            this.InnerPadding.Top = 5;
            this.InnerPadding.Bottom = 5;
            this.InnerPadding.Left = 5;
            this.InnerPadding.Right = 5;
        }

        public void setdata(float x, float y)
        {
            ((RPortfolioChart)this.chart).SetData(x, y);
        }

        public void setdata(PointF[] data)
        {
            ((RPortfolioChart)this.chart).SetData(data);
        }

        public void SetDocument(IDocument doc)
        {
        }

        public void SetLegende(string[] items)
        {
            this.chart.Legende.Table = new TableDef();
            int num = 0;
            foreach (string str in items)
            {
                TableRow row = this.chart.Legende.Table.AddRow();
                row.AddCell(new CircleCell(num, 12f, new Size(0x10, 0x10)));
                num++;
                row.AddCell(str, false);
            }
            this.chart.Legende.Table.CellPadding = 2;
            this.chart.Legende.Table.BoxFrame = Pens.DarkGray;
        }

        public void SetTitle(string xaxis, string yaxis, INumberFormat<double> xaxisformat, INumberFormat<double> yaxisformat)
        {
            ((RPortfolioChart)this.chart).XAxis.Titel.Text = xaxis;
            ((RPortfolioChart)this.chart).XAxis.numberformat = xaxisformat;
            ((RPortfolioChart)this.chart).YAxis.Titel.Text = yaxis;
            ((RPortfolioChart)this.chart).YAxis.numberformat = yaxisformat;
        }
    }
}
