/*
 * Builds and runs one thread's simulation across all its alternatives and periods. The constructor
 * takes each alternative from the template's creator, caches its periods and assembles each
 * period's stage actions in a fixed order: reset and restore actions first, then scoped
 * initialization actions, then the creator's providers. RunLoop performs one loop: LoopInit resets
 * stage state and starts the destiny loop, Simulate steps through the periods with the
 * alternatives inside each period, and LoopFinish ends the destiny loop and drops the vector.
 * Reports from the stage controllers show when all alternatives have aborted.
 */
using System.Collections;
using System.Collections.Generic;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.Threading;

namespace Evdavik.Sim
{
    public class ThreadLoop : ILoop, IReadOnlyCollection<ThreadAlternative>

    {
        protected readonly ActionParameter m_param;
        protected readonly ThreadAlternative[] alt;
        protected readonly int m_MaxPeriods;
        protected int m_NumDeadAlternatives = 0;
        protected bool m_AnyStageChanged;

        public Competence competence { get; }
		public ActionParameter param => m_param; 

        public ThreadLoop(int thread, ActionParameter param, ThreadTemplate template)
        {
			competence=new Competence () { thread = thread };

            m_param =param;
            m_param.TLoop = this;

            m_MaxPeriods = template.MaxPeriods;
            alt = new ThreadAlternative[template.creator.NumAlternatives()];
            ActionCreateParam cp = default(ActionCreateParam);
            cp.thread = thread;
            for (cp.alternative = 0; cp.alternative < alt.Length; cp.alternative++)
            {
                ThreadAlternative crAlt = template.creator.CreateAlternative(cp);
                // The stage-change callback is wired only when the manager lists more than the
                // regular stage.
                if (template.Manager.Stages.Count > 1)
                    crAlt.Abort.StageChanged = StageChanged;
                int nPer = template.creator.NumPeriods(cp.alternative);
                crAlt.periods = new ThreadAlternativePeriod[nPer];
                // Caches are taken once per alternative, before its periods are built; a period
                // restores from a cache only if one exists at its index.
                var cache = crAlt.SafeToCache();
                for (cp.period = 0; cp.period < nPer; cp.period++)
                {
                    ActionStages pr = new ActionStages(template.Manager );
                    int stno=0;
                    foreach (var stage in template.Manager.Stages)
                    {
                        stno++;
                        // Only the regular and bankrupt stages get these actions, added in this
                        // order: ml reset, al reset, cache restore, each only when there is
                        // something to reset or a cache for the period.
                        if (stage==StageID.regular || stage ==StageID.bankrupt )
                        {
                            if (m_param.ml.Length > 0)
                                pr.Add(stage, new MultiplierReset(thread));
                            if (m_param.al.Length > 0)
                                pr.Add(stage, new AdderReset(thread));
                            if (cp.period < cache.Length)
                                pr.Add(stage,new RestoreFromCache ( thread, cache[cp.period]));
                        }
                    }
 
                    // Loop initialization goes only into period 0 of alternative 0, alternative
                    // initialization into period 0 of each alternative, and period initialization
                    // into alternative 0 of each period; the creator's providers go into every
                    // period of every alternative.
                    if (cp.period == 0 && cp.alternative == 0)
                        foreach (IActionProvider ap in template.loopinitaction)
                            pr.CreateAction(cp, ap);
                    if (cp.period == 0)
                        foreach (IActionProvider ap in template.loopalternativeinitaction)
                            pr.CreateAction(cp, ap);
                    if (cp.alternative == 0)
                        foreach (IActionProvider ap in template.periodinitaction)
                            pr.CreateAction(cp, ap);
                    foreach (IActionProvider ap in template.creator.GetProvider(cp))
                    {
                        pr.CreateAction(cp, ap);
                    }
                    crAlt.periods[cp.period] = new ThreadAlternativePeriod(cp.period, cp.alternative, cp.thread, pr);
                }
                alt[cp.alternative] =crAlt;
            }
        }

        public ThreadAlternative this[int alternative] => alt[alternative];

        public int AlternativeCount => alt.Length;

        public virtual void Initialize(ActionParameter ini)
        {
            foreach (ThreadAlternative subalt in alt)
                subalt.Initialize(ini);
        }

        public void RunLoop(int loop)
        {
            m_param.Loop = loop;
            LoopInit();
            Simulate();
            LoopFinish();
        }

        void StageChanged(StageController controller, IDType<Stage> stage)
        {
            m_AnyStageChanged = true;
            // Every change into the aborted stage is counted, so the count tracks transitions
            // rather than distinct alternatives.
            if (stage == StageID.aborted)
                m_NumDeadAlternatives++;
        }

        /// <summary>
        /// True once the aborted count reaches the number of alternatives; PeriodInit then skips
        /// starting a destiny period.
        /// </summary>
        public bool IsDead=>m_NumDeadAlternatives>=alt.Length ;

        public int Count => ((IReadOnlyCollection<ThreadAlternative>)alt).Count;

        public virtual void LoopInit()
        {
            // reset all simperoid pointers, not done within simulation
            m_param.SetPeriod(0);

            // Controllers are reset only when some stage changed since the last reset, and the
            // reset also clears the dead count.
            if (m_AnyStageChanged)
            {
                for (int nAlter = 0; nAlter < alt.Length; nAlter++)
                    alt[nAlter].Abort.Reset(m_param);
                m_AnyStageChanged = false;
                m_NumDeadAlternatives = 0;
            }
            m_param.destiny.StartLoop((RandomParameter)m_param);
        }

        public virtual void PeriodInit()
        {
            if (!IsDead)
                m_param.destiny.StartPeriod((RandomParameter)m_param);

        }
        public virtual void PeriodFinish()
        {
        }

        public virtual void Simulate()
        {
            // Periods run up to MaxPeriods, and an alternative is skipped once the period number
            // passes its own period count; for example, with MaxPeriods 5, an alternative with 3
            // periods runs only in periods 0 to 2.
            for (int nPer = 0; nPer < m_MaxPeriods; nPer++)
            {
                m_param.SetPeriod(nPer);
                PeriodInit();
                for (int nAlter = 0; nAlter < alt.Length; nAlter++)
                {
                    if (nPer < alt[nAlter].periods.Length)
                    {
                        param.SetAlternative(nAlter, alt[nAlter]);
                        SimulatePeriod();
                    }
                }
                PeriodFinish();
            }
        }

        public virtual void LoopFinish()
        {
            m_param.destiny.EndLoop((RandomParameter)m_param);
            m_param.DropZone.Drop(m_param.DropVector);
        }

        public virtual void SimulatePeriod()
        {
            // Runs the actions of the stage currently set on the parameter, for the period and
            // alternative that Simulate just selected.
            m_param.threadperiod[m_param.Stage].Action(m_param);
        }

        #region IEnumerable<ThreadAlternative> member
        public System.Collections.Generic.IEnumerator<ThreadAlternative> GetEnumerator()
        {
            return ((IReadOnlyCollection<ThreadAlternative>)alt).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return alt.GetEnumerator();
        }
        #endregion

    }
}
