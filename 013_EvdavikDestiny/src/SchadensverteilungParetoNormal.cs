/*
 * Draws a loss from a spliced distribution. A uniform level below q maps to a Pareto-shaped lower
 * tail, a level of 1-q or above maps to a Pareto upper tail, and levels in between map to a normal
 * with mu and sigma. The constructor computes the boundary quantities once. Create returns a
 * constant or a plain normal instead when sigma is zero or grenze lies outside (0,1). Draw() locks
 * m_generator only to take the uniform number and then goes through Draw(niveau).
 */
using System;
using Evdavik.Algebra;
using Evdavik.Numerics;

namespace Evdavik.Destiny
{
	/// <summary>
	///  hier entstehen Schäden entweder mit geringer Wahrscheinlichkeit als Extremschäden in den
	/// Pareto-Schwanzverteilungen oder mit unendlicher Wahrscheinlichkeit aus einer Standardnormalverteilung
	/// </summary>
	public class SchadensverteilungParetoNormal : Schadensverteilung
	{
		protected readonly double m_mu;
		protected readonly double m_sigma;
		protected readonly double m_q;
		protected readonly double m_w;
		protected readonly double m_2mu;
		protected readonly double m_1a;
		protected readonly double m_1q;
		protected readonly double m_s;
		protected readonly double m_potenz;

		public SchadensverteilungParetoNormal(double mu, double sigma, double potenz, double grenze)
		{
			if (!sigma.IsNonNegativeNumber())
				throw new InvalidOperationException("Sigma < 0; Invalid Parameter");
			if (mu.IsNaNOrInfinity())
				throw new InvalidOperationException("EW = undef");

			if (grenze < 0 || grenze > 1) 
				throw new InvalidOperationException("grenze not in [0;1]");

			m_mu = mu;
			m_2mu = 2 * mu;
			m_sigma = sigma;
			m_potenz = potenz;
			// q is the smaller tail share, so grenze 0.9 and 0.1 both give 0.1. The value 0.5
			// becomes 0.49999 so the middle band from q to 1-q keeps a positive width.
			m_q = grenze == 0.5 ? 0.49999 : (grenze > 0.5 ? 1 - grenze : grenze);
			m_1a = 1.0 / potenz;
			m_1q = 1 - m_q;
			m_s = norm.qnorm(m_1q);
			// w joins the upper tail to the normal: at 1-niveau = q, w / q^(1/potenz) equals mu +
			// s*sigma, the normal quantile at 1-q.
			m_w = (m_mu + m_s * sigma) * Math.Pow(m_q, m_1a);
		}
        public static IDistribution Create(double mu, double sigma, double potenz, double grenze)
		{
			// A sigma of 0 leaves no spread, so the constant mu is returned whatever the other
			// parameters are.
			if (sigma == 0) return new Constant(mu);
			if (grenze <= 0 || grenze >= 1)
			{
				if (mu == 0)
					return new NormalDistributionMy0() { Sigma = sigma };
				else
					return new NormalDistribution() { Mu = mu, Sigma = sigma };

			}
			else
				return new SchadensverteilungParetoNormal(mu, sigma, potenz, grenze);
		}
		public override double Draw()
		{
			double niveau;
			lock (m_generator)
			{
				niveau = m_generator.NextDouble();
			}
			return Draw(niveau);
		}
        public override double Draw(double niveau)
		{
			if (niveau < m_q)
			{
				// The lower tail mirrors the upper one around mu: at niveau = q it gives 2mu - (mu
				// + s*sigma) = mu - s*sigma, the normal quantile at q.
				return m_2mu - m_w / Math.Pow(niveau, m_1a);
			}
			else if (niveau < m_1q)
			{
				return norm.qnorm(niveau, m_mu, m_sigma);
			}
			else
			{
				return m_w / Math.Pow(1 - niveau, m_1a);
			}
		}

		public double GenerateSchaden(double sigma, double potenz)
		{
			double niveau;
			lock (m_generator)
			{
				niveau = m_generator.NextDouble();
			}
			return GenerateSchaden(niveau, sigma, potenz);
		}
		/// <summary>
		/// Same shape as Draw(niveau), but sigma and potenz come with each call, while q, s and mu
		/// still come from the constructor.
		/// </summary>
		public double GenerateSchaden(double niveau, double sigma, double potenz)
		{

			if (niveau < m_q)
			{
				return m_2mu - (m_mu + m_s * sigma) * Math.Pow(m_q / niveau, 1 / potenz);
			}
			else if (niveau < m_1q)
			{
				return norm.qnorm(niveau, m_mu, sigma);
			}
			else
			{
				return (m_mu + m_s * sigma) * Math.Pow(m_q / (1 - niveau), 1 / potenz);
			}
		}
		public double Dichte(double niveau)
		{
			return Math.Pow(m_w / niveau, m_potenz) * m_potenz / niveau;
		}
		public override string ToString()
		{
			return $"{name}=Pareto-Normalverteilt N({m_mu}, {m_sigma}), q={m_q}, " +
				$"1a=1/potenz={m_1a}, 1q=1-q={m_1q}, w=NormInv(q, 0.0, sigma) * 1q^1a={m_w}";
		}
		public override int MinimumSample()
		{
			return 10000;
		}
	}
}
