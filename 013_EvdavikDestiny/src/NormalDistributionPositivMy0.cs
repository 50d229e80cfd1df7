/*
 * Four NormalDistribution variants use a fixed mean instead of m_mu: the My0 forms centre at 0 and
 * the My1 forms at 1, and the Positiv forms also clip negative results to 0. Each class applies
 * one transform along three paths. DrawLocked holds the lock on m_Generator only while taking the
 * uniform number, Draw calls the generator without a lock, and Draw(niveau) maps a given level
 * through qnorm. NormalDistributionMy0 is the only one without a reported range.
 */
using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// normal-distrubutet with middle 0.0
	/// </summary>
	public class NormalDistributionMy0 : NormalDistribution
	{
		public override double DrawLocked()
		{
			double zufallszahl;
			lock (m_Generator)
			{
				zufallszahl = m_Generator.NextDouble();
			}
			// Example: sigma 2 and a uniform 0.975 give about 2 * 1.96 = 3.92.
			return m_sigma * norm.qnorm(zufallszahl);
		}
		public override double Draw() => m_sigma * norm.qnorm(m_Generator.NextDouble());
        public override double Draw(double niveau) => m_sigma * norm.qnorm(niveau);
    }
	/// <summary>
	/// normal-distrubutet but not negativ values
	/// </summary>
	public class NormalDistributionPositivMy0 : NormalDistribution, IDistributionRange
	{
		public override double DrawLocked()
		{
			double zufallszahl;
			lock (m_Generator)
			{
				zufallszahl = m_Generator.NextDouble();
			}
			zufallszahl = m_sigma * norm.qnorm(zufallszahl);
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw()
		{
			double zufallszahl = m_sigma * norm.qnorm(m_Generator.NextDouble());
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw(double niveau)
		{
			// With mean 0, any niveau below 0.5 gives a negative qnorm, so the whole lower half of
			// the levels maps to 0.
			var zufallszahl = m_sigma * norm.qnorm(niveau);
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public double Minimum => 0.0;
        public double Maximum => Double.PositiveInfinity;
    }
	/// <summary>
	/// normal-distrubutet but not negativ values
	/// </summary>
	public class NormalDistributionPositivMy1 : NormalDistribution, IDistributionRange
	{
		public override double DrawLocked()
		{
			double zufallszahl;
			lock (m_Generator)
			{
				zufallszahl = m_Generator.NextDouble();
			}
			// With mean 1, a result is clipped only when qnorm is below -1/sigma; for sigma 0.5
			// that means levels under about 0.023.
			zufallszahl = 1 + m_sigma * norm.qnorm(zufallszahl);
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw()
		{
			double zufallszahl = 1 + m_sigma * norm.qnorm(m_Generator.NextDouble());
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw(double niveau)
		{
			var zufallszahl = 1 + m_sigma * norm.qnorm(niveau);
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public double Minimum => 0.0;
        public double Maximum => Double.PositiveInfinity;
    }
	/// <summary>
	/// normal-distrubutet with middle 1.0
	/// </summary>
	public class NormalDistributionMy1 : NormalDistribution, IDistributionRange
	{
		public override double DrawLocked()
		{
			double zufallszahl;
			lock (m_Generator)
			{
				zufallszahl = m_Generator.NextDouble();
			}
			return 1 + m_sigma * norm.qnorm(zufallszahl);
		}
		public override double Draw() => 1 + m_sigma * norm.qnorm(m_Generator.NextDouble());
        public override double Draw(double niveau) => 1 + m_sigma * norm.qnorm(niveau);
        /// <summary>
        /// There is no clipping here, so the range is unbounded on both sides.
        /// </summary>
        public double Minimum => Double.NegativeInfinity;
        public double Maximum => Double.PositiveInfinity;
    }
}
