/*
 * Computes mean and standard deviation from running sums. Each MeanItemShared accumulates a sum, a
 * sum of squares and a count of NaN or infinite values for one thread. A MeanItemRoot adds the
 * shares together in Join and derives the figures in ProduceResult. Sample counts are not kept by
 * the shares; they come from the CommonJoin totals, and aborted runs are either counted as the
 * aborted value or left out, depending on the subclass.
 */
using System;

namespace Evdavik.DropZone.Shared
{
    public abstract class BaseItem
    {
        public abstract void Reset();
        public abstract void PushRegular(double newValue);
    }

    [System.Diagnostics.DebuggerDisplay("MeanItem {ResultName}")]
    public class MeanItemShared : BaseItem
    {
        protected double m_dsum;
        protected double m_dsumsquared;
        protected int m_countndef;
        public MeanItemShared(int thread, MeanItemRoot mean)
        {
            m_thread = thread;
            this.Reset();
        }
        public double Sum { get { return m_dsum; } }
        public double SumSquared { get { return m_dsumsquared; } }
        public int CountNDef { get { return m_countndef; } }
        public override void Reset()
        {
            m_countndef = 0;
            m_dsum = 0;
            m_dsumsquared = 0;
        }
        public override void PushRegular(double newValue)
        {
            // Zero is skipped because it adds nothing to either sum; it is still counted as a
            // sample through the CommonJoin totals.
            if (newValue != 0d)
            {
                // NaN and infinities are counted but kept out of the sums, so they are later
                // subtracted from the valid sample count.
                if (Double.IsNaN(newValue) || Double.IsInfinity(newValue))
                {
                    m_countndef++;
                }
                else
                {
                    m_dsum += newValue;
                    m_dsumsquared += newValue * newValue;
                }
            }
        }
        /// <summary>
        /// Equivalent to pushing repeatedValue nCount times: nCount 4 and value 2.5 add 10 to the
        /// sum and 25 to the sum of squares.
        /// </summary>
        public virtual void PushRegular(int nCount, double repeatedValue)
        {
            if (repeatedValue != 0d)
            {
                if (double.IsNaN(repeatedValue) || double.IsInfinity(repeatedValue))
                {
                    m_countndef += nCount;
                }
                else
                {
                    m_dsum += nCount * repeatedValue;
                    m_dsumsquared += nCount * repeatedValue * repeatedValue;
                }
            }
        }
        public virtual void PushRegular(double[] values)
        {
            for (int i = 0; i < values.Length; i++)
            {
                PushRegular(values[i]);
            }
        }

        protected int m_thread;   // for debug purpose

        public class MeanItemRoot
        {
            protected MeanItemRoot(IResultName name, double abortedValue, int threadcount)
            {
                m_resultname = name;
                m_abortedValue = abortedValue;
                m_shares = new MeanItemShared[threadcount];
            }

            protected MeanItemShared[] m_shares;
            protected readonly IResultName m_resultname;

            protected double m_dsum; // common data
            protected double m_dsumsquared;
            protected int m_countndef;
            protected readonly double m_abortedValue;
            protected int m_countValidNonAborted;
            protected int m_countAborted;

            public virtual void ProduceResult(ResultParam param, CommonJoin cj)
            {
                Join(m_shares,cj);
                Summary su = param.results.CreateSummary(m_resultname);
                su.mw = this.Mean();
                su.Figures[ResultFigureType.conditionalmw] = this.ConditionalMean();
                su.Figures[ResultFigureType.conditionalstdabw] = this.ConditionalDeviation();
                su.mabw = this.StdAbw();
                su.regularsamples = this.CountNonNaN;
                su.abortedsamples = cj.CountAborted;
            }
            public override string ToString()
            {
                return "Mittelwert + Standardabweichung";
            }

