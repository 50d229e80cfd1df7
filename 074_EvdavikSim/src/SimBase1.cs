/*
 * Builds and initializes a multi-threaded simulation from a SimSetup. The constructor locks the
 * setup, copies its counts, finalizes its template, and creates one Alternative per setup
 * alternative plus a ThreadTemplate. SimInit then runs a fixed sequence: prepare alternatives,
 * link effects in the LinkStart, LinkEnd and LinkLate stages, add per-condition code generators,
 * lock the DestinyComposer, compile, build the drop zone, create the Destiny and one ThreadLoop
 * per thread, and start the Destiny. The shared SimulationContext carries the simulator, a
 * reusable target factory and the debug table between these steps. SimBaseDebug adds debug-name
 * collection, snapshot dumps and a debugging loop for thread 0, and LockerList passes Lock and
 * Unlock on to a list of members.
 */
#define DEBUGOUT

using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Threading;
using Evdavik.Properties;
using Evdavik.DropZone;
using Evdavik.Algebra.Collections;
// using Evdavik.Algebra.Exceptional;  (nothing used from it)
using Evdavik.Compiler;
using Evdavik.Destiny;
// using Evdavik.FileTable;  (nothing used from it)
using Evdavik.Framework;
// using Evdavik.Numeric;  (nothing used from it)
// using Evdavik.Object;  (nothing used from it)
using Evdavik.Sim.Debugging;
// using Evdavik.Summary;  (nothing used from it)
using Evdavik.Threading;
// using Evdavik.Tools.StatisticTables;  (nothing used from it)


namespace Evdavik.Sim
{
    /// <summary>
    /// Mutable progress record; bEnabled starts true, and every other member starts at its type
    /// default (0 or null).
    /// </summary>
    public class SimDecorationData
    {
        public bool bEnabled { get; set; } = true;
        public int loops { get; set; }
        public long periods { get; set; }
        public long datacollected { get; set; }
        public SimBase.ProgressPhase Phase { get; set; }
        public string SampleValue { get; set; }
        public double[] SampleData { get; set; }
        public string ProtocolMessage { get;  set; }
    }


    public class SimBase1 : SimBase, IThreadCreator
    {
        /// <summary>
        /// Typed context keys. The constructor registers itself under CtxSimulator. SimInit reads
        /// or stores the shared target factory under CtxTargetFactory. OpenDebug stores the debug
        /// snapshot under CtxDebugTable, where OnAfterCompile reads it back.
        /// </summary>
        public static readonly SimContextMember< SimBase1> CtxSimulator = "Simulator";                             
        public static readonly SimContextMember<Evdavik.DropZone.ITargetFactory> CtxTargetFactory = "TargetFactory";
        public static readonly SimContextMember< DebugTable> CtxDebugTable = "DebugOutJA";            

        /// <summary>
        /// One entry per setup alternative, indexed by alternative number. The IThreadCreator
        /// members index into it directly, so an out-of-range alternative throws
        /// IndexOutOfRangeException.
        /// </summary>
        protected internal readonly Alternative[] m_alt;        
        /// <summary>
        /// Taken from setup.PrevPeriods and possibly null; Vorjahr and the debug dump read it.
        /// </summary>
        protected PropertyProvider[] m_vorjahre;
        private readonly ThreadTemplate m_threadtemplate;        
        protected Destiny.Destiny m_destiny;

        /// <summary>
        /// this array is used to access Alternatives for debug purposes only.
        /// It must not be used under other circumstances.
        /// </summary>
        public Alternative[] Alternative
        {
            get { return m_alt; }
        }

        #region Subclass requirements
        /// <summary>
        /// Filled by subclasses. SimInit compiles all entries in one CompilePrepared call, and
        /// skips the call when the list is empty or only the drop zone is created.
        /// </summary>
        protected readonly List<PrepareCompiledTemplate> m_preparecompile = new List<PrepareCompiledTemplate>();
        #endregion

