/*
 * Base for simulation effects: each subclass builds its actions per stage through
 * CreateStagedAction, and can claim positions and dump itself. Every effect is set up through a
 * shared Initializer. The Initializer carries run-wide data (problems, destiny, the multiplier and
 * adder preparation lists, limits, the stage manager and the context) plus a cursor made of the
 * current alternative and period. Setting Alternative resets the period and clears the per-period
 * result and condition initializers; setting period then selects them from that alternative.
 */
using Evdavik.DropZone;
using Evdavik.Properties;
using System;
using System.CodeDom.Compiler;
using Evdavik.Compiler;
using Evdavik.Destiny;
using System.Collections.Generic;
using System.Diagnostics;

namespace Evdavik.Sim
{
    public abstract class Effect : IDumpable, IActionProvider, IExecutive
    {
        /// <summary>
        /// Every effect starts with a fresh Competence from the constructor; subclasses can replace
        /// it, and the Competence property exposes this field.
        /// </summary>
        protected ICompetence competence;
        protected Effect()
        {
            // The default name is the full type name, so a LockEffect is called
            // Evdavik.Sim.LockEffect; Description and Dump fall back to it.
            Name = GetType().FullName;
            competence = new Competence();
        }

        [DebuggerDisplay("Initializer P:{period} A:{alt}")]
        public class Initializer
        {
            int m_period;
            Alternative m_Alternative;
            public IniAction action;
            public readonly DestinyComposer destiny;
            public readonly PrepareMultiplierList MultiplierList;
            public readonly PrepareAdderList AdderList;
            public readonly Problems problems;
            public readonly int MaxPeriods;
            public readonly int MaxAlternativen;
            public readonly int Loops;
            public readonly ActionStageManager StageManager;
            public readonly SimulationContext SimContext;
            /// <summary>
            /// Switching alternative sets period to -1 first, which skips the period checks. The
            /// previous period's results and conditions are then cleared to null, and History
            /// follows the new alternative (null when the alternative is null).
            /// </summary>
            public Alternative Alternative { get { return m_Alternative; } set { m_Alternative = value; period = -1; results = null; conditions = null; History = value?.History; } }

            public int period
            {
                get { return m_period; }
                set
                {
                    // A period of 0 or more needs an alternative and must be below its Periods.
                    // With Periods = 3, values 0 to 2 select that period's ResultInitializer and
                    // ConditionInitializer, and 3 throws. Negative values pass without checks and
                    // leave results and conditions as they were.
                    if (value >= 0 && m_Alternative == null)
                        throw new InvalidOperationException();

                    if (value >= 0 && value >= m_Alternative.Periods)
                        throw new InvalidOperationException();

                    m_period = value;
                    if (m_period >= 0)
                    {
                        results = m_Alternative[m_period].ResultInitializer;
                        conditions = m_Alternative[m_period].ConditionInitializer;
                    }
                }
            }

            public int alt
            {
                // Reads nr of the current alternative, so an alternative must be set before this
                // is used.
                get { return m_Alternative.nr; }
            }
            public DropZone.DropZone DropZone { get; set; }
            public IReadonlyTemplate SimTemplate { get; private set; }
            public PrepareHistoryList History { get; private set; }
            public ConditionInitializer conditions { get; private set; }
            public ResultInitializer results { get; private set; }
            public List<Evdavik.Compiler.ICodeGenerator> CodeGenerators { get; private set; }

            public Initializer(ProviderTemplate SimTemplate, DestinyComposer destiny, Problems problems, int periods, int alternativen, int loops, SimulationContext context)
            {
                // Runs before any other field is set; -1 passes the setter without its checks,
                // since no alternative exists yet.
                period = -1;
                this.problems = problems;
                this.destiny = destiny;
                this.SimTemplate = SimTemplate;
                CodeGenerators = new List<Evdavik.Compiler.ICodeGenerator>();
                MultiplierList = new PrepareMultiplierList(SimTemplate);
                AdderList = new PrepareAdderList(SimTemplate);

                MaxPeriods = periods;
                MaxAlternativen = alternativen;
                Loops = loops;
                StageManager = new ActionStageManager();
                SimContext = context;
            }

            /// <summary>
            /// Only the template reference and the code generator list change. MultiplierList and
            /// AdderList keep the template they were built from, and CodeGenerators becomes null.
            /// </summary>
            public void ChangeTemplate(ProviderTemplate SimTemplate)
            {
                this.SimTemplate = SimTemplate;
                CodeGenerators = null;
            }

            public Int<Multiplier> RegisterMultiplier(string name)
            {
                // The name is wrapped as a double-typed generic position. Registering a name that
                // already exists, in any letter case, returns its earlier index instead of
                // building a new multiplier.
                return MultiplierList.Register(GenericPosition.Create<double>(name));
            }

            public Int<Multiplier> RegisterMultiplier(IPosition position)
            {
                return MultiplierList.Register(position);
            }
        }

        public string Name { get; set; }


        public ICompetence Competence { get { return competence; } }

        public ushort Rank { get; set; } = 200;
        public abstract IAction CreateStagedAction(ActionCreateParam param);

        public virtual void Claim(EffectedPositions ep)
        {
        }

        public virtual string Description { get { return Name; } }

        public virtual void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine(Description);
        }

        public virtual void Initialize(Initializer ini)
        {
        }

        /// <summary>
        /// The members after PerAlternative are aliases of the earlier values: LinkStart, Register
        /// and random all equal Unique, for instance, so they compare equal to each other.
        /// </summary>
        [Flags]
        public enum IniAction
        {
            Unique = 0,
            Unique2 = 1,
            PerAlternativeInitial = 2,
            PerAlternativeBeforeCompile = 3,
            PerAlternative = 4,
            // the phases SimBase1 runs: once (start, end), per alternative before the compile,
            // per alternative with the drop zone; and the names effects test for in each phase
            LinkStart = Unique, first = Unique, GetCapabilities = Unique, Register = Unique, Register1 = Unique,
            random = Unique, collect = Unique, Permutation = Unique, SystemPlaces = Unique, MakeAdder = Unique,
            LinkEnd = Unique2, second = Unique2, Destiny = Unique2, StaticPlaces = Unique2,
            add = Unique2, unknown = Unique2,
            // DefaultParam reads an alternative's periods (059 EffectFremdwaehrung: alternative 0, period 0)
            LinkLate = PerAlternativeBeforeCompile, DefaultParam = PerAlternativeBeforeCompile, Claim = PerAlternativeBeforeCompile, CalculateName = PerAlternativeBeforeCompile,
            SetVariableValue = PerAlternativeBeforeCompile, LastAlternative = PerAlternativeBeforeCompile,
            PostInit = PerAlternative, Final = PerAlternative, Staged = PerAlternative, output = PerAlternative,
            Conditions = PerAlternative, AllInitialized = PerAlternative,
            // a clean-up pass after the run (077 SaniSchwankungen refuses it); SimBase1 runs none
            CleanUp = 5,
        };
    }
}
