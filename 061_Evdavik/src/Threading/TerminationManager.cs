/*
 * Holds the shared outcome of a run. An error or a user abort sets IsAbortRequested, records the
 * kind of termination, cancels the CancellationTokenSource and sets Quit so waiting workers wake
 * up. FinishWithSuccess marks success only when nothing has aborted. After success, an error
 * throws and a user abort is ignored.
 */
using System;
using System.Threading;

namespace Evdavik.Threading
{
    public class TerminationManager
    {
        public bool IsAbortRequested { get; private set; }
        public TerminationFlag Termination { get; private set; }
        public Exception Exception { get; private set; }

        internal void SetError(Exception ex)
        {
            // An error reported after success throws InvalidOperationException instead of
            // replacing the outcome.
            if (Termination == TerminationFlag.Success)
                throw new InvalidOperationException("Error after Success");

            this.Exception = ex;
            this.Termination = TerminationFlag.Errorabort;
            this.IsAbortRequested = true;
            Cancellation.Cancel();
            Quit.Set();
        }

        public void RequestUserAbort()
        {
            if (Termination == TerminationFlag.Success)
                return;

            this.Termination = TerminationFlag.Userabort;
            this.IsAbortRequested = true;
            Cancellation.Cancel();
            Quit.Set();
        }

        /// <summary>
        /// Call once if all jobs are finished
        /// </summary>
        internal void FinishWithSuccess()
        {
            // Throws when an abort was requested or a termination flag is already set, which
            // includes a second call to this method.
            if (IsAbortRequested || Termination != TerminationFlag.None)
                throw new InvalidOperationException();
            Termination = TerminationFlag.Success;
        }


        internal CancellationTokenSource Cancellation { get; } = new CancellationTokenSource();

        internal ManualResetEvent Quit { get; } = new ManualResetEvent(false);
    }
}
