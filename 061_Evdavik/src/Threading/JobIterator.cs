namespace Evdavik.Threading
{
    public abstract class JobIterator
    {
        #region IJobProooder Members

        /// <summary>
        /// Gets the next job for the calling thread.
        /// </summary>
        public abstract IJob GetNextLoop(SystemThread caller);

        /// <summary>
        /// Runs every job of the episode on the calling thread. A null termination manager means no
        /// abort checks are made.
        /// </summary>
        public abstract void RunSingleThread(TerminationManager termination);

        /// <summary>
        /// Returns number of executed Jobs, whether its done in a single thread mode or threaded mode
        /// </summary>
        public abstract int CurrentLoop { get; }
        /// <summary>
        /// Number of jobs in the episode. Together with CurrentLoop it gives progress, for example
        /// CurrentLoop 49 of TotalLoops 100.
        /// </summary>
        public abstract int TotalLoops { get; }
        #endregion

        /// <summary>
        /// called once, at start of episode (calls in all threaded modes)
        /// </summary>
        public virtual void StartIteration() { }
        /// <summary>
        /// called once, at end of episode (calls in all threaded modes)
        /// </summary>
        public virtual void EndIteration(bool bCancelled) { }

        /// <summary>
        /// called per thread
        /// </summary>
        public virtual void StartThread(int threadnr) { }

        /// <summary>
        /// called per thread
        /// </summary>
        public virtual void EndThread(int threadnr) { }

        /// <summary>
        /// Lock shared by all threads that pull jobs from this iterator. Subclasses guard their job
        /// cursor with it.
        /// </summary>
        public object SyncRoot { get; } = new object();
    }
}
