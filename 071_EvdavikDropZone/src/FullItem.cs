/*
 * Stores every loop's value of a double result so full statistics can be computed at the end.
 * FullItem is the shared base: subclasses hold the values and hand them out through GetVector and
 * GetValue. Its ProduceResult loads them into param.vector, then fills the summary and optionally
 * a histogram. FullBufferedFixedItem writes doubles into an array sized to the loop count,
 * FullBufferedDynamicItem appends to a growing list, and FullSingleBufferedFixedItem stores floats
 * at half the memory and float precision. The fixed variants also accept writes at a given loop
 * index through ILoopTarget, independent of their sequential write position.
 */
using Evdavik.Filters;
using System;
using System.Linq;

namespace Evdavik.DropZone
{
    public abstract class FullItem : BaseItem, ILoopValue<double>, IValueRangeTarget<double>
    {
        private readonly ResultType m_resultType;
        private readonly NiveauCache nc;
        /// <summary>
        /// Number of equal blocks that QualityEvaluation splits the sample into; ProduceResult runs
        /// that evaluation only when this is above 1.
        /// </summary>
        public readonly int QualityFactor;

        #region Properties

        /// <summary>
        /// Number of values stored since the last Reset.
        /// </summary>
        public abstract int FilledWith { get; }

        #endregion

        #region Abstraktes

        internal abstract void GetVector(BufVector vector, ILoopBuf buf);
        internal abstract double GetValue(int loop);
        public abstract void PushRegular(int nCount, double repeatedValue);
        public abstract void PushRegular(double[] values);
        public abstract void PushAborted(int nCount);
        #endregion //Abstraktes

        #region Konstruktor

        protected FullItem(IResultName name, double abortedvalue, ResultType type, NiveauCache nc)
            : base(name, abortedvalue)
        {
            this.m_resultType = type;
            this.nc = nc;
            this.QualityFactor = 0;
        }
        #endregion //Konstruktor

        /// <summary>
        /// Returns the item itself, so consumers can read stored values by loop through ILoopValue.
        /// </summary>
        ILoopValue<double> IValueTarget<double>.AsLoopValue
        {
            get { return this; }
        }

        public void GetVector(BufVector vector)
        {
            this.GetVector(vector, null);
        }
        public void GetVector(IVector<double> vector)
        {
            // The vector must actually be a BufVector, or the cast throws.
            this.GetVector((BufVector)vector, null);
        }

        public override void ProduceResult(ResultParam param)
        {
            BufVector v = null;
            var summary = param.results.CreateSummary(this.ResultName);
            var vector = param.vector;
            // Fills param.vector with the stored values before any statistic is computed; the
            // summary reads from it.
            this.GetVector(vector, null);

            if (this.QualityFactor > 1) //brauch ich länger weil nicht alle resultats erestellt werden können
            {
                v = new BufVector(vector.data.Length);
                v.SetData(vector.data);
            }

            summary.InitializeAll(vector, nc, m_resultType.HasFlag(ResultType.CompleteSort), m_resultType.HasFlag(ResultType.Schiefe));
            if (m_resultType.HasFlag(ResultType.Histogram))
            {
                // The histogram gets its own BufVector loaded with the same data, and this is also
                // what QualityEvaluation receives when both apply.
                v = new BufVector(vector.data.Length);
                v.SetData(vector.data);
                summary.Histogram = new histogram(v, m_resultType.HasFlag(ResultType.HistogramSkipZeros), false);
                // A histogram without clusters is dropped, leaving Histogram null.
                if (summary.Histogram.cluster==null) summary.Histogram = null;
            }
            if (this.QualityFactor > 1) this.QualityEvaluation(param, v); 
        }

        /// <summary>
        /// Plain arithmetic mean of length entries starting at from; a length of 0 yields NaN.
        /// </summary>
        private double Mean(BufVector vector, int from, int length)
        {
            double sum = 0;
            for (int i = from; i < from + length; i++) sum += vector.data[i];
            return sum / length;
        }

