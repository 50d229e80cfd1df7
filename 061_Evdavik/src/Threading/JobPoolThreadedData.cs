/*
 * Runs a fixed list of jobs that each need data belonging to the thread that runs them. The
 * constructor creates one ThreadJobLoop per thread index, with data from creator(index).
 * GetNextLoop takes the next job under SyncRoot, places it into the ThreadJobLoop that matches the
 * caller's ThreadNr and returns that wrapper, so the job runs with that thread's data.
 * RunSingleThread runs every job with the data of slot 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Threading
{
    /// <summary>
    /// Contains used runner an the run-data for each single thread
    /// </summary>
    public class ThreadJobLoop<T> : IJob
    {
        /// <summary>
        /// Specific instanz for each thread
        /// </summary>
        public T ThreadSpecificData { get; }

        /// <summary>
        /// This is the current executed runner
        /// </summary>
        public IJobWithThreadedData<T> Job { get; set; }


        /// <summary>
        /// The data is fixed per thread, while Job is replaced for each job the thread takes.
        /// </summary>
        public ThreadJobLoop(T ThreadSpecificData)
        {
            this.ThreadSpecificData = ThreadSpecificData;
        }

        #region IJob Members
        public void Run()
        {
            // Job must be assigned before Run, which GetNextLoop and RunSingleThread both do.
            Job.Run(ThreadSpecificData);
        }
        #endregion
    }

    public class JobPoolThreadedData<T> : JobIterator
    {
        readonly ThreadJobLoop<T>[] m_threadjobs;

        /// <summary>
        /// Constructs the JobPool
        /// </summary>
        /// <param name="threadcount">Number of threads to use</param>
        public JobPoolThreadedData(int threadcount, Func<int, T> creator)
        {
            // creator is called once for each index from 0 to threadcount-1; with 4 threads that
            // is creator(0) to creator(3). Every caller's ThreadNr must be below threadcount, or
            // the lookup in GetNextLoop fails.
            m_threadjobs = new ThreadJobLoop<T>[threadcount];
            for (int i = 0; i < threadcount; i++)
                m_threadjobs[i] = new ThreadJobLoop<T>(creator(i));
        }

        /// <summary>
        /// AddAll
        /// </summary>
        public void AddAll(IEnumerable<IJobWithThreadedData<T>> job)
        {
            if (m_list != null)
                throw new InvalidOperationException("AddAll can only be used, to Add all items in one operation");
            lock (this.SyncRoot)
                m_list = job.ToArray();
        }

        private IJobWithThreadedData<T>[] m_list;
        private int m_current = -1;
        #region IJobPooder Members

        public override IJob GetNextLoop(SystemThread caller)
        {
            lock (this.SyncRoot)
            {
                if (++m_current < m_list.Length)
                {
                    // The same wrapper is reused for each job this thread takes. A SystemThread
                    // runs the returned job before it asks for the next one, so the Job assignment
                    // does not overlap a running job.
                    var itp = m_threadjobs[caller.ThreadNr];
                    itp.Job = m_list[m_current];
                    return itp;
                }
            }
            return null;
        }

        public override void RunSingleThread(TerminationManager termination)
        {
            // All jobs share slot 0, so the pool needs at least one thread slot even in
            // single-threaded mode.
            var itp = m_threadjobs[0];
            if (termination == null)
            {
                for (int i = 0; i < m_list.Length; i++)
                {
                    m_current = i;
                    itp.Job = m_list[i];
                    itp.Run();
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
                    itp.Job = m_list[i];
                    itp.Run();
                }
            }
            catch (Exception e)
            {
                termination.SetError(e);
            }
        }
        #endregion



        /// <summary>
        /// As in JobPool, the index keeps rising past the end while threads ask for more, so after
        /// a threaded run it can exceed TotalLoops - 1.
        /// </summary>
        public override int CurrentLoop { get { return m_current; } }

        public override int TotalLoops { get { return m_list.Length; } }
    }
}
