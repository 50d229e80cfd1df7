using System;

namespace Evdavik.Destiny
{

    /// <summary>
    ///
    /// ChiSquare-Distribution
    /// 
    /// X1 ... Xnu unabhängige normalverteilte Zufallsvariablen
    ///   E(Xi)=0
    ///   Var(Xi)=1
    /// Y=X1²+...+Xnu²
    /// 
    /// Y ist ChiSquare(nu)-verteilt (also Chi²(nu)-verteilt)
    ///
    ///</summary>
    public class ChiSquareDistribution : IDistribution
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
        private int alpha;

        #endregion

        #region Private fields

        private NormalDistribution normalDistribution;

        #endregion

        #region Public properties

        /// <summary>
        /// Gets the generator used to generate samples from the current distribution.
        /// </summary>
        ///
        public Generator Generator
        {
            get { return m_Generator; }
            set { m_Generator = value; normalDistribution.Generator = value; }
        }

        /// <summary>
        ///   Gets or sets the alpha parameter, also known as the degree of freedom
        /// </summary>
        public int Alpha
        {
            get { return alpha; }
            set
            {
                // Zero or negative degrees of freedom are ignored and the old value stays.
                if (IsValidAlpha(value))
                {
                    alpha = value;
                }
            }
        }

        #endregion

        #region Contructors

        /// <summary>
        /// Constructs a new ChiSquareDistribution with default parameter setting (alpha = 1). 
        /// </summary>
        public ChiSquareDistribution()
            : this(new StandardGenerator())
        {
        }

        /// <summary>
        /// Constructs a new ChiSquareDistribution using the given generator with default parameter setting (alpha = 1). 
        /// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
        public ChiSquareDistribution(Generator generator)
        {
            m_Generator = generator;
            alpha = 1;
            // Standard normal helper sharing this generator; the sum in Draw relies on mean 0 and
            // sigma 1.
            normalDistribution = new NormalDistribution();
            normalDistribution.Generator = generator;
            normalDistribution.Mu = 0;
            normalDistribution.Sigma = 1;
        }

        #endregion

        #region Parameter validation

        /// <summary>
        ///   Determines whether the specified value is valid for the distribution.
        /// </summary>
        /// <param name="value">The value to test.</param>
        /// 
        public static bool IsValidAlpha(int value)
        {
            return value > 0;
        }

        #endregion

        #region Public Interface

        public double Draw()
        {
            double sum = 0;

            // Sum of alpha squared standard normal draws, without a root. For alpha 2 with draws
            // 0.6 and -0.8 the result is 1.0.
            for (int i = 0; i < alpha; i++)
            {
                sum += Math.Pow(normalDistribution.Draw(), 2);
            }

            return sum;
        }

        /// <summary>
        /// Level mapping is not supported; callers get NotImplementedException.
        /// </summary>
        public double Draw(double niveau)
        {
            throw new NotImplementedException();
        }

        public double DrawLocked()
        {
            double sum = 0;

            for (int i = 0; i < alpha; i++)
            {
                // Each normal draw takes its lock separately, so other threads may draw between
                // the terms of one sum.
                sum += Math.Pow(normalDistribution.DrawLocked(), 2);
            }

            return sum;
        }
        #endregion

    }

}
