/*
 * Sets up the risk matrix chart. The constructor creates an RMatrixChart in landscape with a
 * translated title, fixed axis titles and axis maxima of 300 and 20. setdata passes the legend and
 * relevance data to the chart and replaces both axis titles with translated formats that include
 * the currency. When printing, render first enlarges the minimum size to almost the whole page.
 */
using norlebex.Risiken.data;
using teldarel.data;
// using teldarel.Formatting;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
// using Evdavik.Functional;
// using Evdavik.Invariant;
using Evdavik.Render;
using Evdavik.Services;
// using Evdavik.Solution;
using System;
using System.Drawing;

namespace norlebex.Risiken
{
    public class RenderRisikomatrix : ChartRenderInfo
    {
        //Constructor
        public RenderRisikomatrix()
        {
            this.chart = new RMatrixChart();

            ILocalizeString t = Evdavik.Services._CentralServices.Translator(Central.Instance);

            this.chart.titel.Text = t["Risikomatrix.Title"];
            this.Landscape = true;
            this.chart.YAxis.Titel.Text = "Höchstschadenswert";
            this.chart.XAxis.Titel.Text = "Erwartungswert";
            this.chart.YAxis.maxvalue = 300;
            this.chart.XAxis.maxvalue = 20;
        }

        public override void render(RenderLayoutArgs r)
        {
            if (r.printing)
            {

                // Fills the page minus a 10-unit margin in each direction before the base class
                // lays out the chart.
                MinSize = new Point((int)Math.Round(r.pagewidth - 10f), (int)Math.Round(r.defaultpageheight - 10f));
            }

            base.render(r);
        }

        public void setdata(Legende legende, RisikoRelevanz risikorelevanz, string waehrung)
        {
            ((RMatrixChart)this.chart).SetData(legende, risikorelevanz);
            ILocalizeString t = Evdavik.Services._CentralServices.Translator(Central.Instance);
            // The currency fills the translated format's placeholder for both axes.
            this.chart.YAxis.Titel.Text = string.Format(t["Risikomatrix.YAxis"], waehrung);
            this.chart.XAxis.Titel.Text = string.Format(t["Risikomatrix.XAxis"], waehrung);
        }
    }
}
