using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Destiny;
using Evdavik.Distribution;
using teldarel.data;

namespace norlebex.Risiken.Szenario.Verteilung
{
    /// <summary>The normal distribution with Cornish-Fisher correction for skew and kurtosis (edited by EditNormalCF).</summary>
    [Distribution("NormalCF")]
    public class NormalCFVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration() => new IllustrateNormalCF { Name = Name };

        public override IDistributionControl CreateControl() => new EditNormalCF();

        public override IDistribution CreateDistribution(Illustration fd)
        {
            var n = (IllustrateNormalCF)fd;
            // As the plain normal: no spread gives the expected value itself.
            if (n.IsFix()) return n.ew == 0 ? (IDistribution)Constant.Zero : new Constant(n.ew);
            return new NormalCFDistribution { Mu = n.ew, Sigma = n.GetDevAbsolute(), Skew = n.skew, Kurtosis = n.kurtosis };
        }

        public override Series SchemeChart(Illustration parameter) => null;
    }

    /// <summary>The gamma distribution (shape Alpha, scale Theta; edited by EditPower), drawn by 013's GammaDistribution.</summary>
    [Distribution("Power")]
    public class GammaVerteilung : DistributionFactory
    {
        public override Illustration CreateIllustration() => new IllustrateGamma { Name = Name };

        public override IDistributionControl CreateControl() => new EditPower();

        public override IDistribution CreateDistribution(Illustration fd)
        {
            var g = (IllustrateGamma)fd;
            return new GammaDistribution(Evdavik.Central.Instance.Get(Randomizer.Key).GetDefaultGenerator()) { Alpha = g.Alpha, Theta = g.Theta };
        }

        public override Series SchemeChart(Illustration parameter) => null;
    }

    /// <summary>
    /// Normal distribution whose standard normal quantile z is corrected by the Cornish-Fisher expansion
    /// z + (z²-1)·S/6 + (z³-3z)·K/24 - (2z³-5z)·S²/36 (S skew, K excess kurtosis; both 0 give the normal).
    /// </summary>
    public class NormalCFDistribution : NormalDistribution
    {
        public double Skew { get; set; }
        public double Kurtosis { get; set; }

        public override double Draw(double niveau)
        {
            double z = norm.qnorm(niveau);
            return m_mu + m_sigma * (z + (z * z - 1) * Skew / 6 + (z * z * z - 3 * z) * Kurtosis / 24 - (2 * z * z * z - 5 * z) * Skew * Skew / 36);
        }

        public override double Draw() => Draw(m_Generator.NextDouble());

        public override double DrawLocked()
        {
            double u;
            lock (m_Generator) u = m_Generator.NextDouble();
            return Draw(u);
        }
    }
}
