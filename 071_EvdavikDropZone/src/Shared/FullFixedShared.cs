/*
 * Buffers full double samples in one array sized to the loop count. Every share created by the
 * root writes into that same array at the index of its loop, so a value's position is its loop
 * number, not the thread that produced it. Aborted loops get the configured aborted value.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.DropZone.Shared
{
    public class FullFixedShared : FullItemShared, ISharedValueTarget<double>
    {
        /// <summary>
        /// Shared by all shares of one root, not owned by this share; a loop index written twice
        /// keeps the later value.
        /// </summary>
        readonly double[] m_alldata;

        readonly double m_abortedValue;

        public FullFixedShared(double abortedValue, double[] alldata)
        {
            m_alldata = alldata;
            m_abortedValue = abortedValue;
        }

        public override int CopyTo(BufVector vector, int StartIndex)
        {
            throw new System.NotImplementedException();
        }

        #region ISharedValueTarget<double> Members

        public void PushAborted(int loop)
        {
            m_alldata[loop] = m_abortedValue;
        }

        public void PushRegular(double value, int loop)
        {
            // The loop must lie between 0 and loops-1 of the root's array, otherwise the array
            // access throws.
            m_alldata[loop] = value;
        }
        #endregion
    }
    public class FullFixedRoot
    {
        protected readonly FullItemShared[] m_shares;

        protected readonly double[] m_data;
        protected readonly double m_abortedValue;

        public FullFixedRoot(IResultName name, double abortedvalue, int loops, ResultType type, NiveauCache nc, int threadcount)
        {
            // The aborted value and the array are both set before the shares are created, because
            // CreateShare hands both to every share.
            m_abortedValue = abortedvalue;
            m_data = new double[loops];
            m_shares = new FullItemShared[threadcount];
            for (int a = 0; a < threadcount; a++)
            {
                m_shares[a] = this.CreateShare();
            }
        }

        public virtual FullItemShared CreateShare()
        {
            return new FullFixedShared(m_abortedValue, m_data);
        }

        internal void GetVector(BufVector vector, ILoopBuf buf)
        {
            int ix = 0;
            foreach(var s in m_shares)
            {
                ix+=s.CopyTo(vector, ix);
            }
        }
    }
}
