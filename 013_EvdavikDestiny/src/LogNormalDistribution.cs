/*
 * Draws lognormal values by inverse transform. A uniform number from the generator, or a given
 * level, is mapped through the normal quantile with the log-scale parameters, exponentiated and
 * then shifted by the offset. Dichte evaluates the matching density at x minus the offset.
 */
using static Evdavik.Central;
using System;




namespace Evdavik.Destiny
{
    public class LogNormalDistribution : IDistribution
    {
        protected Generator m_Generator;

        public const double SQRT_2PI = 2.506628274631;

        /// <summary>
        /// Leaves m_mu at its default 0, so draws follow the standard lognormal.
        /// </summary>
        public LogNormalDistribution()
        {
            m_Generator = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
            m_sigma = 1;
            m_offset = 0;
        }
        public Generator Generator
        {
            get
            {
                return m_Generator;
            }
            set
            {
                m_Generator = value;
            }
        }
        protected readonly double m_mu;
        protected readonly double m_sigma;
        protected readonly double m_offset;

        /// <summary>
        /// mu and sigma are read as the mean and standard deviation of the lognormal value and
        /// converted to log-scale parameters, which needs mu &gt; 0. For example, mu 1 and sigma 1
        /// give m_sigma = sqrt(ln 2) ≈ 0.833 and m_mu = -ln(2)/2 ≈ -0.347, with offset 0.
        /// </summary>
        public LogNormalDistribution(double mu, double sigma)
        {
            m_Generator = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
            m_sigma = Math.Sqrt(Math.Log(((sigma * sigma) / (mu * mu)) + 1));
            m_mu = Math.Log(mu) - (m_sigma * m_sigma * 0.5);
        }

        public LogNormalDistribution(double mu, double sigma, double offset) : this(mu, sigma)
        {
            m_offset = offset;
        }
        public double DrawLocked()
        {
            double rand;
            // Only fetching the uniform number is locked, so threads sharing the generator do not
            // interleave inside it; the transform runs outside the lock.
            lock (m_Generator)
            {
                rand = m_Generator.NextDouble();
            }
            return Math.Exp(norm.qnorm(rand, m_mu, m_sigma)) + m_offset;
        }
        public double Draw()
        {
            return Math.Exp(norm.qnorm(m_Generator.NextDouble(), m_mu, m_sigma)) + m_offset;
        }
        public double Draw(double niveau)
        {
            return Math.Exp(norm.qnorm(niveau, m_mu, m_sigma)) + m_offset;
        }
        public static double LogNormalDichte(double x, double mu, double sigma)
        {
            // A zero sigma returns density 0 instead of dividing by zero.
            if (sigma == 0)
            {
                return 0;
            }
            return Math.Exp(-1.0 * ((Math.Log(x) - mu) * (Math.Log(x) - mu)) / (2.0 * sigma * sigma)) / (x * sigma * SQRT_2PI);
        }
        public double Dichte(double x)
        {
            return LogNormalDichte(x - m_offset, m_mu, m_sigma);
        }
    }
}
