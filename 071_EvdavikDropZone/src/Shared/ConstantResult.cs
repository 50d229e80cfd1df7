/*
 * Represents a result whose value is the same in every loop. It serves that value for any loop as
 * an ILoopValue, and when results are produced it writes a summary with that mean, zero deviation,
 * matching quantiles and, on request, a single-value histogram.
 */
using System;

namespace Evdavik.DropZone.Shared
{
    public class ConstantResult : IResultItem, ILoopValue<double>
    {
        public IResultName ResultName { get; }
        public readonly double value;
        public double AbortedValue { get; private set; }
        readonly ResultType m_Result;
        readonly NiveauCache nc;

        public ConstantResult(IResultField<double> r, IResultName name, NiveauCache nc, double value)
        {
            ResultName = name;
            // The cast requires r to be a ResultField. Its flags decide whether niveaus are
            // reversed and whether a histogram is made.
            m_Result = ((ResultField)r).Results;
            this.AbortedValue = r.AbortedValue;
            // The cache is taken once in reversed or unreversed form, according to the
            // ReverseNiveau flag, and reused for the quantiles.
            this.nc = m_Result.HasFlag(ResultType.ReverseNiveau) ? nc.GetReversed() : nc.GetUnreversed();
            this.value = value;
        }

        public override string ToString()
        {
            return string.Format("{0}={1}", this.ResultName, this.value);
        }

        public void ProduceResult(ResultParam param)
        {
            Summary su = param.results.CreateSummary(this.ResultName);
            // A constant has zero deviation, and every quantile equals the value.
            su.SetMittelwertStdAbw(this.value, 0);
            su.SetQuantile(this.value, nc);
            if (m_Result.HasFlag(ResultType.Histogram))
            {
                su.Histogram = new histogram(value);
            }
        }

        double ILoopValue<double>.GetValue(int loop)
        {
            return this.value;
        }
        public void GetVector(IVector<double> vector)
        {
            throw new NotImplementedException();
        }

        IResultName ILoopValue<double>.Name
        {
            get
            {
                return this.ResultName;
            }
        }
    }
}
