/*
 * Builds, for one period of one alternative in one thread, the ready-to-run action list of each
 * stage, indexed by stage Index, from an ActionStages. Initialize records the period's competence
 * on the current simulation period and then initializes each stage's actions.
 */
using System;
using System.Collections;
using System.Linq;
using System.Collections.Generic;


namespace Evdavik.Sim
{
    public class ThreadAlternativePeriod 
    {
        readonly ActionStagePeriod[] stages;
        readonly Competence m_Competence;
        public static bool bActionDebug { get; set; }
        public static Profiler profiler;

        public ActionStagePeriod this[IDType<Stage> stage] => stages[stage.Index];

        public ThreadAlternativePeriod(int period, int alternative, int thread, ActionStages stages)
        {
			m_Competence = new Competence(period,alternative, thread);
            // The competence must pass SCompetence.FullSpecific, or construction throws.
            if (!SCompetence.FullSpecific(m_Competence))
                throw new System.ArgumentException();

            // Slots for stages that the manager does not list stay null; the indexer can return
            // such a null, while Stages skips it.
            this.stages = new ActionStagePeriod [IDType<Stage>.IDCount ];

            foreach (IDType<Stage> s in stages.Stages)
            {
                IEnumerable<IAction> collection = stages.Actions(s);
                // bActionDebug is read when the period is built, and ToArray materializes the
                // wrapped actions at once, so changing the flag later leaves existing periods
                // unchanged.
                if (bActionDebug)
                    collection = collection.Select(x => new DebugActionWrap(x, period, alternative, thread, s));
                this.stages[s.Index] = new ActionStagePeriod(s, m_Competence, collection.ToArray());
            }
        }

        public Competence Competence => m_Competence;
        public IEnumerable<ActionStagePeriod> Stages => stages.Where(x => x != null);


        public void Initialize(ActionParameter param)
        {
            var p = param.SimTemplate.AccessorOf<Competence>("_Competence_");
            if (p != null && param.simperiod != null)
                p[param.simperiod] = m_Competence;
            foreach (var stage in Stages)
                stage.Initialize(param);
        }
    }
}
