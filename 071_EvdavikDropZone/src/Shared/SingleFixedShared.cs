/*
 * Single-precision variant of the loop-indexed buffer. The root allocates one float array with an
 * entry per loop and hands it to every share. Each share stores its value, narrowed to float, or
 * the aborted value at the index of its loop. Writes from different threads therefore meet in the
 * same array, placed by loop number.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.DropZone.Shared
{
    public class SingleFixedShared : FullItemShared, ISharedValueTarget<double>
    {
        readonly float[] m_alldata;

        readonly float m_abortedValue;

        public SingleFixedShared(float abortedValue, float[] alldata)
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
            // Narrowing to float loses precision and turns values beyond float range into
            // infinity.
            m_alldata[loop] = (float)value;
        }
        #endregion
    }
    public class SingleFixedRoot
    {
        protected readonly FullItemShared[] m_shares;

        protected readonly float[] m_data;
        protected readonly float m_abortedValue;

        public SingleFixedRoot(IResultName name, double abortedvalue, int loops, ResultType type, NiveauCache nc, int threadcount)
        {
            // Converted to float once, before the shares are created, because CreateShare passes
            // it on.
            m_abortedValue = (float)abortedvalue;
            m_data = new float[loops];
            m_shares = new FullItemShared[threadcount];
            for (int a = 0; a < threadcount; a++)
            {
                m_shares[a] = this.CreateShare();
            }
        }

        public virtual FullItemShared CreateShare()
        {
            return new SingleFixedShared(m_abortedValue, m_data);
        }

        internal void GetVector(BufVector vector, ILoopBuf buf)
        {
            int ix = 0;
            foreach (var s in m_shares)
            {
                ix += s.CopyTo(vector, ix);
            }
        }
    }
}