        public SimBase1(SimSetup setup)            
        {
            // Locking first makes every later Add call or PrevPeriods assignment on this setup
            // throw. A second simulator built from the same setup throws here, because Lock
            // refuses a second call.
            setup.Lock();
            m_loops = setup.Loops;
            if (m_loops == 0)
                throw new InvalidOperationException("invalid setup, Loops = 0");
            m_AnzahlThreads = setup.NumThreads;
            m_options = setup.Options;

            // MaxAlternatives is the number of AddAlternative calls, and MaxPeriods is the largest
            // PeriodCount among them. With no alternatives, MaxPeriods throws
            // InvalidOperationException from Enumerable.Max.
            m_AnzahlAlternativen = setup.MaxAlternatives;

            m_MaxPeriods = setup.MaxPeriods;
            // FinalizeTemplate may run only once per SimPrepareTemplate, so this is the single
            // point where the setup's template edits are applied.
            m_SimTemplate = setup.PrepareTemplate.FinalizeTemplate();
            m_alt = new Alternative[m_AnzahlAlternativen];
            // An alternative without its own PrevPeriods falls back to the setup-wide PrevPeriods.
            for (int a = 0; a < m_AnzahlAlternativen; a++)
                m_alt[a] = new Alternative(a, setup.Alternative[a].PeriodCount, m_AnzahlThreads,
                                            setup.Alternative[a].PlanPeriods,
                                            (setup.Alternative[a].PrevPeriods ?? setup.PrevPeriods), setup.AlternativeFrame);

            m_vorjahre = setup.PrevPeriods;
            m_context = setup.Context;
            // Lets code that holds only the context find this simulator.
            m_context.Set(CtxSimulator, this);

            Niveaus = setup.RequestedNiveaus.CreateFinal();

            m_threadtemplate = new ThreadTemplate(m_MaxPeriods, this, setup.LoopInitAlternative,setup.LoopInitAlternative, setup.PeriodInit);
        }

        /// <summary>
        /// Lazily yields the thread template's providers first, then every effect of every period
        /// of every alternative, in alternative order.
        /// </summary>
        public IEnumerable<IActionProvider> ActionProviders
        {
            get
            {
                foreach (var x in m_threadtemplate.Provider)
                    yield return x;
                foreach (var al in m_alt)
                    foreach (var ap in al)
                        foreach (Effect e in ap.AllEffects)
                            yield return e;
            }
        }

        protected void PrepareAlternatives()
        {
            foreach (var al in m_alt)
                al.PrepareAlternative(m_context);
        }

        /// <summary>
        /// Last entry of the previous-period array; throws when that array is null or empty. The
        /// debug dump numbers entries i minus the array length, e.g. -3, -2, -1 for three entries,
        /// so this is the entry numbered -1.
        /// </summary>
        protected PropertyProvider Vorjahr
        {
            get { return m_vorjahre[m_vorjahre.Length - 1]; }
        }

        IEnumerable<IActionProvider> IThreadCreator.GetProvider(ActionCreateParam param)
        {
            return m_alt[param.alternative].GetProvider(param);
        }

        int IThreadCreator.NumAlternatives()
        {
            return m_alt.Length;
        }

        int IThreadCreator.NumPeriods(int alternative)
        {
            return m_alt[alternative].Periods;
        }

        ThreadAlternative IThreadCreator.CreateAlternative(ActionCreateParam param)
        {
            return m_alt[param.alternative].CreateAlternative(param.thread);
        }

        /// <summary>
        /// Collects the distinct condition names across all periods of all alternatives, compared
        /// case-sensitively; SimInit adds one bool code generator per name.
        /// </summary>
        public IEnumerable<String> ConditionSources(Effect.Initializer ini)
        {
            HashSet<string> hs = new HashSet<string>();
            foreach (var al in m_alt)
                foreach (AlternativePeriod a in al)
                {
                    hs.UnionWith(a.ConditionInitializer.Conditions.Select(x => x.Name));
                }
            return hs;
        }

        public virtual ThreadLoop CreateLoop(int threadnr, ActionParameter ap, ThreadTemplate templ)
        {
            return new ThreadLoop(threadnr, ap, templ);
        }
        