        /// <summary>
        /// Splits the sample into QualityFactor blocks of length / QualityFactor values, so a
        /// remainder at the end is left out; e.g. 1003 values in 4 blocks use 250 each and skip the
        /// last 3. The block mean furthest from the overall mean mw is reported as a warning with
        /// its relative deviation: block means 9.8, 10.3, 10.0, 9.9 against mw 10 give 10.3 / 10 -
        /// 1 = 0.03. If no block mean differs from mw, maxMean stays NaN.
        /// </summary>
        public void QualityEvaluation(ResultParam param, BufVector vector)
        {
            int count = this.QualityFactor;
            int size = param.vector.data.Length / count;
            double max = 0.0;
            double maxMean = double.NaN;
            var summary = param.results.CreateSummary(ResultName);

            for (int i = 0; i < count; i++)
            {
                var m = Mean(vector, i * size, size);
                if (Math.Abs(m - summary.mw) > max)
                {
                    max = Math.Abs(m - summary.mw);
                    maxMean = m;
                }
            }
            param.problems.Warnings.Add(new Problem("Q0002", 100, String.Format("Quality Mean Measurement for {2}:{0} loops is at least {1}", size, maxMean / summary.mw - 1, m_resultname.ToString()), m_resultname.ToString(), (maxMean / summary.mw - 1).ToString(System.Globalization.NumberFormatInfo.InvariantInfo)));
        }

        public override long MemoryEstimation(bool actual, int loops)
        {
            // Adds 8 bytes to the base estimate; subclasses add their storage on top of this.
            return base.MemoryEstimation(actual, loops) + 8;
        }
        double ILoopValue<double>.GetValue(int loop)
        {
            return GetValue(loop);
        }
        IResultName ILoopValue<double>.Name
        {
            get { return ResultName; }
        }
    }

    public class FullBufferedFixedItem : FullItem, ILoopTarget<double>
    {
        /// <summary>
        /// Holds one slot per loop; m_current is the next slot to fill, so at most loops values fit
        /// between Resets.
        /// </summary>
        private readonly double[] m_data;
        private int m_current;

        public FullBufferedFixedItem(IResultName name, double abortedvalue, int loops, ResultType type, NiveauCache nc)
            : base(name, abortedvalue, type, nc)
        {
            this.m_data = new double[loops];
            Reset();
        }

        public override int FilledWith
        {
            get { return m_current; }
        }

        /// <summary>
        /// Only rewinds the write position; old values stay in the array until they are
        /// overwritten.
        /// </summary>
        public override void Reset()
        {
            this.m_current = 0;
        }
        internal override void GetVector(BufVector vector, ILoopBuf buf)
        {
            // Passes m_current as the count, so only the filled part of the array enters the
            // vector.
            vector.SetData(this.m_data, this.m_current);
        }

        internal override double GetValue(int loop)
        {
            return this.m_data[loop];
        }

        public override void PushRegular(double newvalue)
        {
            this.m_data[m_current++] = newvalue;
        }
        public override void PushAborted()
        {
            this.m_data[m_current++] = this.m_AbortedValue;
        }
        /// <summary>
        /// Writes nCount copies starting at the current position, then advances it; the array must
        /// have room for all of them.
        /// </summary>
        public override void PushRegular(int nCount, double repeatedValue)
        {
            for (int i = 0; i < nCount; i++)
            {
                this.m_data[this.m_current + i] = repeatedValue;
            }
            this.m_current += nCount;
        }
        public override void PushRegular(double[] values)
        {
            Array.Copy(values, 0, this.m_data, this.m_current, values.Length);
            this.m_current += values.Length;
        }
        public override void PushAborted(int nCount)
        {
            for (int i = 0; i < nCount; i++)
            {
                this.m_data[this.m_current + i] = this.m_AbortedValue;
            }
            this.m_current += nCount;
        }
        public override long MemoryEstimation(bool actual, int loops)
        {
            long result = base.MemoryEstimation(actual, loops) + 8; //base + buffervector.numberofdatatocopy
            // When actual is set, the estimate uses the allocated array length; otherwise it
            // assumes 8 bytes for each of loops values.
            if (actual)
            {
                if (this.m_data != null)
                    result += this.m_data.Length * 8;
            }
            else
                result += loops * 8;
            return result;
        }

        // ILoopTarget<double> Members

        void ILoopTarget<double>.SetValue(int loop, double value)
        {
            // Writes by loop index without moving m_current, so FilledWith does not count values
            // set this way.
            this.m_data[loop] = value;
        }

        void ILoopTarget<double>.SetAbortedValue(int loop)
        {
            this.m_data[loop] = this.m_AbortedValue;
        }
    }

    public class FullBufferedDynamicItem : FullItem
    {
        /// <summary>
        /// Grows as values arrive, so the number of loops need not be known in advance; FilledWith
        /// is its Count.
        /// </summary>
        private readonly System.Collections.Generic.List<double> m_data;

