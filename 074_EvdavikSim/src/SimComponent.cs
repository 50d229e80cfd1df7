/*
 * Collects everything a simulator needs before construction, then freezes it. SimSetup gathers
 * alternatives, components, init providers, previous periods and a template. Every mutator goes
 * through CheckLocked, so once Lock runs, as the SimBase1 constructor does, further changes throw.
 * Components are keyed by name, and CreateComponents hands each of them the setup once.
 * SimPrepareTemplate records template additions and deletions and applies them exactly once in
 * FinalizeTemplate, to a clone of the source template, whose formulas it then compiles.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Evdavik.Properties;
using Evdavik.Algebra.Collections;
using Evdavik.DropZone;
using System.Linq;
// using Evdavik.Summary;  (nothing used from it)

namespace Evdavik.Sim
{
    /// <summary>
    /// optional component to be inserted into the simulation environment.
    /// </summary>
    /// <remarks>Exact life cycle of a SimComponent unknown and subject to change</remarks>
    public abstract class SimComponent
    {
        /// <summary>
        /// Key in ComponentCollection, compared with the invariant culture ignoring case.
        /// </summary>
        public string name { get; set; }
        /// <summary>
        /// called before SimSetup begins
        /// </summary>
        public abstract void CreateComponent(SimSetup setup);

        /// <summary>
        /// called to create the effects of an alternative period
        /// </summary>        
        public abstract void CreateEffects(SimSetup setup, AlternativePeriod ini);               
    }

    /// <summary>
    /// collects initial configuration data for a <see cref="SimBase1">Simulator</see>.
    /// </summary>
    public class SimSetup
    {
        /// <summary>
        /// convenience class for collecting alternative specifications, used internally
        /// </summary>
        public class SetupAlternative
        {
            /// <summary>
            /// Leaves PrevPeriods null, so the simulator uses the setup-wide PrevPeriods for this
            /// alternative.
            /// </summary>
            public SetupAlternative(int PeriodCount, PropertyProvider[] PlanPeriods)
            {        
                m_PeriodCount = PeriodCount;
                m_planperiods = PlanPeriods;
                m_prevperiods = null;
            }

            public SetupAlternative(int NumPeriods, PropertyProvider[] PlanPeriods,PropertyProvider[] PrevPeriods)
            {
                m_PeriodCount = NumPeriods;
                m_planperiods = PlanPeriods;
                m_prevperiods = PrevPeriods;
            }

            protected readonly int m_PeriodCount;
            protected readonly int m_ShowedPeriods;

            protected readonly PropertyProvider[] m_planperiods;            
            protected readonly PropertyProvider[] m_prevperiods;

            public int PeriodCount {get {
                return m_PeriodCount;
            }}
            public PropertyProvider[] PlanPeriods { get { return m_planperiods; } }
            public PropertyProvider[] PrevPeriods { get { return m_prevperiods; } }
        }

        /// <summary>
        /// helper class to organize vector of components
        /// </summary>
        public class ComponentCollection : KeyedCollection<string, SimComponent>
        {
            /// <summary>
            /// Keys are compared with the invariant culture ignoring case, so adding a second
            /// component whose name differs only in case throws ArgumentException.
            /// </summary>
            public ComponentCollection()
                : base(StringComparer.InvariantCultureIgnoreCase)
            { }

            protected override string GetKeyForItem(SimComponent item)
            {
                return item.name;
            }
        }

        /// <summary>
        /// Init providers are kept apart by when they run. The array properties below hand out
        /// copies, so later additions do not show in arrays already taken.
        /// </summary>
        protected readonly List<IActionProvider> m_loopiniteachalternative;
        protected readonly List<IActionProvider> m_periodinit;
        protected readonly List<IActionProvider> m_loopinit;
        protected PropertyProvider[] m_PrevPeriods;
        protected readonly List<SetupAlternative> m_alternatives;
        protected readonly ComponentCollection m_components;

        /// <summary>
        /// The context starts with one entry, Setup, which refers to this instance. Counts,
        /// options, niveaus and frame are fixed here and have no setters.
        /// </summary>
        public SimSetup(
            int loops, 
            int NumThreads, 
            SimOptions options,
            IRequestedNiveaus Niveaus, 
            IAlternativeFrame alternativeFrame)
        {
            Loops = loops;
            this.NumThreads = NumThreads;            
            this.Options = options;
            m_loopinit = new List<IActionProvider>();
            m_loopiniteachalternative = new List<IActionProvider>();
            m_periodinit = new List<IActionProvider>();
            m_alternatives = new List<SetupAlternative>();
            m_components = new ComponentCollection();
            var ctx = new SimulationContext();
            ctx["Setup"] = this;
            Context = ctx;
            RequestedNiveaus = Niveaus;
            AlternativeFrame = alternativeFrame;
        }

        /// <summary>
        /// prevent modification after SetupData is read
        /// </summary>
        public void Lock()
        {
            // Lock is one-way and allowed only once; a second call throws.
            if (m_locked)
                throw new InvalidOperationException("cannot lock more than once");
            m_locked = true;
        }

        /// <summary>
        /// to ensure that no later modification overwrite data.
        /// </summary>
        protected void CheckLocked()
        {
            if (m_locked)
                throw new InvalidOperationException("setup cannot be modified any more");
        }

        /// <summary>
        /// define temporal creating methodes. Call only one of AddAlternative (...)
        /// </summary>
        public void AddAlternative(int periods, PropertyProvider[] PlanPeriods)
        {
            CheckLocked();
            m_alternatives.Add(new SetupAlternative(periods, PlanPeriods));
        }
        /// <summary>
        /// define partialy user provided temporal creating methode.
        /// </summary>
        /// <param name="periods">number of temporal features to generate</param>
        /// <param name="PlanPeriods"></param>
        /// <param name="PrevPeriods"></param>
        public void AddAlternative(int periods, PropertyProvider[] PlanPeriods, PropertyProvider[] PrevPeriods)
        {
            CheckLocked();
            m_alternatives.Add(new SetupAlternative(periods, PlanPeriods, PrevPeriods));
        }

        /// <summary>
        /// adds a sim component which will be called in certain life cycle events.
        /// </summary>        
        public void AddComponent(SimComponent sc)
        {
            CheckLocked();
            m_components.Add(sc);
        }

        /// <summary>
        /// access to Component collection. Necessary to allow for manipulation 
        /// of simulator when using higher level interface (e.g. calling R).
        /// </summary>
        public ComponentCollection Component 
        {
            get { return m_components; }
        }

        /// <summary>
        /// Allowed only once and not guarded by the lock. Any Add call a component makes on the
        /// setup throws once the setup is locked, so components that add to it need this to run
        /// before a simulator is constructed from the setup.
        /// </summary>
        public void CreateComponents()
        {
            if (m_componentsCreated)
                throw new InvalidOperationException("cannot CreateComponents more than once");
            foreach (var c in m_components)
                c.CreateComponent(this);
            m_componentsCreated = true;
        }

        public SimulationContext Context { get; }

        private bool m_locked=false;
        private bool m_componentsCreated = false;

        public void AddLoopInit(IActionProvider resetable)
        {
            CheckLocked();
            m_loopinit.Add(resetable);
        }

        public void AddLoopInitEachAlternative(IActionProvider resetable)
        {
            CheckLocked();
            m_loopiniteachalternative.Add(resetable);
        }
        
        public void AddPeriodInit(IActionProvider startable)
        {
            CheckLocked();
            m_periodinit.Add(startable);
        }
        public SimPrepareTemplate PrepareTemplate { get; private set; }
        /// <summary>
        /// Only one template may be set, and a second call throws. The simulator constructor calls
        /// FinalizeTemplate on PrepareTemplate, so a setup without a template cannot build a
        /// simulator.
        /// </summary>
        public void SetTemplate(ProviderTemplate simulation, IPropertyProviderCreator temporary)
        {
            if (PrepareTemplate != null)
                throw new InvalidOperationException("multiple assignment of SimTemplate");
            PrepareTemplate = new SimPrepareTemplate(simulation, temporary);
        }
        /// <summary>
        /// Largest PeriodCount over all alternatives, e.g. 3 and 5 give 5; throws
        /// InvalidOperationException when no alternative has been added.
        /// </summary>
        public int MaxPeriods => m_alternatives.Max(a=>a.PeriodCount);
        public int MaxAlternatives => m_alternatives.Count;
        public int Loops { get; }
        public int NumThreads { get; }
        public IRequestedNiveaus RequestedNiveaus { get; }
        public SimOptions Options { get; }
        public IAlternativeFrame AlternativeFrame { get; }
        public PropertyProvider[] PrevPeriods
        {
            get { return m_PrevPeriods; }
            // Assignable only before Lock.
            set { CheckLocked(); m_PrevPeriods = value; }
        }
        /// <summary>
        /// Read-only wrapper over the live list, unlike the copies returned by the array properties
        /// below.
        /// </summary>
        public ReadOnlyCollection<SetupAlternative> Alternative
        {
            get { return m_alternatives.AsReadOnly(); }
        }
        public IActionProvider[] LoopInitAlternative
        {
            get { return m_loopiniteachalternative.ToArray(); }
        }
        public IActionProvider[] PeriodInit
        {
            get { return m_periodinit.ToArray(); }
        }        
        public IActionProvider[] LoopInit
        {
            get { return m_loopinit.ToArray(); }
        }
    }

    public class SimPrepareTemplate
    {        
        /// <summary>
        /// Template supplied by SetTemplate. FinalizeTemplate works on a clone of its
        /// SourceTemplate, so the source is left untouched.
        /// </summary>
        readonly ProviderTemplate m_SimTemplate;
        private bool m_Finalized;        
        readonly List<PropertyValueTemplate> AddTemplates = new List<PropertyValueTemplate>();
        readonly List<PropertyValueTemplate> DeleteTemplates = new List<PropertyValueTemplate>();
        private ProviderTemplate m_ResultTemplate;

        readonly IPropertyProviderCreator m_temporary;

        public SimPrepareTemplate(ProviderTemplate template, IPropertyProviderCreator temporaryCreator)
        {
            m_SimTemplate = template;
            m_temporary = temporaryCreator;
        }

        public IReadonlyTemplate SimTemplate
        {
            get { return m_SimTemplate; }
        }
        public IReadonlyTemplate SourceTemplate
        {
            get { return m_SimTemplate.SourceTemplate; }
        }
        public IPropertyProviderCreator TemporaryTemplate
        {
            get { return m_temporary; }
        }

        /// <summary>
        /// Additions are collected and applied only by FinalizeTemplate; any request after
        /// finalization throws.
        /// </summary>
        public void AddTemplate(PropertyValueTemplate template)
        {
            if (m_Finalized)
                throw new InvalidOperationException("object is finalized");
            AddTemplates.Add(template);
        }

        /// <summary>
        /// The deletion request is added to DeleteTemplates, whose values FinalizeTemplate removes
        /// from the clone before the additions.
        /// </summary>
        public void DeleteTemplate(PropertyValueTemplate template)
        {
            if (m_Finalized)
                throw new InvalidOperationException("object is finalized");
            DeleteTemplates.Add(template);
        }

        /// <summary>
        /// One-shot. It clones the source template and renames the clone, removes deleted values by
        /// name, then adds the collected values, so a name both deleted and added ends up with the
        /// added value. All formula templates of the clone are then compiled with one CompileParam
        /// created from the clone, and the result is kept for ResultTemplate.
        /// </summary>
        public ProviderTemplate FinalizeTemplate()
        {
            if (m_Finalized)
                throw new InvalidOperationException("you may call FinalizeTemplate only once in a lifetime");
            m_Finalized = true;
            var sim = m_SimTemplate.SourceTemplate.Clone();
            sim.Name = "SimSetup-Final/SimBase-Start Clone of " + m_SimTemplate.SourceTemplate.Name;
            foreach (var template in DeleteTemplates)
                sim.RemoveValue(template.Name);
            sim.AddValues(AddTemplates);
            CompileParam cp = sim.CreateCompileParam();
            var x = sim.GetTemplates();
            foreach (Algebra.Variables.PropertyFormulaTemplate v in x.OfType<Algebra.Variables.PropertyFormulaTemplate>())
            {
                v.Compile(cp);                
            }
            return m_ResultTemplate = sim;
        }

        /// <summary>
        /// result of FinalizeTemplate. Throws InvalidOperationException before
        /// </summary>
        public ProviderTemplate ResultTemplate
        {
            // Stays unusable until FinalizeTemplate has run, and then returns the same compiled
            // clone on every call.
            get 
            {
                if (!m_Finalized)
                    throw new InvalidOperationException("ResultTemplate not valid before Finalized");
                return m_ResultTemplate; 
            }
        }
    }

}
