using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;

namespace norlebex.Risiken
{
    /// <summary>
    /// Single-thread simulation of a frame with the user's fixed random numbers (Voting, via
    /// DestinyVoted) for the dispenser form: runs loops until the stop condition holds in the
    /// chosen year and alternative (or one loop without condition) and keeps that loop's years.
    /// </summary>
    public class ConstantSimulation
    {
        public const int MaxLoops = 1000;
        readonly SimBase2 m_sim;
        readonly Voting m_voting;

        public ConstantSimulation(SimulationFrame frame, IDocument doc, Voting voting)
        {
            m_voting = voting ?? new Voting();
            var settings = new Evdavik.Framework.Simulation.SimSettings(MaxLoops, 1, Evdavik.DropZone.SimOptions.none,
                new Evdavik.DropZone.RequestedNiveaus(Evdavik.Aggr.SimOptions.CurrentInstance.Niveaus));
            m_sim = frame.CreateSimulator(doc, settings);
            m_sim.CreateDestinyRequested += args => args.Destiny = new DestinyVoted(m_voting, args.composer);
            m_sim.Start();
        }

        /// <summary>The random sources of the simulation.</summary>
        public IEnumerable<Dispenser> Dispenser() => m_sim.Destiny.GetDispenser();

        public int MaxYears => m_sim.MaxPeriods;

        public CCondition condition { get; set; }
        public int ConditionYear { get; set; }
        public int ConditionAlternative { get; set; }

        /// <summary>Set when the run has ended.</summary>
        public ManualResetEvent Finished { get; } = new ManualResetEvent(false);
        public Exception Error { get; private set; }

        /// <summary>The simulated years of the chosen alternative in the last loop run.</summary>
        public PropertyProvider[] LastSimulationBuffer { get; private set; }
        /// <summary>Per year: the run was aborted there.</summary>
        public bool[] Abortions { get; private set; }

        private sealed class Always : CCondition
        {
            public override bool Check(PropertyProvider p) => true;
        }

        public void Start()
        {
            Finished.Reset();
            new Thread(Run) { IsBackground = true, Name = "ConstantSimulation" }.Start();
        }

        void Run()
        {
            try
            {
                var loop = m_sim.ThreadLoops.First();
                m_sim.Iterator = new ConditionalLoopCounter(condition == null ? 1 : MaxLoops)
                {
                    Loop = loop,
                    Condition = condition ?? new Always(),
                    ConditionYear = ConditionYear,
                    ConditionAlternative = ConditionAlternative
                };
                m_sim.run();
                var alt = loop[ConditionAlternative];
                LastSimulationBuffer = alt.simperiods.ToArray();
                Abortions = Enumerable.Range(0, LastSimulationBuffer.Length).Select(y => alt.Abort.StageOfPeriod(y) == StageID.aborted).ToArray();
            }
            catch (Exception ex)
            {
                Error = ex;
                LastSimulationBuffer = LastSimulationBuffer ?? new PropertyProvider[0];
                Abortions = Abortions ?? new bool[0];
            }
            finally
            {
                Finished.Set();
            }
        }
    }
}
