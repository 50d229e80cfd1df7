/*
 * Wraps another distribution and transforms each drawn value: FactorizeDistribution multiplies it
 * by a fixed factor, and TranslateDistribution adds a fixed addend. All three draw methods
 * delegate to the wrapped distribution, so randomness and locking come from it, and the wrappers
 * expose no generator of their own. The reported bounds are the wrapped distribution's bounds,
 * transformed the same way, or infinite when it offers no IDistributionRange.
 */
using System;

namespace Evdavik.Destiny
{
    /// <summary>
    /// Verteilung, die einen nach einer anderen Verteilung gezogenen Wert mit einem anderen Wert multipliziert.
    /// </summary>
    public class FactorizeDistribution : IDistribution
    {
        private readonly IDistribution m_internal;
        private readonly double m_factor;

        public FactorizeDistribution(IDistribution distribution, double factor)
        {
            m_internal = distribution ?? throw new ArgumentNullException();
            this.m_factor = factor;
        }

        public double Draw() => m_internal.Draw() * m_factor;
        public double Draw(double niveau) => m_internal.Draw(niveau) * m_factor;
        public double DrawLocked() => m_internal.DrawLocked() * m_factor;

        public Generator Generator
        {
            // Returns null and refuses a new generator, because every draw comes from the wrapped
            // distribution's own generator.
            get => null;
            set => throw new NotSupportedException();
        }

        private double Min => m_factor * (m_internal is IDistributionRange min ? min.Minimum : double.NegativeInfinity);
        private double Max => m_factor * (m_internal is IDistributionRange max ? max.Maximum : double.PositiveInfinity);
        /// <summary>
        /// A negative factor swaps the ends: a wrapped range of 1 to 3 with factor -2 gives Min -2
        /// and Max -6, so Minimum is -6 and Maximum is -2.
        /// </summary>
        public double Minimum => m_factor < 0 ? Max : Min;
        public double Maximum => m_factor < 0 ? Min : Max;
    }

    /// <summary>
    /// Verteilung, die einen nach einer anderen Verteilung gezogenen Wert um einen anderen Wert verschiebt.
    /// </summary>
    public class TranslateDistribution : IDistribution
    {
        private readonly IDistribution m_internal;
        private readonly double m_addend;

        public TranslateDistribution(IDistribution distribution, double addend)
        {
            m_internal = distribution ?? throw new ArgumentNullException();
            this.m_addend = addend;
        }

        public double Draw() => m_internal.Draw() + m_addend;
        public double Draw(double niveau) => m_internal.Draw(niveau) + m_addend;
        public double DrawLocked() => m_internal.DrawLocked() + m_addend;

        public Generator Generator
        {
            get => null;
            set => throw new NotSupportedException();
        }

        /// <summary>
        /// Without IDistributionRange the lifted nullable sum is null, and the ?? then yields an
        /// infinite bound.
        /// </summary>
        public double Minimum => (m_internal as IDistributionRange)?.Minimum + m_addend ?? double.NegativeInfinity;
        public double Maximum => (m_internal as IDistributionRange)?.Maximum + m_addend ?? double.PositiveInfinity;
    }
}
