/*
 * Holds a job queue that workers can drain while producers are still adding. Add and AddRange
 * append under SyncRoot until Close, after which adding throws. GetNextLoop polls every 100 ms
 * while the list is used up but still open, and returns null only once the pool is closed and
 * drained. TrimAccess drops jobs already handed out from the front of the list and counts them, so
 * TotalLoops still reports all jobs. AddAll fills and closes the pool in one call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace Evdavik.Threading
{
    public class JobPoolConsequitiveAdd : JobIterator
    {
        private List<IJob> m_list = new List<IJob>();
        /// <summary>
        /// This is the index, within the list after trimming, of the job handed out last, or -1
        /// before the first.
        /// </summary>
        private int m_current = -1;
        private bool m_closed;
        /// <summary>
        /// Counts jobs removed by TrimAccess.
        /// </summary>
        private int m_removed;

        public JobPoolConsequitiveAdd()
        {
        }

        #region IJobPooder Members

        public override IJob GetNextLoop(SystemThread caller)
        {
            // The sleep happens outside the lock so producers can add while a worker waits.
            while (true)
            {
                lock (this.SyncRoot)
                {
                    if (m_current + 1 < m_list.Count)
                    {
                        return m_list[++m_current];
                    }

                    if (m_closed)
                        return null;
                }
                Thread.Sleep(100);
            }
        }

        public override void RunSingleThread(TerminationManager termination)
        {
            // The single-threaded loop stops at the current count, so all jobs must be enlisted
            // and the pool closed first.
            if (!m_closed)
                throw new InvalidOperationException("Single thread operation requires all jobs to be enlisted before start");
            if (termination == null)
            {
                for (int i = 0; i < m_list.Count; i++)
                {
                    m_current = i;
                    m_list[i].Run();
                }
                return;
            }

            try
            {
                for (int i = 0; i < m_list.Count; i++)
                {
                    if (termination.IsAbortRequested)
                        return;
                    m_current = i;
                    m_list[i].Run();
                }
            }
            catch (Exception e)
            {
                termination.SetError(e);
            }
        }
        /// <summary>
        /// AddAll
        /// </summary>
        public void AddAll(IEnumerable<IJob> job)
        {
            if (m_closed)
                throw new InvalidOperationException("Pool already closed");
            // AddAll only accepts an empty pool and closes it immediately, so workers finish once
            // it is drained.
            if (m_list.Count != 0)
                throw new InvalidOperationException("AddAll can only be used, to Add all items in one operation");
            lock (this.SyncRoot)
            {
                m_list = job.ToList();
                m_closed = true;
            }
        }
        public void Add(IJob job)
        {
            if (m_closed)
                throw new InvalidOperationException("Pool already closed");
            lock (this.SyncRoot)
            {
                m_list.Add(job);
                TrimAccess();
            }
        }

        public void AddRange(IEnumerable<IJob> range)
        {
            if (m_closed)
                throw new InvalidOperationException("Pool already closed");
            lock (this.SyncRoot)
            {
                m_list.AddRange(range);
                TrimAccess();
            }
        }

        /// <summary>
        /// No Enqueue is allowed after close. Make sure you close, so consumer can terminate
        /// </summary>
        public void Close()
        {
            lock (this.SyncRoot)
                m_closed = true;

        }

        private void TrimAccess()
        {
            // For example, with m_current 600 and 1100 jobs, jobs 0 to 599 are removed, m_removed
            // grows by 600 and m_current becomes 0. The last handed-out job then sits at index 0
            // and the next call returns index 1.
            if (m_current > 512 && m_list.Count > 1024)
            {
                m_list.RemoveRange(0, m_current);
                m_removed += m_current;
                m_current = 0;
            }
        }
        #endregion



        public override int CurrentLoop { get { return m_current; } }

        /// <summary>
        /// Trimmed jobs are added back in, so the total counts every job ever added.
        /// </summary>
        public override int TotalLoops { get { return m_removed + m_list.Count; } }
    }
}
