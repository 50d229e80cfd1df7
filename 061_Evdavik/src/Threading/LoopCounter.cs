/*
 * Hands out loop numbers from 0 to loopcount-1 instead of separate job objects. Each thread owns a
 * JobLoop that wraps the ILoop at its own ThreadNr, and GetNextLoop stamps the next number into
 * that wrapper. The looper array therefore needs an entry for every thread number. RunSingleThread
 * calls RunLoop on looper[0] for every number in order.
 */
using System;
using System.Linq;

namespace Evdavik.Threading
{
    public class LoopCounter : JobIterator
    {
        private int m_nextloop;
        private readonly int m_loopcount;
        private readonly JobLoop[] m_jobs;
        private readonly ILoop[] m_looper;

        public LoopCounter(int loopcount, ILoop[] looper)
        {
            m_nextloop = 0;
            m_loopcount = loopcount;
            m_looper = looper;
            // array as loop in JobLoop not thread save
            m_jobs = looper.Select((x) => new JobLoop(x)).ToArray();
        }

        #region IJobProooder Members
        public override IJob GetNextLoop(SystemThread caller)
        {
            // The check outside the lock skips locking once all numbers are used up. It is
            // repeated inside the lock because another thread may have taken the last number in
            // between.
            if (m_nextloop >= m_loopcount)
                return null;

            lock (SyncRoot)
            {
                if (m_nextloop >= m_loopcount)
                    return null;
                JobLoop mhb = m_jobs[caller.ThreadNr];
                mhb.CurrentLoop = m_nextloop++;
                return mhb;
            }
        }

        public override void RunSingleThread(TerminationManager termination)
        {
            try
            {
                var looper = m_looper[0];

                if (termination == null)
                {
                    for (int i = 0; i < m_loopcount; i++)
                    {
                        m_nextloop = i + 1;
                        looper.RunLoop(i);
                    }
                }
                else
                {
                    // Abort is checked after each loop, so when loopcount is above 0 at least one
                    // loop runs even if abort was already requested.
                    for (int i = 0; i < m_loopcount; i++)
                    {
                        m_nextloop = i + 1;
                        looper.RunLoop(i);
                        if (termination.IsAbortRequested)
                            return;
                    }
                }
            }
            catch (Exception e)
            {
                // Without a termination manager the exception is passed on to the caller.
                if (termination != null)
                    termination.SetError(e);
                else
                    throw;
            }
        }
        #endregion



        /// <summary>
        /// m_nextloop is the next number to hand out. For example, after loops 0 to 4 it is 5, so
        /// CurrentLoop reports 4, and it reports -1 before the start.
        /// </summary>
        public override int CurrentLoop { get { return m_nextloop - 1; } }

        public override int TotalLoops { get { return m_loopcount; } }
    }
}
