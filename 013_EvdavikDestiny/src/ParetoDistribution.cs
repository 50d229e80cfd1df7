using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// Implements a random number generator that generates random variables
	/// from a pareto distribution. Typical probability density function have
	/// form kx^-alpha.
	/// </summary>
	public class ParetoDistribution : IDistribution
	{
		/// <summary>
		/// The Pareto sample is alpha / U^(1/beta) with U in (0,1], so alpha is the minimum value
		/// and beta the tail index.
		/// </summary>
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
				// Setters silently ignore non-positive values and keep the previous value.
				if (this.IsValidAlpha(value))
					alpha = value;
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
				// helper1 depends on beta, so it must be refreshed whenever beta changes.
				if (this.IsValidBeta(value))
				{
					beta = value;
					this.UpdateHelpers();
				}
			}
		}

		/// <summary>
		/// Initializes a new instance of PearetoPowerDistribution with default 
		/// random number generator, alpha = 1.0 and beta=1.0.
		/// </summary>
		public ParetoDistribution() : this(new StandardGenerator()) { }

		/// <summary>
		/// Initializes a new instance of PearetoPowerDistribution with a given 
		/// random number generator, alpha = 1.0 and beta=1.0.
		/// </summary>
		/// <param name="generator">Random number generator.</param>
		public ParetoDistribution(Generator generator)
		{
			m_Generator = generator;
			alpha = 1;
			beta = 1;

			this.UpdateHelpers();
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
			helper1 = 1 / beta;
		}
		/// <summary>
		/// Generates a next random number.
		/// </summary>
		/// <returns>Next random number.</returns>
		public double NextDouble() => alpha / Math.Pow(1.0 - this.Generator.NextDouble(), helper1);

        public double Draw() => NextDouble();
        /// <summary>
        /// No inverse by level is offered, only generator-based draws.
        /// </summary>
        public double Draw(double niveau) => throw new NotSupportedException();
		public double DrawLocked()
		{
			// Locks the generator held at call time. A setter swapping it meanwhile gives a
			// different lock object.
			lock (m_Generator)
			{
				return NextDouble();
			}
		}
	}
}
