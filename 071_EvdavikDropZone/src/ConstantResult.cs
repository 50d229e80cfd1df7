/*
 * Represents a result whose value is the same in every loop. As a result item, it writes a summary
 * with that value as mean, zero deviation and every quantile, plus a single-value histogram if
 * requested. As a loop value, it returns that value for any loop or fills a whole vector with it.
 */
namespace Evdavik.DropZone
{
    public class ConstantResult : IResultItem, ILoopValue<double>
    {
        public readonly double value;

        # region Fields
        private readonly ResultType m_Result;
        private readonly NiveauCache nc;
        public IResultName ResultName { get; }
        public double AbortedValue { get; private set; }
        #endregion //Fields

        # region Konstruktor
		public ConstantResult(IResultField<double> r, IResultName name, NiveauCache nc, double value)
        {
			this.ResultName = name;
            // r must be a ResultField; its result flags decide whether the reversed or the
            // unreversed niveau cache is kept.
            this.m_Result = ((ResultField)r).Results;
			this.AbortedValue = r.AbortedValue;
            this.nc = m_Result.HasFlag(ResultType.ReverseNiveau) ? nc.GetReversed() : nc.GetUnreversed();
            this.value = value;
		}

		public override string ToString()
		{
			return string.Format("{0}={1}", ResultName, value);
		}


        # region ing. --- IResultItem Members ---

        public void ProduceResult(ResultParam param)
        {
            var value_local = this.value;

            var summary = param.results.CreateSummary(ResultName);
            summary.SetMittelwertStdAbw(value_local, 0);
            summary.SetQuantile(value_local, nc);
            if (m_Result.HasFlag(ResultType.Histogram)) summary.Histogram = new histogram(value_local);
        }

        #endregion

        double ILoopValue<double>.GetValue(int loop)
        {
            return value;
        }


        public void GetVector(IVector<double> vector)
        {
            double[] data = vector.data;
            // Fills the entire data array, whatever its length.
            for (int i = 0; i < data.Length; i++)
            {
                data[i] = value;
            }
        }

        IResultName ILoopValue<double>.Name { get { return ResultName; } }
        # endregion
    }
}
