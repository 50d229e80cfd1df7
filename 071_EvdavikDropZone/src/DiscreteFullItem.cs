/*
 * Collects per-loop doubles for a result that takes few distinct values. A dictionary maps each
 * repeated value to its count so far, and any value not among its keys is appended to a separate
 * list. The static DiscreteAnalysis and SingleValues methods examine a sample vector beforehand to
 * find those repeated values and their counts. ProduceResult expands counts and list back into the
 * full sample in param.vector before computing the summary and optional histogram.
 */
using System.Linq;
using System.Collections.Generic;
using Evdavik.Filters;
using Evdavik.Algebra;

namespace Evdavik.DropZone
{
    public class DiscreteFullItem : IValueTarget<double>, IResultItem
    {
        /// <summary>
        /// Keys are fixed at construction; PushRegular only raises their counts, so a new value
        /// never becomes a key however often it occurs.
        /// </summary>
        public readonly Dictionary<double, int> m_discreteValues;
        public readonly List<double> m_otherValues;
        private readonly IResultName m_name;
        private readonly ResultType m_result;
        private readonly NiveauCache nc;

        public DiscreteFullItem(IResultName name, ResultType result, NiveauCache nc, Dictionary<double, int> values)
        {
            this.m_name = name;
            this.m_result = result;
            this.m_discreteValues = values;
            this.m_otherValues = new List<double>();
            this.nc = nc;
        }
        public DiscreteFullItem(IResultName name, ResultType result, NiveauCache nc, Dictionary<double, int> values, List<double> others)
        {
            this.m_name = name;
            this.m_result = result;
            this.m_discreteValues = values;
            this.m_otherValues = others;
            this.nc = nc;
        }

        /// <summary>
        /// Sorts the vector if needed, then walks runs of equal values: zahl counts distinct values
        /// and maxOcc the longest run. E.g. 1,1,2,3,3,3 gives NumberOfValues 3 and MaxOccurence 3.
        /// Both counters start at one, so an empty vector also reports 1 and 1.
        /// </summary>
        public static void DiscreteAnalysis(BufVector data, out int NumberOfValues, out int MaxOccurence)
        {
            if (!data.IsSorted) data.Sort();

            int maxOcc = 0;
            int v = 1;
            int zahl = 1;

            for (int i = 1; i < data.data.Length; i++)
            {
                if (data.data[i] == data.data[i - 1]) v++;
                else
                {
                    if (v > maxOcc) maxOcc = v;
                    v = 1;
                    zahl++;
                }
            }
            if (v > maxOcc) maxOcc = v;
            MaxOccurence = maxOcc;
            NumberOfValues = zahl;
        }
        /// <summary>
        /// Same run walk, but every value occurring more than once is written into values with its
        /// run length, overwriting an existing entry; values occurring once are only counted. E.g.
        /// 1,1,2,3,3,3 stores {1:2, 3:3} and returns SingleValues 1.
        /// </summary>
        public static void DiscreteAnalysis(BufVector data, out int SingleValues, Dictionary<double, int> values)
        {
            if (!data.IsSorted) data.Sort();

            int v = 1;
            int s = 0;

            for (int i = 1; i < data.data.Length; i++)
            {
                if (data.data[i] == data.data[i - 1]) v++;
                else
                {
                    if (v == 1) s++;
                    else
                    {
                        values[data.data[i - 1]] = v;
                    }
                    v = 1;
                }
            }
            // Closes the last run, which the loop never finishes.
            if (v == 1) s++;
            else values[data.data[data.data.Length - 1]] = v;
            SingleValues = s;
        }

        /// <summary>
        /// Returns, in ascending order, the values that occur exactly once; e.g. 1,1,2,3,3,3,5
        /// gives [2, 5]. The length check keeps an empty vector from yielding an element.
        /// </summary>
        public static List<double> SingleValues(BufVector data)
        {
            if (!data.IsSorted) data.Sort();

            var list = new List<double>();
            int v = 1;

            for (int i = 1; i < data.data.Length; i++)
            {
                if (data.data[i] == data.data[i - 1]) v++;
                else
                {
                    if (v == 1) list.Add(data.data[i - 1]);
                    v = 1;
                }
            }
            if (v == 1 && data.data.Length > 0) list.Add(data.data.Last());
            return list;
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
            // Matching uses the dictionary's equality on the exact double.
            if (m_discreteValues.TryGetValue(newValue, out int c)) m_discreteValues[newValue] = c + 1;
            else m_otherValues.Add(newValue);
        }
        #endregion

        #region IValueTarget<double> Members 

        public void PushAborted()
        {
            this.PushRegular(double.NaN);
        }

        # endregion

        #region IResultItem Members
        public IResultName ResultName { get { return m_name; } }
        public void ProduceResult(ResultParam param)
        {
            var summary = param.results.CreateSummary(m_name);

            int prev = 0;
            // Writes each key as many times as its count, in the dictionary's enumeration order,
            // then the other values after them; param.vector.data must be at least as long as the
            // total of counts and others.
            foreach (var c in m_discreteValues)
            {
                for (int i = 0; i < c.Value; i++)
                {
                    param.vector.data[prev++] = c.Key;
                }
            }

            if (m_otherValues.Count>0) m_otherValues.CopyTo(param.vector.data, prev);

            summary.InitializeAll(param.vector, nc, m_result.HasFlag(ResultType.CompleteSort), m_result.HasFlag(ResultType.Schiefe));
            if (m_result.HasFlag(ResultType.Histogram)) summary.Histogram = new histogram(param.vector, m_result.HasFlag(ResultType.HistogramSkipZeros), false);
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
            // Charges 12 bytes per dictionary entry, the size of a double key plus an int count.
            return m_discreteValues.Count * 12;
        }

        #endregion

    }
}
