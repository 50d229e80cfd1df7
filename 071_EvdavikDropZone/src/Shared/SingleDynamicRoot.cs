/*
 * Single-precision variant of the per-thread list buffer. Values and the aborted value are
 * narrowed to float when stored, halving the memory per sample. They are widened back to double
 * when the shares are copied, in thread order, into the result vector.
 */
using System.Collections.Generic;

namespace Evdavik.DropZone.Shared
{
    public class SingleDynamicShared : FullItemShared, ISharedValueTarget<double>
    {
        readonly List<float> m_data;

        readonly float m_abortedValue;

        public SingleDynamicShared(double abortedValue)
        {
            m_data = new List<float>();
            // Narrowed once here so aborted entries match what the float list holds.
            m_abortedValue = (float)abortedValue;
        }

        #region ISharedValueTarget<double> Members

        public void PushAborted(int loop)
        {
            m_data.Add(m_abortedValue);
        }

        public void PushRegular(double value, int loop)
        {
            m_data.Add((float)value);
        }
        #endregion

        public override int CopyTo(BufVector vector, int StartIndex)
        {
            int c = m_data.Count;
            int ix1 = 0;
            int ix2 = StartIndex;
            while (ix1 < c)
            {
                // Each float is widened to double on copy; precision lost when storing is not
                // recovered.
                vector.data[ix2] = m_data[ix1];
                ix1++; ix2++;
            }
            return c;
        }
    }
    public class FullSingleDynamicRoot : FullDynamicRoot
    {
        public FullSingleDynamicRoot(IResultName name, double abortedvalue, int initialloops, ResultType type, NiveauCache nc, int threadcount) : base(name, abortedvalue, initialloops, type, nc, threadcount) { }

        public override FullItemShared CreateShare()
        {
            // Called from the base constructor, which sets m_abortedValue before creating the
            // shares.
            return new SingleDynamicShared(m_abortedValue);
        }
    }
}
