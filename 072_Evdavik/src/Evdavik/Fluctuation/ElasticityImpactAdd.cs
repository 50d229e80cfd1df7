/*
 * Additive elasticity impacts that keep a reference to a jitter source and read its current Rate
 * at each FaktorZeroBased call. The result therefore follows whatever rate the source holds when
 * it is asked. One class scales the rate by an elasticity; ElasticityImpactAdd1 passes the rate
 * through unscaled.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using norlebex.Jitter;

namespace Evdavik.Fluctuation
{
    [DebuggerDisplay("ElasticityImpactAdd {m_elast} on {m_rf}")]
    public class ElasticityImpactAdd : ElasticityImpact
    {
        protected readonly IJitterSource m_rf;
        protected readonly double m_elast;

        public ElasticityImpactAdd(IJitterSource rf, double elast)
        {
            m_rf = rf;
            m_elast = elast;
            // Zero and NaN elasticities throw; negative values are accepted.
            if (m_elast == 0 || double.IsNaN(m_elast))
                throw new InvalidOperationException();
        }

        public override FaktorCombination Combination => FaktorCombination.Add;

        public override double FaktorZeroBased()
        {
            // A rate of 0.03 and an elasticity of 2 give 0.06.
            return m_rf.Rate * m_elast;
        }

        public override string ToCodeString()
        {
            // Produces text such as "(src) *2". The invariant culture keeps the decimal separator
            // a dot.
            return "(" + m_rf.ToCodeString() + ") *" + m_elast.ToString(CultureInfo.InvariantCulture);
        }
    }

    [DebuggerDisplay("ElasticityImpactAdd 1.0 on {m_rf}")]
    public class ElasticityImpactAdd1 : ElasticityImpact
    {
        protected readonly IJitterSource m_rf;

        public ElasticityImpactAdd1(IJitterSource rf)
        {
            m_rf = rf;
        }

        public override FaktorCombination Combination => FaktorCombination.Add;

        /// <summary>
        /// Returns the rate unchanged, which is the same as an elasticity of 1 without the
        /// multiplication.
        /// </summary>
        public override double FaktorZeroBased()
        {
            return m_rf.Rate;
        }

        public override string ToCodeString()
        {
            return m_rf.ToCodeString();
        }
    }

}
