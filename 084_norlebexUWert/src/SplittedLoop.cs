/*
 * Runs a simulation loop that, at one chosen split year, first performs a nested simulation to
 * measure the risk of a position, then stores that risk as a result value before the normal period
 * pass. For each alternative, the inner runs execute that year's regular actions up to the last
 * normalizer and collect the position's value in a per-alternative target. The target's result
 * then feeds a risk measure at the given level. The constructor precomputes action counts, and
 * Initialize looks up result slots and the position accessor, which Simulate needs.
 */
using System;
using System.Linq;
using Evdavik.Sim;
// using Evdavik.Sim.AdHoc;
using Evdavik.Destiny;
using Evdavik.Fluctuation;
using Evdavik.DropZone;
using Evdavik.Filters;
using Evdavik.Aggr;
using System.Diagnostics;
using Evdavik.Properties;
using Evdavik.Algebra;

namespace norlebex.UWert
{
    public class SplittedLoop : DebugThreadLoop
    {
        readonly int m_SplitYear;
        readonly int[] m_actionlengths;
        readonly int innerloops;
        readonly BaseItem[] m_target;
        readonly IPosition m_position;
        readonly ResultParam m_rp;
        readonly Findings m_sim;
        readonly Risikomass risikomass;
        readonly double niveau;

        /// <summary>
        /// Holds the RMSplitted result slot for each alternative, filled in Initialize; a slot is
        /// negative when the result is not found.
        /// </summary>
        int[] m_index;
        IPropertyAccessor<double> i_position;

        public SplittedLoop(int thread, ActionParameter param, Evdavik.Sim.ThreadTemplate template, int SplitYear, int loops, int MaxAlternativen, IPosition position, double Niveau, Evdavik.Aggr.IResultFrame frame, RisikomassTyp rm, Evdavik.Sim.SimPrepareTemplate preparetemplate, Evdavik.Sim.DebugSnapshot dfJA)
            : base(thread, param, template, dfJA)
        {
            m_SplitYear = SplitYear;
            m_position = position;
            risikomass = Risikomass.CreateRisikomass(rm);
            niveau = Niveau;
            this.innerloops = loops;

            // Creates one value target per possible alternative. Each target collects innerloops
            // values, using the configured level and the frame's reverse quantile level for the
            // position.
            m_target = new BaseItem[MaxAlternativen];
            for (int i = 0; i < MaxAlternativen; i++)
                m_target[i] = Risikomass.CreateValueTarget(new Evdavik.Sim.ResultName(Positionen.RMSplitted, 0, i), rm, innerloops, Niveau, frame.ReverseQuantilNiveau(preparetemplate, m_position));

            // For each alternative, the inner run executes the split year's regular actions only
            // up to and including the last NormalizerAction. An alternative without one (042's group
            // alternative only sums the others) or that has ended before the split year gets -1 and
            // is left out of the inner run.
            m_actionlengths = new int[alt.Length];
            for (int alti = 0; alti < alt.Length; alti++)
            {
                Evdavik.Sim.IAction[] actions = SplitYear < alt[alti].periods.Length ? alt[alti].periods[SplitYear][Evdavik.Sim.StageID.regular].Actions : new Evdavik.Sim.IAction[0];
                Evdavik.Sim.IAction lastnormalizeraction = actions.LastOrDefault(x => x is Evdavik.Aggr.NormalizerAction);
                // For example, actions [A, N, B, N, C], where N is a normalizer, give 3, so the
                // inner run executes A through the second N.
                m_actionlengths[alti] = Array.IndexOf(actions, lastnormalizeraction);
            }

            // m_sim receives the inner results through m_rp and is cleared at each split year.
            m_sim = new Findings();
            m_rp = new ResultParam(-1, m_sim, innerloops, new Problems());
        }

        public override void Initialize(Evdavik.Sim.ActionParameter ini)
        {
            base.Initialize(ini);
            m_index = new int[alt.Length];
            for (int i = 0; i < m_index.Length; i++)
            {
                // Every alternative with a normalizer must have its RMSplitted result slot registered, otherwise
                // initialization fails here rather than dropping to an invalid index later.
                m_index[i] = ini.DropZone.FindResult(new Evdavik.Sim.ResultName(Positionen.RMSplitted, 0, i));
                if (m_index[i] < 0 && m_actionlengths[i] >= 0) throw new IndexOutOfRangeException("cannot find Result RMSplitted");
            }

            // This accessor gives the position's value per simulated period and is read after each
            // inner run.
            i_position = ini.SimTemplate.SafeAccessorOf<double>(m_position);

        }
        public override void Simulate()
        {
            for (int period = 0; period < m_MaxPeriods; period++)
            {
                param.SetPeriod(period);

                // The nested runs happen only at the split year, and only when the parameters are
                // in the regular stage.
                if (period == m_SplitYear && param.Stage == Evdavik.Sim.StageID.regular)
                {
                    // Targets are cleared for every alternative still running in this period, so
                    // values from earlier passes do not mix in.
                    for (int i = 0; i < alt.Length; i++)
                        if (period < alt[i].periods.Length)
                            m_target[i].Reset();

                    m_sim.Clear();

                    for (int i = 0; i < innerloops; i++)
                    {
                        // Each inner run starts from PeriodInit and replays actions 0..n of the
                        // split year on the same parameter object, then pushes the position value
                        // for the current simulated period.
                        PeriodInit();
                        for (int alti = 0; alti < alt.Length; alti++)
                        {
                            if (period < alt[alti].periods.Length && m_actionlengths[alti] >= 0)
                            {
                                param.SetAlternative(alti, alt[alti]);


                                int n = m_actionlengths[alti];
                                Evdavik.Sim.IAction[] actions = alt[alti].periods[period][Evdavik.Sim.StageID.regular].Actions;
                                for (int ai = 0; ai <= n; ai++)
                                    actions[ai].Action(param);

                                m_target[alti].PushRegular(i_position[param.simperiod]);
                            }
                        }
                    }

                    for (int alti = 0; alti < alt.Length; alti++)
                    {
                        if (period < alt[alti].periods.Length && m_actionlengths[alti] >= 0)
                        {
                            // After all inner runs, the target writes its result into m_sim. The
                            // risk measure takes the RMSplitted distribution from there at the
                            // chosen level, and the resulting number is dropped as this
                            // alternative's regular RMSplitted value.
                            m_target[alti].ProduceResult(m_rp);

                            double risiko = risikomass.Risikomenge(m_sim.Result[Positionen.RMSplitted, 0, alti], niveau);
                            param.DropVector.DropRegular(m_index[alti], risiko);

                            // The debug dump happens only on thread 0, while debugging, when a
                            // debug table exists.
                            if (Evdavik.Sim.Debugger.IsDebugging && competence.Thread == 0 && param.debugtable != null)
                            {
                                dfJA.DumpSingleValueSingleLine(param.debugtable.IndexOf(Positionen.RMSplitted), risiko, period, alti, param.debugtable);
                            }
                        }
                    }
                }

                // The normal period pass follows, also in the split year, starting again from
                // PeriodInit after the inner runs; alternatives whose periods have ended are
                // skipped.
                PeriodInit();
                for (int alti = 0; alti < alt.Length; alti++)
                {
                    if (period < alt[alti].periods.Length)
                    {
                        param.SetAlternative(alti, alt[alti]);
                        SimulatePeriod();
                    }
                }
                PeriodFinish();
            }
        }

    }
}
