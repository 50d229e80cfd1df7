/*
 * Runs a fixed array of jobs that is handed in once through AddAll, which must be called before
 * any run. Worker threads take jobs in order through GetNextLoop, which advances a shared index
 * under SyncRoot and returns null past the end. RunSingleThread runs the jobs in order on the
 * calling thread and checks for abort before each job when a TerminationManager is given.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Threading
{
    public class JobPool : JobIterator
    {
        public JobPool()
        {
        }
        /// <summary>
        /// AddAll
        /// </summary>
        public void AddAll(IEnumerable<IJob> job)
        {
            // A second AddAll throws, so the job array is set only once.
            if (m_list != null)
                throw new InvalidOperationException("AddAll can only be used, to Add all items in one operation");
            lock (this.SyncRoot)
                m_list = job.ToArray();
        }

        private IJob[] m_list;
        private int m_current = -1;
        #region IJobPooder Members

        public override IJob GetNextLoop(SystemThread caller)
        {
            lock (this.SyncRoot)
            {
                // The index keeps rising with every call after the end. With 3 jobs, calls return
                // indices 0, 1 and 2 and then null.
                if (++m_current < m_list.Length)
                {
                    return m_list[m_current];
                }
            }
            return null;
        }

        public override void RunSingleThread(TerminationManager termination)
        {
            // Without a termination manager, an exception from a job propagates to the caller.
            if (termination == null)
            {
                for (int i = 0; i < m_list.Length; i++)
                {
                    m_current = i;
                    m_list[i].Run();
                }
                return;
            }

            try
            {
                for (int i = 0; i < m_list.Length; i++)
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
        #endregion



        /// <summary>
        /// CurrentLoop is -1 before the first job. After a threaded run it can exceed the last
        /// index: with 3 jobs and 2 threads it ends at 5.
        /// </summary>
        public override int CurrentLoop { get { return m_current; } }

        public override int TotalLoops { get { return m_list.Length; } }
    }
}
