/*
 * Gathers, per stage, the actions built for one period of one alternative, in lists indexed by the
 * stage's Index. CreateAction asks a provider for one action per stage the manager lists and
 * flattens any ActionSequence into its members. Add appends a single action directly.
 * ThreadAlternativePeriod later reads the lists back through Actions.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.Sim
{
    public class ActionStages
    {
        readonly IReadonlyStageManager manager;
        readonly List<IAction> [] stages;
        public ActionStages(IReadonlyStageManager manager)
        {
            this.manager = manager;
            // The array is sized to IDType<Stage>.IDCount at construction, so every stage used
            // later must have an Index below that count.
            stages = new List<IAction>[IDType<Stage>.IDCount ];
            for (int i=0; i< stages.Length;i++)
                stages[i] = new List<IAction>();
        }

        public void CreateAction(ActionCreateParam cp, IActionProvider e)
        {
            foreach(var si in manager .Stages)
            {
                // cp is passed by value, so setting its stage for each provider call leaves the
                // caller's value unchanged.
                cp.stage = si;
                IAction a = e.CreateStagedAction(cp);
                // A null result means the provider has nothing for this stage, and the stage is
                // skipped; a sequence contributes its members one by one in order.
                if (a != null)
                {
                    if (a is ActionSequence acs)
                    {
                        foreach (IAction aii in acs.actions)
                            stages[si.Index].Add(aii);
                    }
                    else
                        stages[si.Index].Add(a);
                }
            }
        }

        public IEnumerable<IDType<Stage>> Stages => manager.Stages;

        public void Add(IDType<Stage> stage, IAction action)
        {
            stages[stage.Index].Add(action);
        }

        public IEnumerable<IAction> Actions(IDType<Stage> stage)
        {
            return (stages[stage.Index]);
        }
    }
}