            public void Join(MeanItemShared[] shares, CommonJoin cj)
            {
                m_dsum = 0;
                m_dsumsquared = 0;
                m_countndef = 0;
                for (int i = 0; i < shares.Length; i++)
                {
                    m_dsum += shares[i].Sum;
                    m_dsumsquared += shares[i].SumSquared;
                    m_countndef += shares[i].CountNDef;
                }
                // Example: 10 non-aborted and 2 aborted runs with 1 NaN give 9 valid values and
                // CountNonNaN 11.
                m_countValidNonAborted = cj.CountNonAborted - m_countndef;  // count for NaN's
                m_countAborted = cj.CountAborted;   // Aborted counts
            }

            public int CountNonNaN { get { return m_countAborted + m_countValidNonAborted; } }

            public virtual double Mean()
            {
                // Aborted runs enter as the aborted value: a sum of 18 over 9 valid values plus 2
                // aborted runs with value 0 gives 18 / 11.
                return (m_dsum + m_countAborted * m_abortedValue) / CountNonNaN;
            }

            public virtual double ConditionalMean()
            {
                // Mean over valid non-aborted values only, for example 18 / 9 = 2.
                return m_dsum / m_countValidNonAborted;
            }

            public virtual double StdAbw()
            {
                double Nf = m_countAborted + m_countValidNonAborted;
                if (Nf == 0f)
                {
                    return 0;
                }
                // Sample variance from the sums, (N·Σx² − (Σx)²) / (N(N−1)), where each aborted
                // run adds the aborted value and its square.
                double factorialsum = m_dsumsquared + m_countAborted * m_abortedValue * m_abortedValue;
                double v = (Nf * factorialsum - (m_dsum + m_countAborted * m_abortedValue) * (m_dsum + m_countAborted * m_abortedValue)) / Nf / (Nf - 1);

                // Values under 1e-12, including small negatives from rounding in the subtraction,
                // are reported as zero so Math.Sqrt never sees them.
                if (v < 1e-12) return 0;
                return Math.Sqrt(v);
            }

            public virtual double ConditionalDeviation()
            {
                double Nf = m_countValidNonAborted;
                if (Nf == 0f)
                {
                    return 0.0;
                }
                // The same formula restricted to valid non-aborted values, with aborted runs
                // ignored.
                double v = (Nf * m_dsumsquared - m_dsum * m_dsum) / Nf / (Nf - 1);
                if (v < 1e-12) return 0;
                return Math.Sqrt(v);
            }
        }

        /// <summary>
        /// Aborted runs are left out of the mean and standard deviation. The counts and conditional
        /// figures written by the inherited ProduceResult are unchanged.
        /// </summary>
        public class MeanItemExcludeAborted : MeanItemRoot
        {
            public MeanItemExcludeAborted(IResultName name, double abortedValue, int threadcount)
                : base(name, abortedValue, threadcount) { }

            public override double Mean()
            {
                return (m_dsum) / m_countValidNonAborted;
            }
            public override double StdAbw()
            {
                if (m_countValidNonAborted == 0)
                {
                    return 0;
                }
                double Nf = m_countValidNonAborted;
                double v = (Nf * m_dsumsquared - m_dsum * m_dsum) / Nf / (Nf - 1);
                if (v < 1e-12) return 0;
                return Math.Sqrt(v);
            }
        }

        [System.Diagnostics.DebuggerDisplay("ConditionalMean {ResultName}")]
        public class ConditionalMean : MeanItemRoot
        {
            public ConditionalMean(IResultName name, double abortedValue, int threadcount)
                : base(name, abortedValue, threadcount) { }

            /// <summary>
            /// Writes only the conditional mean and the sample counts; no plain mean or deviation
            /// is set.
            /// </summary>
            public override void ProduceResult(ResultParam param, CommonJoin cj)
            {
                Join(m_shares, cj);
                Summary li = param.results.CreateSummary(m_resultname);
                li.Figures[ResultFigureType.conditionalmw] = this.ConditionalMean();
                li.regularsamples = this.CountNonNaN;
                li.abortedsamples = cj.CountAborted;
            }
        }
    }
}
