/*
 * Runs on its own thread, started by MasterThread. Run waits for either an episode start or the
 * termination Quit event. For each started episode it pulls jobs from the current JobIterator
 * until none is left or an abort is requested, then sets EpisodeFinished. The master calls
 * StartEpisode to hand over the iterator and wake the worker. Exceptions are passed to the shared
 * TerminationManager, and the finished handle is set when the worker leaves.
 */
using System;
using System.Diagnostics;
using System.Threading;


namespace Evdavik.Threading
{
    [DebuggerDisplay("SystemThread Nr {ThreadNr}")]
    public class SystemThread
    {
        JobIterator m_Proceeder;
        /// <summary>
        /// This is an auto-reset event, so each StartEpisode releases exactly one wait.
        /// </summary>
        AutoResetEvent m_episodeStarted;
        readonly ManualResetEvent m_episodeFinished;
        /// <summary>
        /// The start event is at index 0 and Quit at index 1. When both are set, WaitAny returns 0,
        /// which is why the loop also checks for abort.
        /// </summary>
        WaitHandle[] m_startorbreak;

        public WaitHandle EpisodeFinished
        {
            get { return m_episodeFinished; }
        }

        public TerminationManager Termination { get; }


        public int ThreadNr { get; }

        public SystemThread(int threadnr, TerminationManager termination)
        {
            m_episodeStarted = new AutoResetEvent(false);
            ThreadNr = threadnr;
            this.Termination = termination;
            m_episodeFinished = new ManualResetEvent(false);
            m_startorbreak = new WaitHandle[] { m_episodeStarted, termination.Quit };
        }
        public void StartEpisode(JobIterator iterator)
        {
            this.m_Proceeder = iterator ?? throw new ArgumentNullException();
            // Resetting before setting the start event keeps the master's WaitAll from counting
            // the previous episode's finish signal.
            m_episodeFinished.Reset();
            // After an abort the worker may have left Run already; its handle must stay set.
            if (Termination.IsAbortRequested)
                m_episodeFinished.Set();
            m_episodeStarted.Set();
        }

        bool m_runned;
        public void Run()
        {
            if (m_runned)
                throw new InvalidOperationException("SystemThread.Run can only be used once. (As ThreadProc of a SystemThread)");
            m_runned = true;
            try
            {
                int i = 0;
                while (WaitHandle.WaitAny(m_startorbreak) == 0)
                {
                    // break, not return: the finished handle below is set on leaving, else the master that
                    // has just started this episode waits for it forever (an error in another slave)
                    if (Termination.IsAbortRequested)
                        break;
                    RunEpisode();
                    m_episodeFinished.Set();
                    i++;
                }
            }
            catch (Exception e)
            {
                Termination.SetError(e);
            }
            m_episodeFinished.Set();
        }

        void RunEpisode()
        {
            if (m_Proceeder == null)
                throw new ArgumentNullException();

            try
            {
                // StartThread and EndThread enclose the job loop with try/finally, so EndThread
                // still runs after an exception or an abort.
                m_Proceeder.StartThread(ThreadNr);

                while (!Termination.IsAbortRequested)
                {
                    var mb = m_Proceeder.GetNextLoop(this);
                    if (mb == null)
                        return;
                    mb.Run();
                }
            }
            finally
            {
                m_Proceeder.EndThread(ThreadNr);
            }
        }


    }
}
