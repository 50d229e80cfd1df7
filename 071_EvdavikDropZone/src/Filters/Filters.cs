using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.DropZone;

namespace Evdavik.Filters
{
    /// <summary>
    /// Base of the per-loop collectors the TargetFactory produces: a named value target that
    /// knows the value an aborted loop stands for.
    /// </summary>
    public abstract class BaseItem : IValueTarget<double>
    {
        protected readonly IResultName m_resultname;
        protected readonly double m_AbortedValue;

        protected BaseItem(IResultName name, double abortedvalue)
        {
            m_resultname = name;
            m_AbortedValue = abortedvalue;
        }

        public IResultName ResultName => m_resultname;
        public abstract void Reset();
        public abstract void PushRegular(double newValue);
        public abstract void PushAborted();
        public abstract void ProduceResult(ResultParam param);
        public virtual TargetInvocation RequiredInvocation => TargetInvocation.ByValue;
        public virtual void ExtraInvocation(TargetInvocation action) { }
        public virtual long MemoryEstimation(bool actual, int loops) => 32;
        public IValueTarget<double>[] Elements => new IValueTarget<double>[] { this };
        public virtual ILoopValue<double> AsLoopValue => null;
        public override string ToString() => GetType().Name + " " + m_resultname;
    }

    /// <summary>
    /// Writes only the mean over the regular (not aborted) runs and the sample counts; goes in
    /// front of a full collector that writes the other figures.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("ConditionalMean {ResultName}")]
    public class ConditionalMean : MeanItem
    {
        public ConditionalMean(IResultName name) : base(name, 0d) { }

        public override void ProduceResult(ResultParam param)
        {
            Summary li = param.results.CreateSummary(m_resultname);
            li.Figures[ResultFigureType.conditionalmw] = m_dsum / Valid;
            li.regularsamples = Valid + m_aborted;
            li.abortedsamples = m_aborted;
        }
    }

    /// <summary>
    /// Keeps only one end of the sorted run: the <c>keep</c> lowest (lower end) or the values from
    /// sorted position <c>from</c> upwards (upper end), and gives mean and deviation (from running
    /// sums) and the quantiles and CVaR that lie in that end.
    /// </summary>
    public abstract class QuantilEndItem : MeanItem
    {
        /// <summary>Levels reported when they fall into the kept end.</summary>
        public static readonly double[] TailNiveaus = { 0.001, 0.005, 0.01, 0.025, 0.05, 0.1, 0.2, 0.8, 0.9, 0.95, 0.975, 0.99, 0.995, 0.999 };

        protected readonly int m_loops, m_keep;
        protected readonly bool m_upper, m_excludeAborted;
        // max-heap for the lower end (root = largest kept), min-heap for the upper end
        protected readonly SortedList<double, int> m_kept = new SortedList<double, int>();
        protected int m_count, m_total;

        protected QuantilEndItem(IResultName name, double abortedValue, int loops, int keep, bool upper, bool excludeAborted)
            : base(name, abortedValue)
        {
            m_loops = loops; m_keep = Math.Max(1, keep); m_upper = upper; m_excludeAborted = excludeAborted;
        }

        public override void Reset() { base.Reset(); m_kept?.Clear(); m_count = m_total = 0; }

        protected override int Count => m_excludeAborted ? Valid : base.Count;
        protected override double Sum => m_excludeAborted ? m_dsum : base.Sum;
        protected override double SumSquared => m_excludeAborted ? m_dsumsquared : base.SumSquared;

        public override void PushRegular(double newValue)
        {
            base.PushRegular(newValue);
            Keep(newValue);
        }

        private void Keep(double newValue)
        {
            m_total++;
            if (double.IsNaN(newValue)) return;
            m_kept.TryGetValue(newValue, out int c);
            m_kept[newValue] = c + 1;
            if (++m_count > m_keep)
            {
                int at = m_upper ? 0 : m_kept.Count - 1;
                double k = m_kept.Keys[at];
                if (m_kept.Values[at] == 1) m_kept.RemoveAt(at); else m_kept[k] = m_kept.Values[at] - 1;
                m_count--;
            }
        }

        public override void PushAborted()
        {
            base.PushAborted();
            if (!m_excludeAborted) Keep(m_AbortedValue);
        }

        public override long MemoryEstimation(bool actual, int loops) => base.MemoryEstimation(actual, loops) + 24L * m_keep;

