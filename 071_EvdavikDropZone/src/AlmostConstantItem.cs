/*
 * Collects per-loop doubles for a result whose values are mostly one constant. Runs equal to the
 * constant are only counted, and every other value is kept in a list. ProduceResult rebuilds the
 * full sample in param.vector from the count and the list, then fills the summary statistics. When
 * a histogram is requested, it is built from the other values alone and the constant is folded in
 * by its share of all runs. The starting count and values come from the caller, so occurrences
 * seen in an earlier sample are included in the result.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Filters;

namespace Evdavik.DropZone
{
    public class AlmostConstantItem : IValueTarget<double>, IResultItem
    {
        #region Members 

        private readonly double m_constant;
        private readonly List<double> m_others;
        private readonly IResultName m_name;
        /// <summary>
        /// Number of runs equal to m_constant so far, starting from the value passed to the
        /// constructor; only PushRegular raises it.
        /// </summary>
        private int m_constantcount;
        private readonly ResultType m_result;
        private readonly NiveauCache nc;

        #endregion

        public AlmostConstantItem(IResultName name, ResultType result, NiveauCache nc, double constant, int constantcount)
        {
            this.m_name = name;
            this.m_result = result;
            this.m_constant = constant;
            this.m_others = new List<double>();
            this.m_constantcount = constantcount;
            this.nc = nc;
        }
        public AlmostConstantItem(IResultName name, ResultType result, NiveauCache nc, double constant, int constantcount, IEnumerable<double> others)
        {
            this.m_name = name;
            this.m_result = result;
            this.m_constant = constant;
            this.m_others = new List<double>(others);
            this.m_constantcount = constantcount;
            this.nc = nc;
        }

        # region IValueTarget<double> Members

        public IValueTarget<double>[] Elements
        {
            get { return new[] { this }; }
        }

        ILoopValue<double> IValueTarget<double>.AsLoopValue
        {
            get { return null; }
        }

        public void PushRegular(double newValue)
        {
            // Uses an exact equality test, so a value that differs from the constant by any
            // rounding goes to m_others. NaN never equals the constant, so aborted runs always
            // land in m_others.
            if (newValue == this.m_constant) m_constantcount++;
            else m_others.Add(newValue);
        }

        #endregion

        #region IValueTarget<double> Members 

        public void PushAborted()
        {
            // An aborted run is recorded as NaN, which PushRegular always stores among the other
            // values.
            this.PushRegular(double.NaN);
        }

        # endregion 

        #region IResultItem Members

        public IResultName ResultName { get { return m_name; } }

        public void ProduceResult(ResultParam param)
        {
            var summary = param.results.CreateSummary(m_name);

            // With no other values the whole sample is the constant, so the summary is set
            // directly and the vector is not filled.
            if (m_others.Count == 0)
            {
                summary.SetConstant(m_constant, nc);
            }
            else
            {
                // param.vector.data must hold at least m_constantcount + m_others.Count slots: the
                // constant fills the front and the other values follow it.
                for (int i = 0; i < m_constantcount; i++) param.vector.data[i] = m_constant;
                m_others.CopyTo(param.vector.data, m_constantcount);
                summary.InitializeAll(param.vector, nc, m_result.HasFlag(ResultType.CompleteSort), m_result.HasFlag(ResultType.Schiefe));
            }

            if (m_result.HasFlag(ResultType.Histogram))
            {
                if(m_others.Count>0)
                { 
                    // The histogram is built from the other values only; the constant is added
                    // afterwards as a weight rather than as a run of copies.
                    summary.Histogram = new histogram(m_others.ToArray(), m_result.HasFlag(ResultType.HistogramSkipZeros), true);
                    // factor is the other values' share of all runs and fa is the constant's
                    // share; e.g. 90 constant runs and 10 others give factor 10/100 = 0.1 and fa =
                    // 0.9, so every cluster's frequence is scaled by 0.1.
                    var factor = (float)m_others.Count / (float)(m_others.Count + m_constantcount);
                    var fa = 1f - factor;
                    foreach (var cluster in summary.Histogram.cluster) cluster.frequence *= factor;

                    // A constant below the first cluster or above the last gets its own zero-width
                    // cluster with frequence fa at that end; otherwise fa is added to the first
                    // cluster whose limits enclose it.
                    if (m_constant < summary.Histogram.cluster[0].lowerlimit)
                    { 
                        summary.Histogram.cluster = new[] { new histogramcluster(fa, (float)m_constant, (float)m_constant)}.Union(summary.Histogram.cluster).ToArray();
                    }
                    else if(m_constant > summary.Histogram.cluster.Last().upperlimit)
                    { 
                        summary.Histogram.cluster = summary.Histogram.cluster.Union(new[] { new histogramcluster(fa, (float)m_constant, (float)m_constant) }).ToArray();
                    }
                    else
                    {
                        var z = summary.Histogram.cluster.Where(x => x.lowerlimit <= m_constant && m_constant <= x.upperlimit).First();
                        z.frequence += fa;
                    }
                    return;
                }
                else
                {
                    // Only the constant was seen, so a single-value histogram is used.
                    summary.Histogram = new histogram(m_constant);
                }
            }

        }

        public TargetInvocation RequiredInvocation
        {
            get
            {
                return TargetInvocation.ByValue;
            }
        }

        public void ExtraInvocation(TargetInvocation action)
        {
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            // Counts only the list's reserved capacity, at 8 bytes per double.
            return m_others.Capacity * 8;
        }

        #endregion

    }
}
