// Chart of the valuation's payment base over the simulated years: mean line and 5%-95% quantile range.
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Aggr.Charts;
using Evdavik.Documents;
using Evdavik.Services;

namespace norlebex.UWert.Reports
{
    /// <summary>
    /// Draws one member's simulated results for one alternative: for each year, a band from the 5%
    /// to the 95% quantile, with the mean as a line over it.
    /// </summary>
    public class RangeChartContent : ChartContent
    {
        public RangeChartContent(string member, int alternative) : base(member, alternative) { }

        public override Chart CreateMSChart(IReadonlyDoc doc)
        {
            var chart = new Chart { Width = 600, Height = 300 };
            chart.ChartAreas.Add(new ChartArea("main"));
            chart.Titles.Add(new Title(title)); // Mono has no TitleCollection.Add(string)
            var range = new Series("range") { ChartType = SeriesChartType.Range, YValuesPerPoint = 2 };
            var mean = new Series("mean") { ChartType = SeriesChartType.Line, BorderWidth = 2 };
            chart.Series.Add(range);
            chart.Series.Add(mean);
            var findings = doc.Findings();
            // Without findings the chart is returned with its title and both series but no points.
            if (findings == null) return chart;
            for (int year = 0; year < findings.MaxPeriods; year++)
            {
                var r = findings.Result[memberitem, year, alternative];
                // A year with no result for this member and alternative gets no point in either
                // series, so the two series stay aligned by year.
                if (r == null) continue;
                // The range series takes two y values per point, low then high.
                range.Points.AddXY(year, r.Quantilwert(0.05), r.Quantilwert(0.95));
                mean.Points.AddXY(year, r.mw);
            }
            return chart;
        }
    }
}