        public override void ProduceResult(ResultParam param)
        {
            base.ProduceResult(param);
            var su = param.results.CreateSummary(m_resultname);
            int n = m_total;
            if (n == 0) return;
            var tail = new List<double>(m_count);
            foreach (var kv in m_kept) for (int i = 0; i < kv.Value; i++) tail.Add(kv.Key);
            // position of the tail's first element in the whole sorted run
            int offset = m_upper ? n - tail.Count : 0;
            su.ReverseNiveau = !m_upper;
            foreach (var niveau in TailNiveaus)
            {
                double index = (n - 1) * niveau;
                int lo = (int)Math.Floor(index) - offset;
                if (lo < 0 || lo >= tail.Count) continue;
                double frac = index - Math.Floor(index);
                double q = (frac == 0 || lo + 1 >= tail.Count) ? tail[lo] : (1 - frac) * tail[lo] + frac * tail[lo + 1];
                double cvar;
                if (m_upper)
                {
                    int vn = (int)Math.Floor(n * (1 - niveau));
                    cvar = vn > 0 && vn <= tail.Count ? tail.Skip(tail.Count - vn).Average() : q;
                    su.AddQuantil(niveau, q, cvar, null);
                }
                else
                {
                    int vn = (int)Math.Floor(n * niveau);
                    cvar = vn > 0 && vn <= tail.Count ? -tail.Take(vn).Average() : -q;
                    su.AddQuantil(1 - niveau, q, cvar, null);
                }
            }
        }
    }

    public class QuantilUpperEndItem : QuantilEndItem
    {
        /// <param name="from">sorted position from which the values are kept</param>
        public QuantilUpperEndItem(IResultName name, double abortedValue, int loops, int from) : base(name, abortedValue, loops, loops - from, true, false) { }
    }

    public class QuantilUpperEndItemExcludeAborted : QuantilEndItem
    {
        public QuantilUpperEndItemExcludeAborted(IResultName name, double abortedValue, int loops, int from) : base(name, abortedValue, loops, loops - from, true, true) { }
    }

    public class QuantilLowerEndItem : QuantilEndItem
    {
        /// <param name="keep">number of lowest values kept</param>
        public QuantilLowerEndItem(IResultName name, double abortedValue, int loops, int keep) : base(name, abortedValue, loops, keep, false, false) { }
    }

    public class QuantilLowerEndItemExcludeAborted : QuantilEndItem
    {
        public QuantilLowerEndItemExcludeAborted(IResultName name, double abortedValue, int loops, int keep) : base(name, abortedValue, loops, keep, false, true) { }
    }

    /// <summary>
    /// Full collector that keeps one slot per loop (the variable's place in the row definition is
    /// kept in IndexInRow); gives mean and deviation, and quantiles/histogram when none of them
    /// needs a niveau cache.
    /// </summary>
    public class LoopBufferedItem : BaseItem, ILoopTarget<double>
    {
        public readonly int IndexInRow;
        private readonly ResultType m_type;
        private readonly List<double> m_data = new List<double>();

        public LoopBufferedItem(IResultName name, int indexInRow, double abortedValue, ResultType type) : base(name, abortedValue)
        {
            IndexInRow = indexInRow;
            m_type = type;
        }

        public override void Reset() => m_data.Clear();
        public override void PushRegular(double newValue) => m_data.Add(newValue);
        public override void PushAborted() => m_data.Add(m_AbortedValue);
        public override ILoopValue<double> AsLoopValue => this;
        public override long MemoryEstimation(bool actual, int loops) => base.MemoryEstimation(actual, loops) + 8L * (actual ? m_data.Capacity : loops);

        void ILoopTarget<double>.SetValue(int loop, double value) { Fill(loop); m_data[loop] = value; }
        void ILoopTarget<double>.SetAbortedValue(int loop) { Fill(loop); m_data[loop] = m_AbortedValue; }
        private void Fill(int loop) { while (m_data.Count <= loop) m_data.Add(double.NaN); }

        double ILoopValue<double>.GetValue(int loop) => m_data[loop];
        void ILoopValue<double>.GetVector(IVector<double> vector) => ((BufVector)vector).SetData(m_data);
        IResultName ILoopValue<double>.Name => m_resultname;

        public override void ProduceResult(ResultParam param)
        {
            var su = param.results.CreateSummary(m_resultname);
            var v = new BufVector(m_data.ToArray());
            su.SetMittelwertStdAbw(v);
            su.regularsamples = m_data.Count;
            if (m_type.HasFlag(ResultType.Histogram) && m_data.Count > 0)
            {
                su.Histogram = new histogram(m_data.ToArray(), m_type.HasFlag(ResultType.HistogramSkipZeros), false);
                if (su.Histogram.cluster == null) su.Histogram = null;
            }
        }
    }

    /// <summary>
    /// Like FullBufferedDynamicItem, but stores the values as float (4 bytes each).
    /// </summary>
    public class FullSingleBufferedDynamicItem : FullItem
    {
        private readonly List<float> m_data;

        public FullSingleBufferedDynamicItem(IResultName name, double abortedvalue, int initialloops, ResultType type, NiveauCache nc)
            : base(name, abortedvalue, type, nc)
        {
            m_data = new List<float>(initialloops);
        }

