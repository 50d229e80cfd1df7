using System;

namespace Evdavik.Destiny
{

    /// <summary>
    ///
    /// Chi-Distribution
    /// 
    /// X1 ... Xnu unabhängige normalverteilte Zufallsvariablen
    ///   E(Xi)=0
    ///   Var(Xi)=1
    /// W=Wurzel(X1²+...+Xnu²)
    /// 
    /// W ist Chi(nu)-verteilt 
    /// 
    ///</summary>
    public class ChiDistribution : IDistribution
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
        /// <summary>
        /// normal random variable
        /// </summary>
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
        /// Constructs a new ChiDistribution with default parameter setting (alpha = 1). 
        /// </summary>
        public ChiDistribution()
            : this(new StandardGenerator())
        {
        }

        /// <summary>
        /// Constructs a new ChiDistribution using the given generator with default parameter setting (alpha = 1). 
        /// </summary>
        ///
        /// <param name="generator">Generator for random numbers.</param>
        public ChiDistribution(Generator generator)
        {
            // m_Generator only backs the Generator property. Sampling goes through
            // normalDistribution, which receives the same generator here.
            m_Generator = generator;
            alpha = 1;
            // The helper is set to a standard normal, mean 0 and sigma 1, which the sum of squares
            // in Draw requires.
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

        private static readonly double[] LanczosCoefficients = { 1.000000000190015, 76.18009172947146, -86.50532032941678, 24.01409824083091, -1.231739572450155, 0.001208650973866179, -0.000005395239384953 };


        private static double Gamma(double x)
        {
            var ag = LanczosCoefficients[0];
            for (var i = 1; i <= 6; i++)
            {
                ag += LanczosCoefficients[i] / (x + i);
            }
            var tmp = x + 5.5;
            return (Math.Sqrt(2 * Math.PI) / x) * Math.Pow(tmp, x + 0.5) / Math.Exp(tmp) * ag;
        }


        #region Public Interface

        public double Draw()
        {
            double sum = 0;

            // alpha standard normal draws are squared and summed, and the root of the sum is
            // Chi(alpha). For alpha 2 with draws 0.6 and -0.8 the result is sqrt(0.36 + 0.64) = 1.
            for (int i = 0; i < alpha; i++)
            {
                sum += Math.Pow(normalDistribution.Draw(), 2);
            }

            return Math.Sqrt(sum);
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

            // Each normal draw takes its lock separately, so other threads may draw between the
            // terms of one sum.
            for (int i = 0; i < alpha; i++)
            {
                sum += Math.Pow(normalDistribution.DrawLocked(), 2);
            }

            return Math.Sqrt(sum);
        }
        #endregion

    }

}
