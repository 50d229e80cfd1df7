/*
 * Runs worker objects on the thread pool, with each worker's ManualResetEvent marking it as free
 * or done. Run hands out a series of iteration indexes to whichever worker signals first, and
 * RunOnce starts every worker a single time. Both return only after all events are set again. A
 * worker's Work must set its DoneEvent when it ends, as the base Work does; otherwise the waits
 * never return.
 */
using System;
using System.Threading;


namespace Evdavik.Matrix
{
	public static class BackgroundHandler
	{
		public static void Run(IterationWorker[] bw, int Iterations) {
			ManualResetEvent[] doneEvents = new ManualResetEvent[bw.Length];
			int rb;
			for (int i = 0; i < bw.Length; i++) {
				doneEvents[i] = bw[i].DoneEvent;
			}
			for (int _I = 0; _I < Iterations; _I++) {
				// Events start set, so the first passes hand out indexes without waiting; later
				// passes block until some worker's Work sets its event again.
				rb = WaitHandle.WaitAny(doneEvents);
				bw[rb].Index = _I;
				// The event is reset before queuing so the final WaitAll cannot see this worker as
				// done before its new Work has run.
				bw[rb].DoneEvent.Reset();
				ThreadPool.QueueUserWorkItem(new WaitCallback(bw[rb].Work));
			}
			WaitHandle.WaitAll(doneEvents);
		}

		public static void RunOnce(BackgroundWorker[] bw) {
			ManualResetEvent[] doneEvents = new ManualResetEvent[bw.Length];
			for (int i = 0; i < bw.Length; i++) {
				doneEvents[i] = bw[i].DoneEvent;
				bw[i].DoneEvent.Reset();
				ThreadPool.QueueUserWorkItem(new WaitCallback(bw[i].Work));
			}
			WaitHandle.WaitAll(doneEvents);
		}
	}

	public abstract class BackgroundWorker {
		public ManualResetEvent DoneEvent;
		public BackgroundWorker() {
			this.DoneEvent =  new ManualResetEvent(true);
		}

		public virtual void Work(Object state) {
			DoneEvent.Set();
		}
	}

	public abstract class IterationWorker : BackgroundWorker {

		protected int m_index;
		public IterationWorker() {
			m_index = -1;
		}

		public int Index {
			get { return m_index; }
			set { m_index = value; }
		}
	}
}