        /// <summary>
        /// Sets the initializer's action and clears its Alternative. One HashSet is passed to every
        /// alternative, so the set spans all alternatives rather than restarting for each one.
        /// </summary>
        public void InitializeEffectsOnce(Effect.Initializer ini, Effect.IniAction action)
        {
            ini.action = action;
            ini.Alternative = null;
            HashSet<Effect> hs = new HashSet<Effect>();
            foreach (var a in m_alt)
                a.InitializeOnce(ini, hs);
        }
        public Destiny.Destiny Destiny
        {
            get { return m_destiny; }
        }


        protected virtual void CreateDropZone()
        {
            m_dropzone= new Evdavik.DropZone.DropZone(m_loops, m_options) { Niveaus = this.Niveaus, Problems = Problems };
        }

        /// <summary>
        /// Falls ein LoopCounter-Select Iterator. Ansonsten 
        /// auch DefaultIterator in SimMinimal anpassen, wenn Änderungen vorgenommen werden
        /// </summary>
        public override void DefaultIterator()
        {            
            // Captures m_threadloops and m_destiny as they are at call time. If this runs before
            // SimInit, the iterator holds null and the destiny is never stopped.
            Iterator = new LC(Loops, m_threadloops,m_destiny);            
        }

        /// <summary>
        /// hooking class to stop the destiny after threads are finished.
        /// </summary>
        class LC : LoopCounter
        {            
            Destiny.Destiny m_destiny;            
            public LC(int loopcount, ILoop[] looper, Destiny.Destiny destiny)
                :base(loopcount, looper)
            {                                
                m_destiny = destiny;
            }

            /// <summary>
            /// Stops the destiny only after the base loop counter has finished its end-of-iteration
            /// work, whether or not the run was cancelled.
            /// </summary>
            public override void EndIteration(bool bCancelled)
            {
                base.EndIteration(bCancelled);                
                m_destiny?.Stop();
            }
        }

        public class DestinyCreationEventArgs
        {
            public Destiny.Destiny Destiny {get;set;}
            public SimBase sender {get;}
            public DestinyComposer composer { get; }            

            public DestinyCreationEventArgs(SimBase sender, DestinyComposer composer)
            {
                this.sender = sender;
                this.composer = composer;
            }
        }

        public delegate void DestinyCreateHandler(DestinyCreationEventArgs args);
        public event DestinyCreateHandler CreateDestinyRequested;

         
        /// <summary>
        /// Runs only while no destiny exists. All handlers of CreateDestinyRequested share one args
        /// object, so the last handler to set Destiny wins. If no handler sets it, a DestinyLife
        /// built on the composer is used.
        /// </summary>
        protected virtual void CreateDestiny(DestinyComposer composer)
        {
            if (m_destiny == null)
            {
                if (CreateDestinyRequested != null)
                {                    
                    var e = new DestinyCreationEventArgs(this, composer);
                    CreateDestinyRequested(e);
                    m_destiny = e.Destiny;
                }
                if (m_destiny == null)                
                    m_destiny = new DestinyLife(composer);                
            }
        }

        /// <summary>
        /// Every parameter carries the shared context and destiny; in drop-zone-only mode no
        /// dispensation is created.
        /// </summary>
        public override ActionParameter CreateSimParam(int thread, Effect.Initializer ini)
        {                        
            var ap = new ActionParameter(thread, ini, m_context, m_destiny);
            if (!CreateDropzoneOnly)
                CreateDispensation(ap, thread);
            return ap;
        }

        /// <summary>
        /// Throws here, so a subclass that creates dispensations, i.e. runs without
        /// CreateDropzoneOnly, must override it.
        /// </summary>
        protected virtual IPollProvider PollProvider => throw new NotImplementedException();

        protected override void CreateDispensation(ActionParameter param, int thread)
        {
            m_destiny.CreateDispensation(param, PollProvider ,thread, m_MaxPeriods);            
        }

        public virtual void ReportPositionError()
        { }

