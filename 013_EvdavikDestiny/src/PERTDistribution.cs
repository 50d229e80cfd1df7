/*
 * Produces PERT samples by configuring a four-parameter beta distribution from min, mode, max and
 * the weight lambda, then delegating every draw to it. UpdateHelpers must run after any change to
 * these parameters or to the beta instance, because it derives the beta shape values. The
 * generator is shared with the inner beta and also serves as the lock object for DrawLocked.
 */
using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// implements beta-distribution for given parameters
	/// </summary>
	public class PERTDistribution : IDistribution
	{
		private Generator m_Generator;

		private Beta4Distribution m_beta;
		private double m_min;
		private double m_mod;
		private double m_max;
		private double m_width;
		private double m_lambda;
		public PERTDistribution() : this(new StandardGenerator()) { }
		public PERTDistribution(Generator generator)
		{
			m_Generator = generator;
			m_beta = new Beta4Distribution(generator);
			m_min = 0;
			m_max = 1.0;
			m_mod = 0.5;
			m_lambda = 4.0;
			UpdateHelpers();
		}
		public PERTDistribution(double min, double mod, double max, double lambda) : this(min, mod, max, lambda, new StandardGenerator()) { }
		public PERTDistribution(double min, double mod, double max, double lambda, Generator generator)
		{
			m_Generator = generator;
			m_beta = new Beta4Distribution(generator);
			m_min = min;
			m_mod = mod;
			m_max = max;
			m_lambda = lambda;
			UpdateHelpers();
		}

		private void UpdateHelpers()
		{
			m_width = m_max - m_min;
			// Weighted mean in which the mode counts lambda times: min 0, mode 0.5, max 1 and
			// lambda 4 give (0 + 2 + 1)/6 = 0.5.
			double mu = (m_min + m_lambda * m_mod + m_max) / (m_lambda + 2);

			m_beta.Minimum = m_min;
			// Alpha in the simplified form, which stays defined for a symmetric mode, as with the
			// defaults.
			m_beta.Alpha = 1 + m_lambda * (m_mod - m_min) / (m_max - m_min);
			// Beta is set so that the beta mean equals mu; with the defaults, alpha = 1 + 4*0.5 =
			// 3 and beta = 3*(1-0.5)/(0.5-0) = 3.
			m_beta.Beta = m_beta.Alpha * (m_max - mu) / (mu - m_min);
			m_beta.Maximum = m_max;
		}
		public double NextDouble() => m_beta.NextDouble();

        public double Draw() => NextDouble();
        public double Draw(double niveau) => throw new NotSupportedException();
        public double DrawLocked()
		{
			lock (m_Generator)
			{
				return NextDouble();
			}
		}
		public Generator Generator
		{
			get
			{
				return m_Generator;
			}
			set
			{
				// Replaces the lock target and the generator used by m_beta.
				m_Generator = value;
				m_beta = new Beta4Distribution(value);
				UpdateHelpers();
			}
		}
		public void StartDichte() => m_beta.StartDichte();
		public double Dichte(double x) => m_beta.Dichte(x);
	}
}
