using System;

namespace Evdavik.Destiny
{
    /// <summary>
    /// Gamma distribution with shape Alpha and scale Theta, drawn from the given generator
    /// (Marsaglia-Tsang; shapes below 1 through the boost x·U^(1/alpha)). BetaDistribution uses two
    /// of them with Theta = 1. As a scenario's loss (037 factory "Power") its quantiles come from the
    /// Wilson-Hilferty approximation.
    /// </summary>
    public class GammaDistribution : IDistribution
    {
        private Generator m_generator;

        public GammaDistribution(Generator generator)
        {
            m_generator = generator ?? throw new ArgumentNullException(nameof(generator));
        }

        public double Alpha { get; set; } = 1;
        public double Theta { get; set; } = 1;

        public Generator Generator { get => m_generator; set => m_generator = value; }

        public double Draw() => NextDouble();

        public double DrawLocked() { lock (m_generator) return NextDouble(); }

        /// <summary>The quantile at the level: Alpha·Theta·(1 - 1/(9·Alpha) + z/(3·√Alpha))³ with z the standard normal quantile, at least 0.</summary>
        public double Draw(double niveau)
        {
            double c = 1 - 1 / (9 * Alpha) + norm.qnorm(niveau) / (3 * Math.Sqrt(Alpha));
            return Math.Max(0, Alpha * Theta * c * c * c);
        }

        public double NextDouble()
        {
            if (Alpha <= 0 || Theta <= 0) throw new ArgumentOutOfRangeException(nameof(Alpha));
            double a = Alpha < 1 ? Alpha + 1 : Alpha;
            double d = a - 1.0 / 3.0, c = 1.0 / Math.Sqrt(9 * d), x, v;
            while (true)
            {
                do
                {
                    x = Normal();
                    v = 1 + c * x;
                } while (v <= 0);
                v = v * v * v;
                double u = m_generator.NextDouble();
                if (u < 1 - 0.0331 * x * x * x * x) break;
                if (Math.Log(u) < 0.5 * x * x + d * (1 - v + Math.Log(v))) break;
            }
            double g = d * v;
            if (Alpha < 1) g *= Math.Pow(1 - m_generator.NextDouble(), 1 / Alpha);
            return g * Theta;
        }

        private double Normal()
        {
            double u1 = 1 - m_generator.NextDouble(), u2 = m_generator.NextDouble();
            return Math.Sqrt(-2 * Math.Log(u1)) * Math.Cos(2 * Math.PI * u2);
        }
    }
}
