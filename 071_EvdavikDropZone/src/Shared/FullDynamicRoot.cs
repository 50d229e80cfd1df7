/*
 * Buffers full double samples per thread. Each share appends its values to its own list regardless
 * of loop index, and the root concatenates the shares into one vector when results are gathered.
 * Aborted runs are stored as the configured aborted value.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.DropZone.Shared
{
    public class FullDynamicShared : FullItemShared, ISharedValueTarget<double>
    {
        readonly List<double> m_data;

        readonly double m_abortedValue;

        public FullDynamicShared(double abortedValue)
        {
            m_data = new List<double>();
            m_abortedValue = abortedValue;
        }

        #region ISharedValueTarget<double> Members

        /// <summary>
        /// The loop index is ignored; a value's position comes only from push order within this
        /// share.
        /// </summary>
        public void PushAborted(int loop)
        {
            m_data.Add(m_abortedValue);
        }

        public void PushRegular(double value, int loop)
        {
            m_data.Add(value);
        }
        #endregion

        public override int CopyTo(BufVector vector, int StartIndex)
        {
            m_data.CopyTo(vector.data, StartIndex);
            return m_data.Count;
        }
    }
    public class FullDynamicRoot
    {
        protected readonly FullItemShared[] m_shares;
        protected readonly double m_abortedValue;

        public FullDynamicRoot(IResultName name, double abortedvalue, int initialloops, ResultType type, NiveauCache nc, int threadcount)
        {
            // Assigned before the shares are created because CreateShare, which a subclass may
            // override, reads it.
            m_abortedValue = abortedvalue;
            m_shares = new FullItemShared[threadcount];
            for (int a = 0; a < threadcount; a++)
            {
                m_shares[a] = this.CreateShare();
            }
        }

        public virtual FullItemShared CreateShare()
        {
            return new FullDynamicShared(m_abortedValue);
        }

        internal void GetVector(BufVector vector, ILoopBuf buf)
        {
            int ix = 0;
            foreach (var s in m_shares)
            {
                // Each share writes after the previous ones, and CopyTo returns how many values it
                // wrote. For example, shares of 3 and 5 values fill indices 0-2 and 3-7.
                ix += s.CopyTo(vector, ix);
            }
        }
    }
}