        /// <summary>
        /// The order matters. Alternatives are prepared before base init. All alternatives finish
        /// LinkStart before any starts LinkEnd, and LinkLate follows per alternative. Compilation
        /// follows code-generator registration, PostInit needs the drop zone, and thread loops need
        /// a locked stage manager. The destiny starts last, before OnAfterInit.
        /// </summary>
        public override Effect.Initializer SimInit()
        {            
            PrepareAlternatives();                        
            base.SimInit();            

            DestinyComposer destiny = new DestinyComposer();                                 
            Effect.Initializer simini = new Effect.Initializer(m_SimTemplate, destiny, Problems, MaxPeriods, m_alt.Length, Loops, m_context);
            
            OnBeforeInit(simini);
                       
            InitializeEffectsOnce(simini, Effect.IniAction.LinkStart);
            InitializeEffectsOnce(simini, Effect.IniAction.LinkEnd);

            foreach (Alternative al in m_alt)                            
                al.Initialize(simini, Effect.IniAction.LinkLate);
            
            // One bool slot per condition, plus a Competence slot that needs Evdavik.Destiny.dll to
            // compile.
            foreach(string cname in ConditionSources(simini))             
                simini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<bool>("_Condition_" + cname));
            simini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<Competence>("_Competence_",new string[] { "Evdavik.Framework.dll" }));

            // The composer is finished and locked only after every link stage and generator
            // registration above, all of which ran with it open through simini.
            destiny.SignalFinished();
            destiny.Lock();

            OnBeforeCompile(simini);

            ReportPositionError();

            // Drop-zone-only mode skips compilation, period conversion, PostInit, target-factory
            // setup and thread loops. It still builds and initializes the drop zone and starts the
            // destiny.
            if (!CreateDropzoneOnly)
            {
                
                var z = m_preparecompile.ToArray();

                if (z.Any())
                    PrepareCompiledTemplate.CompilePrepared(z);

                OnAfterCompile(simini);

                OrgPeriodsToSimPeriods();
            }

            CreateDropZone();
            simini.DropZone = m_dropzone;
            if (!CreateDropzoneOnly)
            {
                foreach (var al in m_alt)
                    al.Initialize(simini, Effect.IniAction.PostInit);
                simini.Alternative = null;

                //---------------------------------------------------------------------
                // identical dropzone management
                //  To ensure identical numbers when running one alternative compared to
                //  running all alternatiaves (i.e. more than one) we reuse an eventually
                //  created dropzone instead of creating a new one. Otherwise 
                //  for each alternative there is an additional dropzone is created, which
                //  shifts persons returned by GetRandom.

                {
                    // The factory is built from the first simulator's drop-zone Niveaus, Loops and
                    // options. A later simulator sharing this context reuses it unchanged, even if
                    // its own values differ.
                    var x = this.Context.Get(CtxTargetFactory);
                    if (x == null)
                    {
                        x = new BlobTargetFactory(m_dropzone.Niveaus, Loops, m_options);
                        this.Context.Set(CtxTargetFactory, x);
                    }
                    m_dropzone.TargetFactory= x;
                }
            }

            // Runs after the target factory is assigned, so initialization sees it.
            m_dropzone.Initialize();

            // The stage manager must be closed before loops are created; the check below throws
            // InvalidOperationException if closing did not lock it.
            simini.StageManager.Close();

            CreateDestiny(destiny);

            if (!CreateDropzoneOnly)
            {
                if (!simini.StageManager.Locked)
                    throw new InvalidOperationException();
                m_threadtemplate.Manager = simini.StageManager;

                // One loop per configured thread, each built from the shared thread template with
                // the same initializer.
                m_threadloops = new ThreadLoop[m_AnzahlThreads];                
                for (int i = 0; i < m_AnzahlThreads; i++)                
                        m_threadloops[i] = m_threadtemplate.CreateLoop(i, simini);                
            }

            // Runs in both modes, after any thread loops exist; the LC iterator stops it at the
            // end of iteration.
            m_destiny.Start(m_loops, MaxPeriods);

            //---------------------------- last procedures

