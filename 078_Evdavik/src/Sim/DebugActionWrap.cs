/*
 * Wraps another action to measure it: each call is forwarded, timed and counted, while Competence
 * and Initialize pass straight through. The period, alternative, thread and stage it was built for
 * are stored for display in the debugger.
 */
using System;
using System.Diagnostics;

namespace Evdavik.Sim
{
    [DebuggerDisplay("DebugActionWrap {MyAction} {period}-{alternative}-{thread}-{stage}")]
    public class DebugActionWrap : IAction
    {
        public int calls = 0;
        public readonly IAction MyAction;
        public readonly string myclass;
        public readonly int period;
        public readonly int alternative;
        public readonly int thread;
        public readonly IDType<Stage> stage;

        public  Stopwatch watch;
        
        public DebugActionWrap(IAction action, int period, int alternative, int thread, IDType<Stage> stage)
        {
            MyAction = action;
            myclass = action.GetType().FullName;
            this.period = period;
            this.alternative = alternative;
            this.thread = thread;
            this.stage = stage;
            watch = new Stopwatch();
        }

        public ICompetence Competence => MyAction.Competence;

        public void Action(ActionParameter param)
        {
            // Stopwatch.Start resumes without clearing, so watch.Elapsed totals all calls, and
            // calls counts only those that returned.
            watch.Start();
            MyAction.Action(param);
            watch.Stop();
            ++calls;
        }

        public void Initialize(ActionParameter param)
        {
            MyAction.Initialize(param);
        }
    }
}
