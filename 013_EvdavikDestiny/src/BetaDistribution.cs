using System;
using System.Windows.Forms.DataVisualization.Charting;

namespace Evdavik.Destiny
{
    /// <summary>
	/// Implements the Beta distribution for long double-precision random number generation.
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
	/// </remarks>
    /// <seealso cref="BetaDistribution"/>
    /// 
    public class BetaDistribution : IDistribution
    {
        #region protected fields

        /// <summary>
        /// Sample generator
        /// </summary>
        private Generator m_Generator;

        /// <summary>
        /// Alpha parameter.
        /// </summary>
        /// <seealso cref="IsValidAlpha"/>
        private double alpha;

        /// <summary>
        /// Beta parameter.
        /// </summary>
        /// <seealso cref="IsValidBeta"/>
        private double beta;

        #endregion

        #region Private fields

        /// <summary>
		/// Helper distribution for generating gamma random samples using the alpha parameter. This variable is lazy-instantiated.
		/// </summary>
		/// 
		/// <seealso cref="Alpha"/>
		/// 
		private GammaDistribution gammaDistributionAlpha;

        /// <summary>
		/// Helper distribution for generating gamma random samples using the beta parameter. This variable is lazy-instantiated.
		/// </summary>
		/// 
		/// <seealso cref="Beta"/>
		/// 
        private GammaDistribution gammaDistributionBeta;

        /// <summary>
        /// Diagramm if density
        /// </summary>
        private Chart m_dichteChart;

        /// <summary>
        /// Statistische Auswertungen
        /// </summary>
        StatisticFormula m_statistics;
        #endregion

        #region Public properties

		/// <summary>
        /// Gets the generator used to generate samples from the current distribution.
		/// </summary>
		///
        public Generator Generator
        {
            get { return m_Generator; }
            set
            {
                m_Generator = value;
                gammaDistributionAlpha = new GammaDistribution(value);
                gammaDistributionAlpha.Theta = 1;
                gammaDistributionBeta = new GammaDistribution(value);
                gammaDistributionBeta.Theta = 1;
                UpdateHelpers();
            }
        }
        
        /// <summary>
        ///   Gets or sets the alpha parameter,
        ///   also known as the first shape parameter.
        /// </summary>
        public double Alpha
        {
            get { return alpha; }
            set
            {
                // Values of 0 or below, and NaN, are ignored silently and the old alpha stays.
                if (IsValidAlpha(value))
                {
                    alpha = value;
                    UpdateHelpers();
                }
            }
        }

        /// <summary>
        ///   Gets or sets the beta parameter,
        ///   also known as the second shape parameter.
        /// </summary>
        public double Beta
        {
            get { return beta; }
            set
            {
                // Values of 0 or below, and NaN, are ignored silently and the old beta stays.
                if (IsValidBeta(value))
                {
                    beta = value;
                    UpdateHelpers();
                }
            }
        }
        #endregion

        #region Contructors

        /// <summary>
		/// Constructs a new BetaDistribution with default parameter setting (alpha = 1, beta = 1). 
		/// </summary>
        public BetaDistribution()
            : this(Central.Instance.Get<Randomizer>(Randomizer.Key).GetDefaultGenerator())
        {
        }

        /// <summary>
		/// Constructs a new BetaDistribution using the given generator with default parameter setting (alpha = 1, beta = 1). 
		/// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
		public BetaDistribution(Generator generator)
		{
            // Both gamma helpers get this generator, so their draws consume the same stream.
            m_Generator = generator;
			alpha = 1.0;
			beta = 1.0;
            gammaDistributionAlpha = new GammaDistribution(generator);
            // Both gammas use scale 1, which the ratio in NextDouble needs to yield Beta(alpha,
            // beta).
            gammaDistributionAlpha.Theta = 1;
            gammaDistributionBeta = new GammaDistribution(generator);
            gammaDistributionBeta.Theta = 1;
            UpdateHelpers();
		}

		/// <summary>
		/// Constructs a new BetaDistribution with the specified parameter alpha and beta. 
		/// </summary>
		/// 
		public BetaDistribution(double alpha, double beta)
			: this()
		{
			// Assigned directly, so IsValidAlpha and IsValidBeta are not applied. UpdateHelpers
			// must follow to pass the values on to the gamma helpers.
			this.alpha = alpha;
			this.beta = beta;
			UpdateHelpers();
		}

        /// <summary>
		/// Constructs a new BetaDistribution with the specified parameter alpha and beta <par /> and using the <paramref name="generator"/>. 
		/// </summary>
		/// 
		public BetaDistribution(double alpha, double beta, Generator generator)
            : this(alpha, beta)
        {
            Generator = generator;
        }
        #endregion

        #region Parameter validation

		/// <summary>
		///   Determines whether the specified value is valid for the distribution.
		/// </summary>
		/// <param name="value">The value to test.</param>
        /// 
		public static bool IsValidAlpha( double value )
        {
            return value > 0;
        }

		/// <summary>
		///   Determines whether the specified value is valid for the distribution.
		/// </summary>
		/// <param name="value">The value to test.</param>
        /// 
        public static bool IsValidBeta(double value)
        {
            return value > 0;
        }
		#endregion

        #region utility methods
        /// <summary>
        /// Updates internal helper probabilities.
        /// </summary>
        /// 
        protected virtual void UpdateHelpers()
        {
            // Must run after every change of alpha or beta, otherwise samples keep the old shape.
            gammaDistributionAlpha.Alpha = alpha;
            gammaDistributionBeta.Alpha = beta;
        }
        #endregion

        #region Public Methods to Generate Random Numbers

        /// <summary>
		/// Generates a random double which is Beta distributed with the 
		/// parameters set in the Constructor <see cref="BetaDistribution(double,double)"/> or <see cref="Alpha"/> and <see cref="Beta"/>.
		/// </summary>
		/// 
		public virtual double NextDouble()
		{
			double x = gammaDistributionAlpha.NextDouble();
			double y = gammaDistributionBeta.NextDouble();
			// With X ~ Gamma(alpha, 1) and Y ~ Gamma(beta, 1), X/(X+Y) is Beta(alpha, beta). For
			// example, x 0.3 and y 0.9 give 0.25. With alpha = beta = 1 the result is uniform on
			// [0, 1].
			return x / (x + y);
		}
		#endregion

        #region Public Interface

        public double Draw()
        {
            return NextDouble();
        }

        /// <summary>
        /// Level mapping is not supported, so ModifyInputUniform on a sampler over this
        /// distribution throws.
        /// </summary>
        public double Draw(double niveau)
        {
            throw new NotImplementedException();
        }

        public double DrawLocked()
        {
            // Serializes with other callers that lock the same generator object.
            lock (m_Generator)
            {
                return NextDouble();
            }

        }
        #endregion

        public void StartDichte()
        {
            // The chart exists only to reach its StatisticFormula. Dichte must not be called
            // before this, because m_statistics is null until then.
            m_dichteChart = new Chart();
            m_statistics = m_dichteChart.DataManipulator.Statistics;
        }

        public virtual double Dichte(double x)
        {
            return m_statistics.BetaFunction(alpha, beta);
        }
    }
}
