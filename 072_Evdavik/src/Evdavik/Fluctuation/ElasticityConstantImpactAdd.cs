/*
 * Stores one additive elasticity value that is fixed at construction, so FaktorZeroBased returns
 * the same number on every call and never re-reads a jitter source.
 */
using norlebex.Jitter;
using System;
using System.Globalization;

namespace Evdavik.Fluctuation
{
    public class ElasticityConstantImpactAdd : ElasticityImpact
    {
        protected readonly double m_elast;

        public ElasticityConstantImpactAdd(JitterConstantSource rf, double elast)
        {
            // The constant rate is scaled once: rate 0.05 with elasticity 2 stores 0.1. A product
            // of 0 or NaN throws.
            m_elast = rf.Rate * elast;
            if (m_elast == 0 || double.IsNaN(m_elast))
                throw new InvalidOperationException();
        }

        /// <summary>
        /// Takes the value as given, without the zero or NaN check of the other constructor.
        /// </summary>
        public ElasticityConstantImpactAdd(double constant)
        {
            m_elast = constant;
        }
        public override FaktorCombination Combination => FaktorCombination.Add;

        public override double FaktorZeroBased()
        {
            return m_elast;
        }

        public override string ToCodeString()
        {
            return m_elast.ToString(CultureInfo.InvariantCulture);
        }
    }
}
