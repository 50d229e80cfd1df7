/*
 * Stores one multiplicative factor that is fixed at construction. FaktorZeroBased reports it
 * shifted to a zero base, and ToCodeString reports it unshifted.
 */
using System;
using System.Globalization;
using norlebex.Jitter;

namespace Evdavik.Fluctuation
{
    public class ElasticityConstantImpactMul : ElasticityImpact
    {
        protected readonly double m_elast;

        public ElasticityConstantImpactMul(JitterConstantSource rf, double elast)
        {
            // Rate 1.1 with elasticity 2 stores 1.21. A factor of exactly 0, exactly 1 or NaN
            // throws.
            m_elast = Math.Pow(rf.Rate, elast);
            if (m_elast==0 || m_elast==1 || double.IsNaN(m_elast))
                throw new InvalidOperationException();
        }

        /// <summary>
        /// Takes the factor as given, without the 0, 1 or NaN checks.
        /// </summary>
        public ElasticityConstantImpactMul(double constant)
        {
            m_elast = constant;
        }
        public override FaktorCombination Combination => FaktorCombination.Mul;

        /// <summary>
        /// Returns factor - 1, as ElasticityImpactMul does.
        /// </summary>
        public override double FaktorZeroBased()
        {
            // A stored factor of 1.21 returns 0.21.
            return m_elast - 1;
        }

        public override string ToCodeString()
        {
            // Emits the factor itself (1.21 in the example), not the zero-based 0.21.
            return m_elast.ToString(CultureInfo.InvariantCulture);
        }
    }
}