        public FullBufferedDynamicItem(IResultName name, double abortedvalue, int initialloops, ResultType type, NiveauCache nc)
            : base(name, abortedvalue, type, nc)
        {
            // initialloops only presets the capacity.
            m_data = new System.Collections.Generic.List<double>(initialloops);
        }

        public override int FilledWith
        {
            get { return m_data.Count; }
        }

        public override void Reset()
        {
            this.m_data.Clear();
        }
        internal override void GetVector(BufVector vector, ILoopBuf buf)
        {
            vector.SetData(this.m_data);
        }

        internal override double GetValue(int loop)
        {
            return this.m_data[loop];
        }

        public override void PushRegular(double newvalue)
        {
            this.m_data.Add(newvalue);
        }

        public override void PushAborted()
        {
            this.m_data.Add(this.m_AbortedValue);
        }

        public override void PushRegular(int nCount, double repeatedValue)
        {
            // Raises the capacity once to fit all nCount values, so the loop of Adds does not
            // reallocate repeatedly.
            m_data.Capacity = Math.Max(m_data.Capacity, m_data.Count + nCount);
            for (int i = 0; i < nCount; i++)
            {
                this.m_data.Add(repeatedValue);
            }
        }
        public override void PushRegular(double[] values)
        {
            this.m_data.AddRange(values);
        }
        public override void PushAborted(int nCount)
        {
            // Behaves like a repeated regular push of the aborted value.
            PushRegular(nCount, this.m_AbortedValue);
        }

        public override long MemoryEstimation(bool actual, int loops)
        {
            long result = base.MemoryEstimation(actual, loops) + 8; //base + buffervector.numberofdatatocopy
            // For actual memory, counts the list's capacity, which can be above the number of
            // stored values.
            if (actual)
            {
                if (this.m_data != null)
                    result += this.m_data.Capacity * 8;
            }
            else
                result += loops * 8;
            return result;
        }
    }

    public class FullSingleBufferedFixedItem : FullItem, ILoopTarget<double>
    {
        /// <summary>
        /// Floats halve the memory per loop. Each stored value is rounded to float precision, about
        /// seven significant digits, and doubles beyond float range become infinity.
        /// </summary>
        private readonly float[] m_data;
        private int m_current;

        public FullSingleBufferedFixedItem(IResultName name, double abortedvalue, int loops, ResultType type, NiveauCache nc)
            : base(name, abortedvalue, type, nc)
        {
            this.m_data = new float[loops];
            Reset();
        }
        public override int FilledWith
        {
            get { return m_current; }
        }

        public override void Reset()
        {
            m_current = 0;
        }
        internal override void GetVector(BufVector vector, ILoopBuf buf)
        {
            vector.SetData(this.m_data);
        }

        internal override double GetValue(int loop)
        {
            // Widens the stored float back to double; the rounding from storage remains.
            return this.m_data[loop];
        }

        public override void PushRegular(double newvalue)
        {
            this.m_data[m_current++] = (float)newvalue;
        }
        public override void PushAborted()
        {
            this.m_data[m_current++] = (float)this.m_AbortedValue;
        }

        public override void PushRegular(int nCount, double repeatedValue)
        {
            float value = (float)repeatedValue;
            for (int i = 0; i < nCount; i++)
            {
                this.m_data[this.m_current + i] = value;
            }
            this.m_current += nCount;
        }
        public override void PushRegular(double[] values)
        {
            for (int i = 0; i < values.Length; i++)
            {
                this.m_data[this.m_current + i] = (float)values[i];
            }
            this.m_current += values.Length;
        }
        public override void PushAborted(int nCount)
        {
            float value = (float)this.m_AbortedValue;
            for (int i = 0; i < nCount; i++)
            {
                this.m_data[this.m_current + i] = value;
            }
            this.m_current += nCount;
        }
        // ILoopTarget<double> Members

        void ILoopTarget<double>.SetValue(int loop, double value)
        {
            this.m_data[loop] = (float)value;
        }

        void ILoopTarget<double>.SetAbortedValue(int loop)
        {
            this.m_data[loop] = (float)this.m_AbortedValue;
        }
        public override long MemoryEstimation(bool actual, int loops)
        {
            long result = base.MemoryEstimation(actual, loops) + 8; //base + buffervector.numberofdatatocopy
            // Same scheme as the double variant, but at 4 bytes per slot.
            if (actual)
            {
                if (this.m_data != null)
                    result += this.m_data.Length * 4;
            }
            else
                result += loops * 4;
            return result;
        }
    }
}
