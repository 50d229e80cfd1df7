/*
 * Sets up an effect chart that plots result effect on the X axis against risk effect on the Y
 * axis. Both axes use percentages with one decimal and localized titles, and the chart is limited
 * to 600 by 250. setdata loads one period's findings, if any, and titles the chart with the
 * absolute year.
 */
using norlebex.Divers;
using teldarel.common;
using Evdavik;
using Evdavik.Elements.Chart;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;
using System.Drawing;

namespace norlebex.KreditSpiegel
{
    public class RenderWirkungsmatrix : ChartRenderInfo
    {
        public RenderWirkungsmatrix()
            : base(new WirkungsChart())
        {
            ILocalizeString translator = Central.Instance.Translator();
            chart.YAxis.Titel.Text = translator["VC.Risikowirkung"];
            chart.XAxis.Titel.Text = translator["VC.Ergebniswirkung"];
            chart.XAxis.numberformat = currency.percentonedigit;
            chart.YAxis.numberformat = currency.percentonedigit;
            MaxSize = new Point(600, 250);
        }

        /// <summary>
        /// year is an offset from firstyear, so offset 2 gives the title firstyear + 2. Without
        /// findings, only the title changes.
        /// </summary>
        public void setdata(Findings sim, int year, int firstyear)
        {
            if (sim != null)
                ((WirkungsChart)chart).SetData(sim, year);
            chart.titel.Text = (year + firstyear).ToString();
        }
    }
}
