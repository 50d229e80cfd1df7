/*
 * Wrappers that post-process the draws of another distribution: MinimumDistribution raises values
 * below a floor to that floor, MaximumDistribution lowers values above a ceiling to it, and
 * RoundDistribution rounds to a fixed number of decimals. Each applies its step after all three
 * draw methods of the wrapped distribution and holds no generator itself. They report bounds
 * through IDistributionRange, taking any side they do not set from the wrapped distribution when
 * it offers a range, and using an infinite bound otherwise.
 */
using System;

namespace Evdavik.Destiny
{
    /// <summary>
    /// Verteilung, die die untergeordnete Verteilung nur mit dem Wert nimmt, wenn diese ungleich kleiner wie das übergebene Minimum ist.
    /// Anderenfalls wird als Wert das Minimum genommen.
    /// </summary>
    public class MinimumDistribution : IDistribution, IDistributionRange
    {
        private readonly IDistribution m_internal;
        private readonly double m_minimum;

        public MinimumDistribution(IDistribution distribution, double minimum)
        {
            if (distribution == null) throw new ArgumentNullException();
            this.m_internal = distribution;
            this.m_minimum = minimum;
        }

        public double Draw()
        {
            var r = m_internal.Draw();
            // A NaN draw fails the comparison and is passed through unchanged; with minimum 0, a
            // draw of -1.2 returns 0.
            return r < m_minimum ? m_minimum : r;
        }
        public double Draw(double niveau)
        {
            var r = m_internal.Draw(niveau);
            return r < m_minimum ? m_minimum : r;
        }

        public double DrawLocked()
        {
            var r = m_internal.DrawLocked();
            return r < m_minimum ? m_minimum : r;
        }

        public Generator Generator
        {
            get => null;
            set => throw new NotSupportedException();
        }

        /// <summary>
        /// The floor is reported even when the wrapped distribution's own minimum lies above it.
        /// </summary>
        public double Minimum => m_minimum;

        public double Maximum => m_internal is IDistributionRange min ? min.Maximum : double.PositiveInfinity;
    }
    public class MaximumDistribution : IDistribution, IDistributionRange
    {
        private readonly IDistribution m_internal;
        private readonly double m_maximum;

        public MaximumDistribution(IDistribution distribution, double maximum)
        {
            if (distribution == null) throw new ArgumentNullException();
            this.m_internal = distribution;
            this.m_maximum = maximum;
        }

        public double Draw()
        {
            var r = m_internal.Draw();
            // Draws at or below the ceiling are returned as drawn; 7.5 with maximum 5 returns 5.
            return r > m_maximum ? m_maximum : r;
        }
        public double Draw(double niveau)
        {
            var r = m_internal.Draw(niveau);
            return r > m_maximum ? m_maximum : r;
        }

        public double DrawLocked()
        {
            var r = m_internal.DrawLocked();
            return r > m_maximum ? m_maximum : r;
        }

        public Generator Generator
        {
            get => null;
            set => throw new NotSupportedException();
        }

        public double Maximum => m_maximum;

        public double Minimum => m_internal is IDistributionRange min ? min.Minimum : double.NegativeInfinity;
    }
    public class RoundDistribution : IDistribution, IDistributionRange
    {
        private readonly IDistribution m_internal;
        private readonly int m_decimals;

        public RoundDistribution(IDistribution distribution, int decimals)
        {
            if (distribution == null) throw new ArgumentNullException();
            this.m_internal = distribution;
            this.m_decimals = decimals;
        }

        /// <summary>
        /// Math.Round rounds midpoints to even by default, so 2.5 with 0 decimals becomes 2;
        /// decimals outside 0 to 15 make Math.Round throw ArgumentOutOfRangeException.
        /// </summary>
        public double Draw() => Math.Round(m_internal.Draw(), m_decimals);
        public double Draw(double niveau) => Math.Round(m_internal.Draw(niveau), m_decimals);
        public double DrawLocked() => Math.Round(m_internal.DrawLocked(), m_decimals);

        public Generator Generator
        {
            get => null;
            set => throw new NotSupportedException();
        }

        /// <summary>
        /// The bounds are passed on unrounded.
        /// </summary>
        public double Minimum => m_internal is IDistributionRange min ? min.Minimum : double.NegativeInfinity;
        public double Maximum => m_internal is IDistributionRange min ? min.Maximum : double.PositiveInfinity;
    }
}
