/*
 * Draws normal values with the inherited m_mu and m_sigma and clips any negative result to 0,
 * which is why the range reads zero to positive infinity.
 */
using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// normal-distrubutet but not negativ values
	/// </summary>
	public class NormalDistributionPositiv : NormalDistribution, IDistributionRange
	{
		public override double DrawLocked()
		{
			double zufallszahl;
			lock (m_Generator)
			{
				zufallszahl = m_Generator.NextDouble();
			}
			zufallszahl = m_mu + m_sigma * norm.qnorm(zufallszahl);
			// Clipping piles all negative probability mass onto exactly 0; with m_mu 0, half of
			// all draws return 0.
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw()
		{
			double zufallszahl = m_mu + m_sigma * norm.qnorm(m_Generator.NextDouble());
			if (zufallszahl < 0) { return 0; }
			return zufallszahl;
		}
		public override double Draw(double niveau)
		{
			double zufallszahl = m_mu + m_sigma * norm.qnorm(niveau);
			if (zufallszahl < 0) {  return 0; }
			return zufallszahl;
		}

		public double Minimum => 0.0;
        public double Maximum => Double.PositiveInfinity;
    }
}
