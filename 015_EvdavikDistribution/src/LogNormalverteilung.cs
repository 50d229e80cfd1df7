/*
 * Factory marked with the key "lognormal". It turns an IllustrateLogNormal set into a constant or
 * a log-normal distribution. The preview samples the density along the distribution's quantiles,
 * so the points crowd where the probability mass lies; with zero deviation it shows a single bar
 * instead.
 */
using Evdavik.Destiny;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Algebra;
using Evdavik.Numerics;
using Constant = Evdavik.Destiny.Constant;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Lognormalverteilung und liefert Verteilungsfunktionen
    /// </summary>
    [Distribution("lognormal")]
    public class LogNormalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustrateLogNormal() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorLogNormal();
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustrateLogNormal n = (IllustrateLogNormal)fd;
            // A fixed set becomes a constant, reusing Constant.Zero when the expected value is 0.
            // Otherwise the expected value and the absolute deviation define the log-normal.
            if (n.IsFix())
                return n.ew == 0 ? (IDistribution)Constant.Zero : (IDistribution)new Constant(n.ew);
            else
                return new LogNormalDistribution(n.ew, n.GetDevAbsolute());
        }

        public override System.Windows.Forms.DataVisualization.Charting.Series SchemeChart(Illustration parameter)
        {
            IllustrateLogNormal p = parameter as IllustrateLogNormal;
            Series s = new Series();
            if (p.GetDevAbsolute() != 0)
            {
                s.ChartType = SeriesChartType.SplineArea;
                LogNormalDistribution n = new LogNormalDistribution(p.ew, p.GetDevAbsolute());
                // With a nonzero deviation the curve is sampled at 101 probabilities from 0 to 1
                // in steps of 0.01.
                for (int i = 0; i <= 100; i++)
                {
                    double d = i / 100.0;
                    // The ends 0 and 1 are clamped to 0.00001 and 0.99999 so the draw stays
                    // strictly inside (0, 1); e.g. i = 0 draws at 0.00001 and i = 50 at 0.5.
                    double w = n.Draw(d == 0 ? 0.00001 : (d >= 1 ? 0.99999 : d));
                    double f = n.Dichte(w);
                    // Points whose density is NaN or infinite are dropped, so the series can hold
                    // fewer than 101 points.
                    if (!f.IsNaNOrInfinity())
                        s.Points.AddXY(w, f);
                }
            }
            else
            {
                // Zero deviation is shown as one column of height 1 at the expected value.
                s.ChartType = SeriesChartType.Column;
                s.Points.AddXY(p.ew, 1);
            }

            return s;
        }
    }
}
