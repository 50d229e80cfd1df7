/*
 * Collects double samples for one result where most values equal a single constant. Values equal
 * to the constant are only counted, and every other value is stored in a list, including the NaN
 * pushed for an aborted run. ProduceResult either reports a pure constant or rebuilds the whole
 * sample in param.vector, constants first and then the stored values, for the summary statistics.
 * When a histogram is requested, it is built from the stored values only and the constant is
 * merged in by weight. Memory grows with the number of non-constant values, not with the loop
 * count.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.DropZone.Shared
{
    /// <summary>
    /// This result class works specially for results that are constant or almost constant.
    /// AlmostConstant means that a part of values are constant, only the rest of values is really spread over a region.
    /// Aborted values are treated as NaN. Therefore, if there are aborted values the sample count is reduced.
    /// </summary>
    public class AlmostConstantItem : IValueTarget<double>
    {
        // parameter
        readonly double m_constant;
        /// <summary>
        /// Holds every pushed value that differed from the constant, in push order. NaN from
        /// aborted runs ends up here because NaN never compares equal to the constant.
        /// </summary>
        readonly List<double> m_others;
        readonly Evdavik.DropZone.IResultName m_name;
        /// <summary>
        /// Not readonly: PushRegular increments it for each value equal to m_constant, starting
        /// from the count given to the constructor.
        /// </summary>
        int m_constantcount;
        readonly ResultType m_result;
        readonly NiveauCache nc;

        public AlmostConstantItem(IResultName name, ResultType result, NiveauCache nc, double constant, int constantcount)
        {
            m_name = name;
            m_result = result;
            m_constant = constant;
            m_others = new List<double>();
            m_constantcount = constantcount;
            this.nc = nc;
        }

        public AlmostConstantItem(IResultName name, ResultType result, NiveauCache nc, double constant, int constantcount, IEnumerable<double> others)
        {
            m_name = name;
            m_result = result;
            m_constant = constant;
            // The given values are copied into a new list, so later pushes do not touch the
            // caller's sequence.
            m_others = new List<double>(others);
            m_constantcount = constantcount;
            this.nc = nc;
        }

        public IValueTarget<double>[] Elements { get { return new IValueTarget<double>[] { this }; } }

        public void PushRegular(double newValue)
        {
            // Exact floating-point equality: a value that differs from the constant by any
            // rounding is stored as an other value.
            if (newValue == m_constant)
            {
                m_constantcount++;
                return;
            }
            m_others.Add(newValue);
        }

        public void PushAborted()
        {
            PushRegular(double.NaN);
        }

        public IResultName ResultName { get { return m_name; } }
        public void ProduceResult(ResultParam param)
        {
            Summary su = param.results.CreateSummary(m_name);
            // With no other values every sample is the constant, so the summary is set directly
            // and the vector is not filled.
            if (m_others.Count == 0)
            {
                su.SetConstant(m_constant, nc);
            }
            else // besser ist es, hier ein array zu allozieren, dann sind die Quantile z.B. am schnellsten
            { // ohne if m_others.count==0 sind alle moeglich
                // Example: constant 0, count 3 and others [1.5, 2] give data [0, 0, 0, 1.5, 2].
                // param.vector.data must hold at least m_constantcount + m_others.Count entries.
                for (int a = 0; a < m_constantcount; a++)
                {
                    param.vector.data[a] = m_constant;
                }
                m_others.CopyTo(param.vector.data, m_constantcount);
                su.InitializeAll(param.vector, nc, m_result.HasFlag(ResultType.CompleteSort), m_result.HasFlag(ResultType.Schiefe));
            }
            if (m_result.HasFlag(ResultType.Histogram))
            {
                if (m_others.Count > 0)
                {
                    su.Histogram = new histogram(m_others.ToArray(), m_result.HasFlag(ResultType.HistogramSkipZeros), true);
                    #region mix up histogram
                    // Weights the histogram by each group's share of the samples. With 30 other
                    // values and 70 constants, factor is 0.3 and constfactor 0.7, so the
                    // stored-value clusters keep 30% of the mass and the constant gets 70%.
                    float factor = (float)m_others.Count / (float)(m_others.Count + m_constantcount);
                    float constfactor = 1 - factor;
                    foreach (var x in su.Histogram.cluster)
                    {
                        x.frequence *= factor;
                    }
                    // A constant below the lowest cluster gets its own cluster with weight
                    // constfactor placed in front, and one above the highest gets one appended.
                    // Otherwise its weight is added to the first cluster whose limits enclose it.
                    if (m_constant < su.Histogram.cluster[0].lowerlimit)
                    {
                        su.Histogram.cluster = new histogramcluster[] { new histogramcluster(constfactor, (float)m_constant, (float)m_constant) }.Union(su.Histogram.cluster).ToArray();
                    }
                    else if (m_constant > su.Histogram.cluster.Last().upperlimit)
                    {
                        su.Histogram.cluster = su.Histogram.cluster.Union(new histogramcluster[] { new histogramcluster(constfactor, (float)m_constant, (float)m_constant) }).ToArray();
                    }
                    else
                    {
                        histogramcluster x = su.Histogram.cluster.Where(c => (c.lowerlimit <= m_constant) && (m_constant <= c.upperlimit)).First();
                        x.frequence += constfactor;
                    }
                    #endregion
                }
                else
                {
                    // Only the constant was seen, so a single-value histogram is built.
                    su.Histogram = new histogram(m_constant);
                }
            }
        }

        public TargetInvocation RequiredInvocation { get { return TargetInvocation.ByValue; } }

        public void ExtraInvocation(TargetInvocation action)
        {
        }

        public ILoopValue<double> AsLoopValue
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public long MemoryEstimation(bool actual, int loops)
        {
            // Eight bytes per double slot the list has allocated, including unused capacity.
            return m_others.Capacity * 8;
        }
    }
}
