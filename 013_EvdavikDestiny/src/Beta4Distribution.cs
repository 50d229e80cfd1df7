using System;

namespace Evdavik.Destiny
{
	/// <summary>
	/// Implements the Beta(4) distribution for long double-precision random number generation.
	/// </summary>
	/// 
	/// <remarks>
    ///   <para>
    ///     The beta distribution is a continuous probability distribution whose domain is 
    ///     limited to the range of [0,1], and which is parametrized by two positive shape 
    ///     parameters, typically called alpha and beta. In Bayesian inference, the beta 
    ///     distribution can be used as a conjugate prior probability distribution for binomial
    ///     (including Bernoulli), geometric and negative binomial distributions.
    ///   </para>
    ///   <para>
    ///     The "4" in its name refers to the four parameters of the distribution: alpha, beta,
    ///     minimum and maximum (those will be seen as a shift for the distribution to the left
    ///     or to the right for the generated numbers).
    ///   </para>
	/// </remarks>
    /// <seealso cref="BetaDistribution"/>
    /// 
	[Serializable]
	public class Beta4Distribution
        : BetaDistribution
    {
        #region Private fields

        private double minimum;
        private double width;
        private double maximum;
        private double faktor;

        #endregion

        #region Public Properties

        /// <summary>
        ///  Gets or sets the Minimum parameter of the Beta distribution.
        /// </summary>
        public double Minimum
        {
            get { return minimum; }
            // Each change recomputes width and faktor. Nothing keeps Minimum below Maximum, and a
            // reversed pair gives a negative width.
            set { minimum = value; UpdateHelpers(); }
        }

        /// <summary>
        ///  Gets or sets the Maximum parameter of the Beta distribution.
        /// </summary>
        public double Maximum
        {
            get { return maximum; }
            set { maximum = value; UpdateHelpers(); }
        }

        #endregion

        #region Constructors

        /// <summary>
		/// Constructs a new Beta4Distribution with default parameter setting (alpha = 1, beta = 1, minimum = 0, maximum = 1). 
		/// </summary>
        /// 
        public Beta4Distribution()
            : base()
		{
            // The base constructor already ran this override while minimum and maximum were still
            // 0, so the helpers are recomputed once the bounds are set.
            minimum = 0;
            maximum = 1;
            UpdateHelpers();
        }

        /// <summary>
		/// Constructs a new Beta4Distribution using the given generator with default parameter setting 
        /// (alpha = 1, beta = 1, minimum = 0, maximum = 1). 
		/// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
        public Beta4Distribution(Generator generator)
            : base(generator)
		{           
			minimum = 0;
            maximum = 1;
            // Recomputes after the bounds are set, because the base constructor computed width and
            // faktor from zero bounds.
            UpdateHelpers();
        }
        /// <summary>
		/// Constructs a new Beta4Distribution with the specified parameter alpha, beta, minimum and maximum. 
		/// </summary>
        /// 
        public Beta4Distribution(double alpha, double beta, double minimum, double maximum)
            : base(alpha,beta)
		{
			// The generator comes from the Randomizer default through the base constructors.
			this.minimum = minimum;
			this.maximum = maximum;
			// Recomputes after the bounds are set, because the base constructor computed width and
			// faktor from zero bounds.
			UpdateHelpers();
		}

        /// <summary>
		/// Constructs a new Beta4Distribution with the specified parameter alpha, beta, minimum and maximum
        /// using the given generator. 
		/// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
        public Beta4Distribution(double alpha, double beta, double minimum, double maximum, Generator generator)
            : base(alpha, beta, generator)
		{			
			this.minimum = minimum;
			this.maximum = maximum;
			// Recomputes after the bounds are set, because the base constructor computed width and
			// faktor from zero bounds.
			UpdateHelpers();
		}

        #endregion

        #region utility methods

        /// <summary>
        /// Updates internal helper parameters.
        /// </summary>
        /// 
        protected override void UpdateHelpers()
        {
            base.UpdateHelpers();
            width = maximum - minimum;
            // faktor = width^(alpha+beta-1): width 2, alpha 2 and beta 3 give 2^4 = 16.
            faktor = Math.Pow(width, Alpha + Beta - 1);
        }
        #endregion

        #region Public Interface

        /// <summary>
		/// Generates a random double which is Beta(4) distributed with the 
		/// parameters set in the Constructor <see cref="Beta4Distribution(double,double,double,double)"/> or 
        /// <see cref="BetaDistribution.Alpha"/>, <see cref="BetaDistribution.Beta"/>, <see cref="Minimum"/> and <see cref="Maximum"/>.
		/// </summary>
		/// 
		public override double NextDouble()
		{
			// Scales the [0, 1] beta sample onto [minimum, maximum]: minimum 10, maximum 20 and a
			// base sample 0.25 give 12.5.
			return (minimum + (base.NextDouble() * width));
		}

		/// <summary>
    /// Get the probability density for a given value of the random variable.
    /// </summary>
    ///
    /// <param name="x">A value of the random variable.</param>
    ///
    /// <returns>Probability density value at x.</returns>
    /// 
    public override double Dichte(double x)
    {
        // StartDichte must have been called first, because base.Dichte reads the statistics
        // object.
        return ( 1 / ( base.Dichte(x) * faktor ) )
            * Math.Pow( x - minimum, Alpha - 1 )
            * Math.Pow( (maximum - x), Beta - 1 );
    }
    #endregion

  }
}
