using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// Implements a random number generator that generates random variables
	/// from a power distribution. Typical probability density function have
	/// form kx^(1/alpha-1).
	/// </summary>
	public class PowerDistribution : IDistribution
	{
		private Generator m_Generator;
		private double alpha;
		private double beta;

		//Helper variables
		private double helper1;

		/// <summary>
		/// Gets or sets the Generator.
		/// </summary>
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
		/// <summary>
		/// Gets or sets the exponent of the power function.
		/// </summary>
		public double Alpha
		{
			get
			{
				return alpha;
			}
			set
			{
				if (this.IsValidAlpha(value))
				{
					alpha = value;
					this.UpdateHelpers();
				}
			}
		}

		/// <summary>
		/// Gets or sets the scale factor.
		/// </summary>
		public double Beta
		{
			get
			{
				return beta;
			}
			set
			{
				// beta is not used by a helper, so no refresh is needed, unlike Alpha.
				if (this.IsValidBeta(value))
				{
					beta = value;
				}
			}
		}
		/// <summary>
		/// Initializes a new instance of PowerPowerDistribution with default 
		/// random number generator, alpha = 1.0 and beta=1.0.
		/// </summary>
		public PowerDistribution() : this(new StandardGenerator()) { }

		/// <summary>
		/// Initializes a new instance of PowerPowerDistribution with a given 
		/// random number generator, alpha = 1.0 and beta=1.0.
		/// </summary>
		/// <param name="generator">Random number generator.</param>
		public PowerDistribution(Generator generator)
		{
			m_Generator = generator;
			alpha = 1;
			beta = 1;

			this.UpdateHelpers();
		}
		/// <summary>
		/// Bypasses the validation of the property setters, so non-positive alpha or beta are
		/// accepted here.
		/// </summary>
		public PowerDistribution(double alpha, double beta) : this()
		{
			this.alpha = alpha;
			this.beta = beta;
			this.UpdateHelpers();
		}
		public PowerDistribution(double alpha, double beta, Generator generator) : this(alpha, beta)
		{
			m_Generator = generator;
		}

		/// <summary>
		/// Returns true whether given value is valid exponent of the power function.
		/// </summary>
		/// <param name="value">Value to be checked.</param>
		/// <returns>True, if value is valid exponent of the power function, otherwise false.</returns>
		public bool IsValidAlpha(double value)
		{
			return value > 0;
		}

		/// <summary>
		/// Returns true whether given value is valid scale factor.
		/// </summary>
		/// <param name="value">Value to be checked.</param>
		/// <returns>True, if value is valid scale factor, othewise false.</returns>
		public bool IsValidBeta(double value)
		{
			return value > 0;
		}

		/// <summary>
		/// Updates helper variables.
		/// </summary>
		private void UpdateHelpers()
		{
			helper1 = 1 / alpha;
		}

		/// <summary>
		/// Generates a next random number.
		/// </summary>
		/// <returns>Next random number.</returns>
		public double NextDouble() => Math.Pow(this.Generator.NextDouble(), helper1) / beta;

        public double Draw() => NextDouble();
        public double Draw(double niveau) => throw new NotSupportedException("power-distribution has no inverse");
        public double DrawLocked()
		{
			lock (m_Generator)
			{
				return NextDouble();
			}
		}
	}
	/// <summary>
	/// Negates an inner draw with a given probability, e.g. 0.3 gives floor(0.3*int.MaxValue) =
	/// 644245094.
	/// </summary>
	public class SignReverseDistribution : IDistribution, IDistributionRange
	{
		private Generator m_Generator;
		/// <summary>
		/// probability of occurence higher values than int.MaxValue
		/// </summary>
		private int i_probability;
		private IDistribution m_internal;
		public SignReverseDistribution(IDistribution distribution, double probability)
		{
			// Only values at or above 1 are rejected. Zero or negative gives a threshold that
			// Next() never falls below, so no flip.
			if (probability >= 1) throw new ArgumentOutOfRangeException("SignReverseDistribtion probability >= 1.0");
			// int.MaxValue = 2147483647 => i_prob below
			i_probability = (int)Math.Floor(probability * int.MaxValue);
			if (distribution == null) throw new ArgumentNullException("SignReverseDistribution distribution==null");
			m_internal = distribution;
			m_Generator = Central.Instance.Get(Randomizer.Key).GetDefaultGenerator();
		}

		public double Draw()
		{

			if (m_Generator.Next() < i_probability)
				return -m_internal.Draw();
			return m_internal.Draw();
		}
        public double Draw(double niveau)
        {
			throw new NotSupportedException("SignReverseDistribution cannot produce random number without Generator");
		}

		public double DrawLocked()
		{
			bool occurence;
			lock (m_Generator)
			{
				occurence = m_Generator.Next() < i_probability;
			}
			
            if (occurence)
				return -m_internal.DrawLocked();
			return m_internal.DrawLocked();
		}

		public Generator Generator
		{
			get { return m_Generator; }
			set { m_Generator = value; }
		}

		public double Minimum
		{
			get
			{
				if (!(m_internal is IDistributionRange)) return Double.NegativeInfinity;
				// The range is symmetric under the flip, so the minimum is the smaller of min and
				// -max.
				return Math.Min(((IDistributionRange)m_internal).Minimum, -((IDistributionRange)m_internal).Maximum);
			}
		}
		public double Maximum
		{
			get
			{
				if (!(m_internal is IDistributionRange)) return Double.PositiveInfinity;
				return Math.Max(((IDistributionRange)m_internal).Maximum, -((IDistributionRange)m_internal).Minimum);
			}
		}
	}
	/// <summary>
	/// takes the negativ number of the distribution
	/// </summary>
	public class FixedSignReverseDistribution : IDistribution, IDistributionRange
	{
		private IDistribution m_internal;
		
		public FixedSignReverseDistribution(IDistribution distribution)
		{
			m_internal = distribution;
		}

		public double Draw() => -m_internal.Draw();

        public double Draw(double niveau) => -m_internal.Draw(niveau);

        /// <summary>
        /// Forwards to the inner DrawLocked, so the inner generator is locked there.
        /// </summary>
        public double DrawLocked() => -m_internal.DrawLocked();

        public Generator Generator
		{
			// Has no generator of its own. Setting one is rejected.
			get { return null; }
			set { throw new NotSupportedException(); }
		}
		/// <summary>
		/// Negation swaps the bounds. An unknown inner range gives an unbounded result.
		/// </summary>
		public double Minimum => -1 * ((m_internal as IDistributionRange)?.Maximum ?? Double.PositiveInfinity);
        public double Maximum => -1 * ((m_internal as IDistributionRange)?.Minimum ?? Double.NegativeInfinity);
    }
}
