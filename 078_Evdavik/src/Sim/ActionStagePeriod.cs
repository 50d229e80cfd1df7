/*
 * Holds the actions that one stage runs for a single competence and runs them. Initialize and
 * Action both walk the array in its stored order, so the order in which actions were added is the
 * order in which they execute.
 */
using System;
using System.Diagnostics;

namespace Evdavik.Sim
{
    public class ActionStagePeriod
    {
        public readonly IAction[] Actions;
        public readonly IDType<Stage> Stage;
        public readonly Competence Competence;
        
        public ActionStagePeriod(IDType<Stage> stage,Competence competence,IAction[] actions)
        {
            Actions = actions;
            Stage = stage;
            Competence = competence;
            // These assertions run only in debug builds and check that every action's competence
            // equals the given one.
            foreach (var a in Actions)
                Debug.Assert(a.Competence as Competence == competence);
        }

        /// <summary>
        /// Repeats the constructor's debug-only check against a competence passed in by the caller.
        /// </summary>
        public void Validate (Competence competence)
		{
            foreach (var a in Actions)
                Debug.Assert(a.Competence as Competence == competence);
        }

        public void Initialize(ActionParameter param)
        {
			foreach (IAction a in Actions)
                a.Initialize(param);
        }
        public virtual void Action(ActionParameter param)
        {
            for (int i = 0; i < Actions.Length; i++)
                Actions[i].Action(param);
        }
    }
}