        public override int FilledWith => m_data.Count;
        public override void Reset() => m_data.Clear();
        internal override void GetVector(BufVector vector, ILoopBuf buf) => vector.SetData(m_data);
        internal override double GetValue(int loop) => m_data[loop];
        public override void PushRegular(double newvalue) => m_data.Add((float)newvalue);
        public override void PushAborted() => m_data.Add((float)m_AbortedValue);
        public override void PushRegular(int nCount, double repeatedValue) { for (int i = 0; i < nCount; i++) m_data.Add((float)repeatedValue); }
        public override void PushRegular(double[] values) { foreach (var x in values) m_data.Add((float)x); }
        public override void PushAborted(int nCount) => PushRegular(nCount, m_AbortedValue);
        public override long MemoryEstimation(bool actual, int loops) => base.MemoryEstimation(actual, loops) + 8 + 4L * (actual ? m_data.Capacity : loops);
    }

    /// <summary>
    /// Shared settings of the quantile estimators made from one initial vector: the vector is
    /// sorted once (Sorted) and reused by all estimators.
    /// </summary>
    public class EstimationParam
    {
        public bool Sorted { get; set; }
        /// <summary>Values seen after the initial vector, shared by the estimators of one result.</summary>
        internal readonly List<double> Later = new List<double>();
        internal double[] Merged;
        internal int MergedAt = -1;
    }

    /// <summary>
    /// Quantile estimate for one level: starts from the (shared) initial vector and takes every
    /// later value into account; only the first estimator of a shared parameter set keeps the later
    /// values.
    /// </summary>
    public class QuantilSingleNiveau : BaseItem
    {
        protected readonly BufVector m_initial;
        protected readonly EstimationParam m_param;
        protected readonly double[] m_niveaus;
        private readonly bool m_owner;

        public QuantilSingleNiveau(IResultName name, double niveau, BufVector v, EstimationParam param)
            : this(name, new[] { niveau }, v, param) { }

        protected QuantilSingleNiveau(IResultName name, double[] niveaus, BufVector v, EstimationParam param) : base(name, double.NaN)
        {
            m_niveaus = niveaus;
            m_initial = v;
            m_param = param ?? new EstimationParam();
            m_owner = !m_param.Sorted;   // the first one created sorts and collects
            if (!m_param.Sorted) { v.Sort(); m_param.Sorted = true; }
        }

        public override void Reset() { if (m_owner) m_param.Later.Clear(); }
        public override void PushRegular(double newValue) { if (m_owner && !double.IsNaN(newValue)) m_param.Later.Add(newValue); }
        public override void PushAborted() { }
        public override long MemoryEstimation(bool actual, int loops) => base.MemoryEstimation(actual, loops) + (m_owner ? 8L * loops : 0);

        protected double[] Sorted()
        {
            if (m_param.MergedAt != m_param.Later.Count)
            {
                m_param.Merged = m_initial.data.Concat(m_param.Later).OrderBy(x => x).ToArray();
                m_param.MergedAt = m_param.Later.Count;
            }
            return m_param.Merged;
        }

        public override unsafe void ProduceResult(ResultParam param)
        {
            var su = param.results.CreateSummary(m_resultname);
            var data = Sorted();
            int n = data.Length;
            fixed (double* d = data)
                foreach (var niveau in m_niveaus)
                {
                    if (su.quantile != null && su.quantile.Any(q => q.niveau == niveau)) continue;
                    int vn = (int)Math.Floor(n * (1 - niveau));
                    double cvar = vn > 0 ? data.Skip(n - vn).Average() : double.NaN;
                    su.AddQuantil(niveau, Summary.fractile_sorted(d, n, niveau), cvar, null);
                }
        }
    }

    public class QuantilSingleNiveauList : QuantilSingleNiveau
    {
        public QuantilSingleNiveauList(IResultName name, double[] niveaus, BufVector v, EstimationParam param) : base(name, niveaus, v, param) { }
    }

    /// <summary>
    /// Histogram with fat tails: the initial values fix nothing, all values (initial and later)
    /// go into the histogram built at the end.
    /// </summary>
    public class HistogramFatTail : BaseItem
    {
        private readonly int m_columns;
        private readonly List<double> m_data;

        public HistogramFatTail(IResultName name, int columns, double[] initial) : base(name, double.NaN)
        {
            m_columns = columns;
            m_data = new List<double>(initial ?? new double[0]);
        }

        public override void Reset() => m_data.Clear();
        public override void PushRegular(double newValue) => m_data.Add(newValue);
        public override void PushAborted() { }
        public override long MemoryEstimation(bool actual, int loops) => base.MemoryEstimation(actual, loops) + 8L * (actual ? m_data.Capacity : loops);

        public override void ProduceResult(ResultParam param)
        {
            var su = param.results.CreateSummary(m_resultname);
            if (m_data.Count == 0) return;
            var h = new histogram(m_data.ToArray(), false, false);
            su.Histogram = h.cluster == null ? null : h;
        }
    }
}
