/*
 * Factory marked with the key "normal". It turns an IllustrateNormal set into a constant or a
 * normal distribution, and also into an allocator that follows the same split. The preview samples
 * the density along the distribution's quantiles; with zero deviation it shows a single bar
 * instead.
 */
using Evdavik.Destiny;
using Evdavik.Basics;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Algebra;
using Evdavik.Numerics;
using Constant = Evdavik.Destiny.Constant;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Beschreibt die Normalverteilung und liefert Verteilungsfunktionen
    /// </summary>
    [Distribution("normal")]
    public class Normalverteilung : DistributionFactory
    {
        public override Illustration CreateIllustration()
        {
            return new IllustrateNormal() { Name = Name };
        }

        public override IDistributionControl CreateControl()
        {
            return new EditorNormal();
        }

        /// <summary>
        /// Follows the same fixed-or-normal split as CreateDistribution. In the normal case
        /// NormalAllocation receives the distribution together with the raw expected value and
        /// deviation.
        /// </summary>
        public override IAllocator CreateAllocator(Illustration fd)
        {
            IllustrateNormal n = (IllustrateNormal)fd;
            // A fixed set yields a constant; an expected value of 0 reuses Constant.Zero.
            if (n.IsFix())
                return n.ew == 0 ? (IAllocator)Constant.Zero : (IAllocator)new Constant(n.ew);
            else
                return new NormalAllocation(new NormalDistribution { Mu = n.ew, Sigma = n.GetDevAbsolute() },
                                            n.ew, n.GetDevAbsolute());
        }

        public override IDistribution CreateDistribution(Illustration fd)
        {
            IllustrateNormal n = (IllustrateNormal)fd;
            // Same rule as in CreateAllocator, so the allocator and the distribution agree for the
            // same parameters.
            if (n.IsFix())
                return n.ew == 0 ? (IDistribution)Constant.Zero : new Constant(n.ew);
            else
                return new NormalDistribution { Mu = n.ew, Sigma = n.GetDevAbsolute() };
        }

        public override Series SchemeChart(Illustration parameter)
        {
            IllustrateNormal p = parameter as IllustrateNormal;
            Series s = new Series();
            if (p.GetDevAbsolute() != 0)
            {
                s.ChartType = SeriesChartType.SplineArea;
                IDistribution n = NormalDistribution.Create(p.ew, p.GetDevAbsolute());
                // With a nonzero deviation the curve is sampled at 101 probabilities from 0 to 1
                // in steps of 0.01.
                for (int i = 0; i <= 100; i++)
                {
                    double d = i / 100.0;
                    // The ends 0 and 1 are clamped to 0.00001 and 0.99999 so the draw stays
                    // strictly inside (0, 1).
                    double w = n.Draw(d == 0 ? 0.00001 : (d >= 1 ? 0.99999 : d));
                    // The density is computed directly by dnorm from the same mean and deviation,
                    // not asked of the drawn distribution.
                    double f = norm.dnorm(w, p.ew, p.GetDevAbsolute());
                    // NaN or infinite densities are skipped, so the series can hold fewer than 101
                    // points.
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
