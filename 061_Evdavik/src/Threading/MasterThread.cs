using System;
using System.Threading;


namespace Evdavik.Threading
{
    /// <summary>
    /// Runs the episodes one after the other. Each episode is spread over the worker threads, or
    /// run inline when threadcount is 1.
    /// </summary>
    public class MasterThread
    {
        TerminationManager termination;

        readonly JobIterator[] m_episodes;
        readonly int m_threadcount;
        ManualResetEvent m_finished;

        /// <summary>
        /// Contains information when finished
        /// </summary>
        public TerminationManager Termination { get { return termination; } }
        /// <summary>
        /// If alloted, will be triggered at end of the run, must be set before simulation runs
        /// </summary>
        public EpisodeMeasurement Measurement { get; set; }

        /// <summary>
        /// Marks that the run is finished
        /// </summary>
        public ManualResetEvent Finished { get { return m_finished; } }

        #region ctor
        /// <summary>
        /// Starts a compound of episoded to execute. All Episodes will be runned in parallel one after the other
        /// </summary>
        /// <param name="threadcount">Number of Threads, if only one thread is specified, the episodes are not used in a seperate Thread.</param>
        public MasterThread(int threadcount, params JobIterator[] episodes) :
            this(threadcount, new TerminationManager(), episodes)
        {
        }

        /// <summary>
        /// Sets thread name for debug Use.This will be forwarded to Thread.Name
        /// </summary>
        public string SlaveThreadName { get; set; } = "Slave";

        /// <summary>
        /// Starts a compound of episoded to execute. All Episodes will be runned in parallel one after the other
        /// </summary>
        /// <param name="threadcount">Number of Threads, if only one thread is specified, the episodes are not used in a seperate Thread.</param>
        /// <param name="terminator">Specify this, if you want use your own termination manager in case you run more than one Master</param>
        public MasterThread(int threadcount, TerminationManager terminator, params JobIterator[] episodes)
        {
            m_episodes = episodes;
            m_threadcount = threadcount;
            termination = terminator;
            // -1 means not started and int.MaxValue means all episodes done. GetStatus reports no
            // loop counts for either value.
            m_episode = -1;
            m_finished = new ManualResetEvent(false);
        }

        #endregion //ctor


        int m_episode;
        #region Run

        /// <summary>
        /// Run all episodes in parallel or equential mode.
        /// </summary>
        public void Run()
        {
            try
            {
                if (m_threadcount < 1)
                    throw new ArgumentException("threadcount < 1");

                if (m_threadcount == 1)
                    RunSingleThread();
                else
                {
                    RunThreaded(m_threadcount);
                }

                // Success is recorded only when no abort or error was requested during the run.
                if (!termination.IsAbortRequested)
                    termination.FinishWithSuccess();

            }
            finally
            {
                // Finished is set even when Run throws, so callers waiting on it are always
                // released.
                m_finished.Set();
            }
        }
        private void RunSingleThread()
        {
            for (int i = 0; i < m_episodes.Length; i++)
            {
                m_episode = i;
                m_episodes[i].RunSingleThread(termination);

                if (termination.IsAbortRequested)
                {
                    // The measurement is triggered once on abort as well, so a trigger count still
                    // marks the end of the run.
                    if (Measurement != null)
                        Measurement.TriggerNow();
                    return;
                }
            }
            if (Measurement != null)
                Measurement.TriggerNow();

            // Set only after a full run. After an abort the last episode index stays visible in
            // the status.
            m_episode = int.MaxValue;
        }


        #region RunThreaded
        void RunThreaded(int threadcount)
        {
            var slave = new SystemThread[threadcount];
            var threadWaitHandles = new WaitHandle[threadcount];
            var thr = new Thread[threadcount];

            try
            {
                string startTime = DateTime.Now.ToShortTimeString();
                for (int i = 0; i < threadcount; i++)
                {
                    slave[i] = new SystemThread(i, termination);
                    // Background threads do not keep the process alive if the master stops
                    // waiting.
                    thr[i] = new Thread(slave[i].Run) { IsBackground = true, Name = string.Format("{0} {1} started at {2}", SlaveThreadName, i, startTime) };
                    thr[i].Start();
                    // Every slave's finished handle is collected so that the episode barrier below
                    // can wait on all of them.
                    threadWaitHandles[i] = slave[i].EpisodeFinished;
                }

                for (int i = 0; i < m_episodes.Length; i++)
                {
                    m_episode = i;
                    var ep = m_episodes[i];

                    // StartIteration must happen before any slave receives the episode, because
                    // slaves begin pulling jobs right away.
                    ep.StartIteration();
                    for (int t = 0; t < threadcount; t++)
                        slave[t].StartEpisode(ep);

                    // Barrier. The next episode starts only after every thread has drained this
                    // one.
                    WaitHandle.WaitAll(threadWaitHandles);
                    ep.EndIteration(termination.IsAbortRequested);
                    if (termination.IsAbortRequested)
                    {
                        if (Measurement != null)
                            Measurement.TriggerNow();
                        break;
                    }
                }
                if (Measurement != null)
                    Measurement.TriggerNow();

                m_episode = int.MaxValue;
            }
            finally
            {
                // Quit wakes the slaves from their wait so their thread procedures end. Without it
                // the threads would block forever.
                termination.Quit.Set();
            }
        }

        #endregion RunThreaded

        #endregion Run

        #region GetStatus members
        /// <summary>
        /// Gets the status of the currently executed episode
        /// </summary>
        public SimStatus GetStatus()
        {
            SimStatus s = default(SimStatus);
            // Read once: the running thread sets int.MaxValue at the end of the run.
            int episode = m_episode;
            s.Episode = episode;

            // The index is only valid while an episode is running. Values from different threads
            // can be read in between, so the counts are a snapshot.
            if (episode >= 0 && episode < int.MaxValue)
            {
                s.CurrentLoopInEpisode = m_episodes[episode].CurrentLoop;
                s.TotalLoopsInEpisode = m_episodes[episode].TotalLoops;
            }
            else
            {
                s.CurrentLoopInEpisode = 0;
                s.TotalLoopsInEpisode = 0;
            }

            s.Canceled = termination.IsAbortRequested;

            return s;
        }
        #endregion
    }
}
