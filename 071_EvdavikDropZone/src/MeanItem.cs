/*
 * Accumulates a running sum and sum of squares of the pushed values, so the mean and the sample
 * standard deviation come out without keeping the samples. PushRegular and PushAborted only move
 * counters and sums. The virtual Count, Sum and SumSquared fold the aborted loops in at the
 * aborted value. ProduceResult writes these figures, plus the conditional ones over valid values
 * only, into a Summary. MeanItemExcludeAborted drops aborted loops by overriding the three
 * properties.
 */
using System;
using Evdavik.Filters;

namespace Evdavik.DropZone
{
    /// <summary>
    /// Mean and standard deviation only; aborted loops count with the aborted value, NaN and
    /// infinite values drop out of the sample count.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("MeanItem {ResultName}")]
    public class MeanItem : BaseItem
    {
        protected double m_dsum, m_dsumsquared;
        protected int m_regular, m_countndef, m_aborted;

        public MeanItem(IResultName name, double abortedValue) : base(name, abortedValue) { Reset(); }

        public override void Reset() { m_dsum = m_dsumsquared = 0; m_regular = m_countndef = m_aborted = 0; }

        public override void PushRegular(double newValue)
        {
            m_regular++;
            // A NaN or infinite value still raises m_regular, and m_countndef takes it back out of
            // Valid, so it adds nothing to the sums or the count.
            if (double.IsNaN(newValue) || double.IsInfinity(newValue)) m_countndef++;
            else { m_dsum += newValue; m_dsumsquared += newValue * newValue; }
        }

        public override void PushAborted() => m_aborted++;

        protected int Valid => m_regular - m_countndef;
        protected virtual int Count => Valid + m_aborted;
        /// <summary>
        /// Each aborted loop adds the aborted value once; with sum 10, two aborted loops and
        /// aborted value -5 this gives 0.
        /// </summary>
        protected virtual double Sum => m_dsum + m_aborted * m_AbortedValue;
        protected virtual double SumSquared => m_dsumsquared + m_aborted * m_AbortedValue * m_AbortedValue;

        protected static double Deviation(double n, double sum, double sumsq)
        {
            if (n <= 1) return 0;
            // Values 1, 2, 3 give n 3, sum 6 and sumsq 14, so (42 - 36) / 3 / 2 = 1 and the
            // deviation is 1; rounding can make v slightly negative, which the next line turns
            // into 0.
            double v = (n * sumsq - sum * sum) / n / (n - 1);
            return v < 1e-12 ? 0 : Math.Sqrt(v);
        }

        /// <summary>Mean over all counted loops (aborted ones with the aborted value).</summary>
        public double Mean() => Sum / Count;

        /// <summary>Sample standard deviation over all counted loops.</summary>
        public double StdAbw() => Deviation(Count, Sum, SumSquared);

        public override void ProduceResult(ResultParam param)
        {
            Summary su = param.results.CreateSummary(m_resultname);
            su.mw = Mean();
            su.mabw = StdAbw();
            // With no valid values both m_dsum and Valid are 0, so this figure is NaN.
            su.Figures[ResultFigureType.conditionalmw] = m_dsum / Valid;
            su.Figures[ResultFigureType.conditionalstdabw] = Deviation(Valid, m_dsum, m_dsumsquared);
            su.regularsamples = Count;
            su.abortedsamples = m_aborted;
        }

        public override string ToString() => "Mittelwert + Standardabweichung";
    }

    /// <summary>Ignores aborted runs for mean and deviation alike.</summary>
    public class MeanItemExcludeAborted : MeanItem
    {
        public MeanItemExcludeAborted(IResultName name) : base(name, 0d) { }
        protected override int Count => Valid;
        protected override double Sum => m_dsum;
        protected override double SumSquared => m_dsumsquared;
    }

}