            if (!CreateDropzoneOnly)
                OnAfterInit(simini);

            return simini;            
        }

        /// <summary>
        /// Converts each alternative's original periods against the finalized template; SimInit
        /// calls this after compilation.
        /// </summary>
        protected virtual void OrgPeriodsToSimPeriods()
        {
            for (int alternative = 0; alternative < m_AnzahlAlternativen; alternative++)
                m_alt[alternative].OrgPeriodsToSimPeriods(this.Context,m_SimTemplate);
        }

        protected virtual void OnDebugAccessNotify(IDebugNotify sender, string key, DebugAccessStyle access)
        {
            StackTrace f = new StackTrace(false);
        }
    }

    public class SimBaseDebug : SimBase1
    {
        /// <summary>
        /// Set by OpenDebug through FromConfigFile; while it is null, CreateLoop and CreateSimParam
        /// add no debugging.
        /// </summary>
        protected internal DebugSnapshot dfJA;

        /// <summary>
        /// override SimComponentsCollection with debug mechanisms.
        /// </summary>
        public SimBaseDebug(SimSetup setup)
            :base(setup)
        {                        
        }

        /// <summary>
        /// enumerate extra data sources
        /// </summary>
        protected override void OnAfterCompile(Effect.Initializer ini)
        {                                    
            // Appends debug item names only when the context holds a debug table. It adds one RND_
            // name per dispenser, e.g. Name Wage and Index 2 give RND_Wage#2. It then adds one
            // SRC_ name per distinct sourced request name, compared case-insensitively, so Tax and
            // TAX yield a single entry.
            base.OnAfterCompile(ini);
            DebugItemTable drt_debugnamen = this.Context.Get(CtxDebugTable)?.debugitems;

            if (drt_debugnamen != null)
            {
                DebugItemTable rndnamen = drt_debugnamen;
                foreach (var rn in ini.destiny.GetDispenser())
                {
                    rndnamen.Add(String.Format("RND_{0}#{1}", rn.Name, rn.Index.Index));
                }

                HashSet<String> ds = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                foreach (Alternative alt in m_alt)
                {
                    for (int i = 0; i < ini.MaxPeriods; i++)
                    {
                        ResultInitializer rinit = alt[i].ResultInitializer;
                        ds.UnionWith(rinit.Requests.Where(x => x.Source != null).Select(x => x.Name));                            
                    }
                }
                foreach (String sx in ds)    
                    rndnamen.Add("SRC_" + sx);   
            }
        }

        /// <summary>
        /// specialized summary
        /// </summary>
        protected override void OnAfterInit(Effect.Initializer ini)
        {
            // Dumps only while debugging: first the formulas of simperiods[0][0] of alternative 0,
            // then the previous periods numbered i minus their count (e.g. -2 and -1 for two).
            // Last comes each plan period p of each alternative, skipping alternatives whose
            // length is p or less. With MaxPeriods 5, an alternative of 3 periods contributes p 0
            // to 2 only.
            base.OnAfterInit(ini);
            if (Debugger.IsDebugging)
            {                                        
                dfJA.Start(m_threadloops[0].param);

                var appender = new Debugging.DebugItemData(dfJA.debugaccess);
                dfJA.DumpFormula(m_alt[0].simperiods[0][0], appender);                                
                for (int i = 0; i < m_vorjahre.Length; i++)
                {
                    dfJA.DumpDirect(m_vorjahre[i], i - m_vorjahre.Length, 0, appender);
                }
                for (int p = 0; p < m_MaxPeriods; p ++)
                {
                    for (int al = 0; al < m_AnzahlAlternativen; al++)
                        if (p < m_alt[al].simperiods[0].Length)
                            dfJA.DumpDirect(m_alt[al].simperiods[0][p], p, al, appender);

                }                
            }
        }


        /// <summary>
        /// Calls to this method compile only where DEBUGOUT is defined, as at the top of this file.
        /// Loops defaults to 100 when the session has no such parameter; a present but unparsable
        /// value leaves 0, since TryParse writes 0 on failure. ShowAlternatives is a bit mask over
        /// alternative numbers: 5 (binary 101) accepts alternatives 0 and 2 and rejects negative
        /// ones, and 0 means no filter.
        /// </summary>
        [Conditional("DEBUGOUT")]
        protected static void FromConfigFile(ref DebugSnapshot dja, bool hideConstants, int ShowAlternatives)
        {
            
            if(Debugger.IsDebugging)
            {                
                var session = Debugger.MyDebugger.Session;
                var loopstr = session.GetParameter("Loops");
                int dbgloops = 100;
                if(loopstr!=null)
                    int.TryParse(loopstr,NumberStyles.Integer, NumberFormatInfo.InvariantInfo, out dbgloops);                
                Func<PropertyProvider, int, int, bool> acceptable = null;
                if (ShowAlternatives != 0)
                    acceptable = (pp, period, alternative) => alternative >= 0 && (ShowAlternatives & (1 << alternative)) != 0;
                dja = new DebugSnapshot(session.GetWatch(), session.CreateTable("DebugOutJA"), dbgloops, hideConstants, acceptable);
            }
            else
                    dja = new DebugSnapshot();
        }

        #region FormulaSnapshot implementation
        /// <summary>
        /// While a debug snapshot exists, only thread 0 gets a DebugThreadLoop; every other thread
        /// gets the base loop.
        /// </summary>
        public override ThreadLoop CreateLoop(int threadnr, ActionParameter ap, ThreadTemplate templ)
        {
            if (dfJA != null)
            {
                if(threadnr == 0)
                    return new DebugThreadLoop(threadnr,ap,templ,dfJA);
            }
            return base.CreateLoop(threadnr,ap,templ);
        }

        /// <summary>
        /// HideConstants matches true case-insensitively, and ShowAlternatives stays 0 when it is
        /// absent or not an integer. The snapshot is stored in the context so OnAfterCompile can
        /// read it through CtxDebugTable.
        /// </summary>
        protected override void OpenDebug()
        {
            base.OpenDebug();
            bool hideConstants = false;
            int nShowAlternatives = 0;
            if (debugger?.IsDebugging == true)
            {
                var dbg = Debugger.MyDebugger.Session;
                hideConstants = (StringComparer.OrdinalIgnoreCase.Equals(dbg.GetParameter("HideConstants"),"true"));
                int sa;
                if (Int32.TryParse(dbg.GetParameter("ShowAlternatives"), out sa))
                    nShowAlternatives = sa;
            }
            FromConfigFile(ref dfJA, !hideConstants, nShowAlternatives);
            Context.Set(CtxDebugTable, dfJA);
        }

        protected override void CloseDebug()
        {
            base.CloseDebug();
            dfJA.Close(this.Context);
            
        }

        public override void EndDebugLoop()
        {
            dfJA.EndLoop();
        }

        /// <summary>
        /// Each thread's parameter gets its own DebugItemData, wrapping the single debugaccess
        /// shared by the snapshot.
        /// </summary>
        public override ActionParameter CreateSimParam(int thread, Effect.Initializer ini)
        {            
            var ap = base.CreateSimParam(thread, ini);
            if (debugger != null && dfJA != null && debugger.IsDebugging)
                ap.debugtable = new Debugging.DebugItemData(dfJA.debugaccess);
            return ap;
        }
        #endregion
    }

    /// <summary>
    /// holder of Lockable member properties
    /// </summary>
    public class LockerList : ILockable
    {
        public readonly List<ILockable> m_lockable;

        public LockerList()
        {
            m_lockable = new List<ILockable>();
        }

        /// <summary>
        /// Forwards to every registered member in list order; an empty list does nothing.
        /// </summary>
        public void Lock(PropertyProvider simjahr)
        {
            foreach (ILockable l in m_lockable)
                l.Lock(simjahr);
        }

        /// <summary>
        /// Visits members in the same order as Lock.
        /// </summary>
        public void Unlock(PropertyProvider simjahr)
        {
            foreach (ILockable l in m_lockable)
                l.Unlock(simjahr);
        }
    }
}
