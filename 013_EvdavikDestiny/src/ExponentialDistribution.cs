using System;

namespace Evdavik.Destiny
{

    /// <summary>
    /// Implements the exponential distribution for long double-precision random number generation.
    /// </summary>
    /// 
    public class ExponentialDistribution : IDistribution 
    {
        #region protected fields

        /// <summary>
        /// Sample generator
        /// </summary>
        private Generator m_Generator;

        /// <summary>
        /// Helper value, which should be pre-calculated just once for efficiency in NextDouble() method.
        /// </summary>
        private double helper1;

        #endregion


        /// <summary>
        /// Rate einer exponentialverteilten Zufallsvariable (Erwartungswert 1/lambda)
        /// </summary>
        private double lambda;

        #region Public properties

        /// <summary>
        /// Gets the generator used to generate samples from the current distribution.
        /// </summary>
        ///
        public Generator Generator
        {
            get { return m_Generator; }
            set { m_Generator = value; }
        }

        /// <summary>
        ///  Gets or sets the rate parameter of the Exponential distribution.
        /// </summary>
        public double Lambda
        {
            get { return lambda; }
            set
            {
                // Zero, negative or NaN rates are ignored and the old lambda stays.
                if (IsValidLambda(value))
                {
                    lambda = value;
                    UpdateHelpers();
                }
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a new ExponentialDistribution with default parameter setting (Lambda = 1). 
        /// </summary>
        public ExponentialDistribution()
            : this(new StandardGenerator())
        {
        }

        /// <summary>
        /// Constructs a new ExponentialDistribution using the given generator with default parameter setting 
        /// (Lambda = 1). 
        /// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
        public ExponentialDistribution(Generator generator)
        {
            m_Generator = generator;
            lambda = 1;
            UpdateHelpers();
        }
        /// <summary>
        /// Constructs a new ExponentialDistribution.
        /// </summary>
        /// <param name="Lambda">The rate of the distribution.</param>
        /// 
        public ExponentialDistribution(double Lambda)
            : this()
        {
            // No validity check here: Lambda 0 gives helper1 negative infinity.
            this.lambda = Lambda;
            UpdateHelpers();
        }

        public ExponentialDistribution(double Lambda, Generator generator)
            : this(generator)
        {
            this.lambda = Lambda;
            // No validity check here: Lambda 0 gives helper1 negative infinity.
            UpdateHelpers();
        }
        #endregion

        #region Parameter validation

        /// <summary>
        ///   Determines whether the specified value is valid for the distribution.
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// 
        public bool IsValidLambda(double value)
        {
            return value > 0;
        }

        #endregion

        #region utility methods
        /// <summary>
        /// Updates internal helper parameters.
        /// </summary>
        /// 
        private void UpdateHelpers()
        {
            // Cached as -1/lambda, so each draw costs one logarithm and one multiplication.
            helper1 = -1 / lambda;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Invokes a next double in double precision distributed with the exponential distribution.
        /// </summary>
        ///
        /// <returns>Exponentially distributed double-precision random number.</returns>
        /// 
        public double NextDouble()
        {
            // Inverse transform -ln(1-U)/lambda. With lambda 2 and U 0.5 the result is
            // -0.5*ln(0.5) ≈ 0.347. Taking 1-U keeps the log argument above 0 as long as U can
            // reach 0 but not 1.
            return helper1 * Math.Log(1 - Generator.NextDouble());
        }
        #endregion

        #region Public Interface

        public double Draw()
        {
            return NextDouble();
        }

        public double Draw(double niveau)
        {
            // Level mapping is not supported; callers get NotImplementedException.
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

    }

}
