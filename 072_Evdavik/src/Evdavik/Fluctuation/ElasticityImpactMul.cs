/*
 * Multiplicative elasticity impacts that read a jitter source's current Rate at each call and
 * return the resulting factor minus 1, so that 0 means no change. ElasticityImpactMul raises the
 * rate to an elasticity; ElasticityImpactMul1 uses the rate directly as the factor.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using norlebex.Jitter;

namespace Evdavik.Fluctuation
{
    [DebuggerDisplay("ElasticityImpactMul {m_rf}^{m_elast}")]
    public class ElasticityImpactMul : ElasticityImpact
    {
        protected readonly IJitterSource m_rf;
        protected readonly double m_elast;

        public ElasticityImpactMul(IJitterSource rf, double elast)
        {
            m_rf = rf;
            m_elast = elast;
            // Zero and NaN exponents throw; negative exponents are accepted.
            if (m_elast == 0 || double.IsNaN(m_elast))
                throw new InvalidOperationException();
        }
        public override FaktorCombination Combination => FaktorCombination.Mul;

        public override double FaktorZeroBased()
        {
            // A rate of 1.1 with an elasticity of 2 gives 1.21 - 1 = 0.21. A rate of 1 gives 0 for
            // any elasticity.
            return Math.Pow(m_rf.Rate, m_elast) - 1;
        }

        public override string ToCodeString()
        {
            // Emits the factor expression itself, without the minus 1 that FaktorZeroBased
            // applies.
            return "Math.Pow(" + m_rf.ToCodeString() + ", " + m_elast.ToString(CultureInfo.InvariantCulture) + ")";
        }
    }

    [DebuggerDisplay("ElasticityImpactMul {m_rf}^1.0")]
    public class ElasticityImpactMul1 : ElasticityImpact
    {
        protected readonly IJitterSource m_rf;

        public ElasticityImpactMul1(IJitterSource rf)
        {
            m_rf = rf;
        }

        public override FaktorCombination Combination => FaktorCombination.Mul;

        public override double FaktorZeroBased()
        {
            // A rate of 1.05 gives 0.05.
            return m_rf.Rate - 1;
        }

        public override string ToCodeString()
        {
            // Emits only the source text, so the generated expression is the factor rate with no
            // minus 1.
            return m_rf.ToCodeString();
        }
    }
}
