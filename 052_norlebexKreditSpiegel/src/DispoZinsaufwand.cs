/*
 * Turns every overdraft credit in the credit inventory into a Dispo, sorts them, and chooses one
 * DispoSplitter strategy that all simulation threads share. CreateAction hands each thread its own
 * DispoZinsaufwandAction, which does the per-period work, and caches it in m_threads. GetDR,
 * GetThreadDispo and the aggregate result sources rely on that cache, so they work only after
 * CreateAction has run for the threads they read. The nested value sources fetch per-thread state
 * in Initialize and report last-period figures. RegisterInanspruchnahme wires them into result
 * requests: four per credit plus two totals.
 */
namespace norlebex.KreditSpiegel
{
    using System;
    using System.CodeDom.Compiler;
    using System.Collections.Generic;
    using System.Linq;
    using norlebex.Divers;
    using norlebex.Risikofaktor;
    using Evdavik.Aggr;
    using Evdavik.Algebra.Variables;
    using Evdavik.Compiler;
    using Evdavik.Destiny;
    using Evdavik.Properties;
    using Evdavik.Sim;
    using Initializer = Evdavik.Sim.Effect.Initializer;

    public class DispoZinsaufwand : NormalizerComponent, IDispoRahmenProvider
    {
        #region Sources
        /// <summary>
        /// Base for per-credit result sources. It keeps the Dispo it reports on, and Initialize
        /// swaps in that Dispo's per-thread TDispo array. Subclasses index that array by
        /// param.Thread in GetValue, so Initialize must run before the first GetValue. Clone
        /// returns a fresh, uninitialised instance built from the same constructor arguments.
        /// </summary>
        public abstract class DispoSource : IValueSource<double>
        {

            #region Fields
            protected Dispo m_Dispo;
            protected TDispo[] m_Dispos;
            protected string m_name;
            #endregion

            #region Methods
            public abstract double GetValue(ActionParameter param);
            public abstract IValueSource<double> Clone();
            protected DispoSource(Dispo dispo)
            {
                m_Dispo = dispo;
            }

            #endregion

            #region IActionPart Members
            public void Initialize(ActionParameter param)
            {
                // Replaced on every Initialize, so a source always reads the thread copies that
                // exist at that moment.
                m_Dispos = m_Dispo.GetThreadDispo();
            }

            /// <summary>
            /// Claims no simulation positions; the values come from the TDispo state alone.
            /// </summary>
            public void Claim(EffectedPositions ep)
            {}

            public string Name {
                get {
                    return m_name;
                }
            }
            #endregion
        }

        public class LastInanspruchnahme : DispoSource
        {
            public LastInanspruchnahme(Dispo dispo)
                : base(dispo)
            {
                m_name = "LastInanspruchnahme";
            }

            public override double GetValue(ActionParameter param)
            {
                return m_Dispos[param.Thread].LastInanspruchnahme();
            }

            public override IValueSource<double> Clone()
            {
                return new LastInanspruchnahme(m_Dispo);
            }
        }

        public class LastNormInanspruchnahme : DispoSource
        {
            public LastNormInanspruchnahme(Dispo dispo)
                : base(dispo)
            {
                m_name = "LastNormInanspruchnahme";
            }

            public override double GetValue(ActionParameter param)
            {
                return m_Dispos[param.Thread].LastNormIanspruchnahmeEur();
            }

            public override IValueSource<double> Clone()
            {
                return new LastNormInanspruchnahme(m_Dispo);
            }
        }

        public class LastNormUebInanspruchnahme : DispoSource
        {

            /// <summary>
            /// Overdraft allowance for this single credit, supplied by RegisterInanspruchnahme as
            /// the lower credit frame divided by the credit count.
            /// </summary>
            private readonly double m_Maxueberziehung;

            public LastNormUebInanspruchnahme(Dispo dispo, double maxueberziehung)
                : base(dispo)
            {
                m_name = "LastNormUebInanspruchnahme";
                m_Maxueberziehung = maxueberziehung;
            }

            public override double GetValue(ActionParameter param)
            {
                // Caps the usage at limit plus allowance: with a limit of 100 and an allowance of
                // 20, a usage of 150 reports 120, while a usage of 90 reports 90.
                return Math.Min(m_Dispos[param.Thread].LastLimitEUR + m_Maxueberziehung, m_Dispos[param.Thread].LastInanspruchnahmeEUR);
            }

            public override IValueSource<double> Clone()
            {
                return new LastNormUebInanspruchnahme(m_Dispo, m_Maxueberziehung);
            }
        }

        public class LastNormUebZinsaufwand : DispoSource
        {

            private readonly double m_Maxueberziehung;

            public LastNormUebZinsaufwand(Dispo dispo, double maxueberziehung)
                : base(dispo)
            {
                m_name = "LastNormUebZinsaufwand";
                m_Maxueberziehung = maxueberziehung;
            }

            public override double GetValue(ActionParameter param)
            {
                return m_Dispos[param.Thread].LastNormUebZinsaufwandEUR(m_Maxueberziehung, param.Period);
            }

            public override IValueSource<double> Clone()
            {
                return new LastNormUebZinsaufwand(m_Dispo, m_Maxueberziehung);
            }
        }

        public class LastNormZinsaufwand : DispoSource
        {
            public LastNormZinsaufwand(Dispo dispo)
                : base(dispo)
            {
                m_name = "LastNormZinsaufwand";
            }

            public override double GetValue(ActionParameter param)
            {
                // Feeds this credit's normalised usage from the last period into NormZinsaufwand
                // for the current period, so both values come from the same thread copy.
                return m_Dispos[param.Thread].NormZinsaufwand(m_Dispos[param.Thread].LastNormIanspruchnahmeEur(), param.Period);
            }

            public override IValueSource<double> Clone()
            {
                return new LastNormZinsaufwand(m_Dispo);
            }
        }

        public class LastZinsaufwand : DispoSource
        {
            public LastZinsaufwand(Dispo dispo)
                : base(dispo)
            {
                m_name = "LastZinsaufwand";
            }

            public override double GetValue(ActionParameter param)
            {
                return m_Dispos[param.Thread].LastZinsaufwand(param.Period);
            }

            public override IValueSource<double> Clone()
            {
                return new LastZinsaufwand(m_Dispo);
            }
        }

        /// <summary>
        /// Reports the total dispo usage computed by this component's action for the thread.
        /// GetThreadDispo returns the actions ordered by thread key, so indexing with param.Thread
        /// finds the matching action only when the keys form 0..n-1.
        /// </summary>
        protected class MyDispoInanspruchnahnme : IValueSource<double>
        {
            #region Fields
            private readonly DispoZinsaufwand m_dz;
            private DispoZinsaufwandAction[] m_dza;
            #endregion

            #region Constructors
            public MyDispoInanspruchnahnme(DispoZinsaufwand dz)
            {
                m_dz = dz;
            }
            #endregion

            #region IActionPart Members

            public double GetValue(ActionParameter param)
            {
                return m_dza[param.Thread].LastDispoInanspruchnahme;
            }

            public void Initialize(ActionParameter param)
            {
                // Fetched in Initialize rather than in the constructor, because the actions exist
                // only after CreateAction has run for each thread.
                m_dza = m_dz.GetThreadDispo();
            }

            public void Claim(EffectedPositions ep)
            {}

            public IValueSource<double> Clone()
            {
                return new MyDispoInanspruchnahnme(m_dz);
            }

            public string Name {
                get {
                    return "MyDispoInanspruchnahme";
                }
            }
            #endregion

        }

        /// <summary>
        /// Same scheme as MyDispoInanspruchnahnme, but it returns the dispo interest that the
        /// thread's action computed in its last Action call.
        /// </summary>
        protected class MyDispoZinsaufwand : IValueSource<double>
        {
            #region Fields
            private readonly DispoZinsaufwand m_dz;
            private DispoZinsaufwandAction[] m_dza;
            #endregion

            #region Constructors
            public MyDispoZinsaufwand(DispoZinsaufwand dz)
            {
                m_dz = dz;
            }
            #endregion

            #region IActionPart Members

            public double GetValue(ActionParameter param)
            {
                return m_dza[param.Thread].LastDispoZinsaufwand;
            }

            public void Initialize(ActionParameter param)
            {
                m_dza = m_dz.GetThreadDispo();
            }

            public void Claim(EffectedPositions ep)
            {}

            public IValueSource<double> Clone()
            {
                return new MyDispoZinsaufwand(m_dz);
            }

            public string Name {
                get {
                    return "MyDispoZinsaufwand";
                }
            }
            #endregion

        }
        #endregion

        #region Fields
        /// <summary>
        /// Dispo definitions in the order produced by Comparer. Dump and every thread's TDispo
        /// array use this order.
        /// </summary>
        protected Dispo[] m_Dispo;
        protected IThreadedFaktoreninventar m_faktoren;
        protected readonly JARelation m_JARelation;
        protected readonly string m_JAFormula;
        protected readonly double m_MaxLimi;
        protected readonly DispoSplitter m_Splitter;
        /// <summary>
        /// Created lazily in CreateAction; holds at most one action per thread number.
        /// </summary>
        protected Dictionary<int, DispoZinsaufwandAction> m_threads;
        protected readonly DispoParameter m_dp;
        #endregion

        #region Constructors

        /// <summary>
        /// Reads the rate and overdraft rate only from the first phase of each credit and casts
        /// that phase to PhaseDispo. A first phase of any other type throws InvalidCastException.
        /// Both rates are converted with the balance date and the first Bilanzstichtag. The
        /// recovery rate is the Sanierung variant when Sanierungsrecovery is set. The constructor
        /// throws when no overdraft credit exists.
        /// </summary>
        public DispoZinsaufwand(ZinsParam z, Kreditinventar ks, DateTime stichtagbilanzende, DispoParameter dp, IThreadedFaktoreninventar rf, JARelation jarelation, bool Sanierungsrecovery, DispoSplitter splitter)
        {
            if (jarelation == null)
                throw new ArgumentNullException("jarelation");
            if (rf == null)
                throw new ArgumentNullException("risikofaktoren");
            m_dp = dp;
            var ldispo = new List<Dispo>();
            m_faktoren = rf;
            foreach (BaseKredit k in ks.DispoKredite.kredite)
            {
                // PhaseDispo ist zeitkonstant
                var dz = new ZinsDefinition(z.ZinsEWAt(((PhaseDispo)k.Phasen[0]).zins, stichtagbilanzende, z.Bilanzstichtage[0]));
                var dzue = new ZinsDefinition(z.ZinsEWAt(((PhaseDispo)k.Phasen[0]).uezins, stichtagbilanzende, z.Bilanzstichtage[0]));
                ldispo.Add(new Dispo(k.bezeichnung, dz, k.nominal, dzue, k.waehrung, k.id, k.Hausbankkredit, ((PhaseDispo)k.Phasen[0]).Gewicht, Sanierungsrecovery ? k.RecoveryRateSanierung : k.RecoveryRate));
            }
            if (ldispo.Count == 0)
                throw new InvalidOperationException("kein Kontokorrentkredit angelegt");
            ldispo.Sort(new Comparer());
            m_Dispo = ldispo.ToArray();
            // A single credit always gets the single-credit splitter, and any supplied splitter is
            // then ignored.
            if (m_Dispo.Length == 1)
            {
                m_Splitter = new DispoSplitterSingleKredit();
            }
            else
            {
                if (splitter != null)
                {
                    m_Splitter = splitter;
                }
                else
                {
                    // Total Aushaftung of all credits, handed to whichever method splitter is
                    // built.
                    double daushaft = 0;
                    foreach (Dispo d in m_Dispo)
                        daushaft += d.Aushaftung;
                    switch (dp.DispoMethod)
                    {
                        case DispoMethod.Absolute:                            m_Splitter = new DispoSplitterMethodAbsolute(daushaft);
                            break;
                        case DispoMethod.Proportional:
                            // Overwrites the weights taken from the phases with each credit's
                            // share of the total: Aushaftung values of 300 and 100 give 0.75 and
                            // 0.25. When the total is zero, three credits each get 1/3, which
                            // avoids dividing by zero.
                            if (daushaft != 0.0)
                            {
                                foreach (Dispo d in m_Dispo)
                                    d.Gewicht = d.Aushaftung / daushaft;
                            }
                            else
                            {
                                foreach (Dispo d in m_Dispo)
                                    d.Gewicht = 1.0 / m_Dispo.Length;
                            }
                            m_Splitter = new DispoSplitterMethodProportional(daushaft);
                            break;
                        case DispoMethod.Zins:
                            m_Splitter = new DispoSplitterZins(daushaft);
                            break;
                    }
                }
            }
            m_MaxLimi = dp.MaxLimi;
            // Keeps only the formula text. Initialize combines it with the non-dispo liabilities
            // formula into DPFormulaNDBV.
            m_JAFormula = dp.FormelObergrenze.JAFormula("[-1]");
            m_JARelation = jarelation;
        }
        #endregion

        #region Methods

        /// <summary>
        /// The first call for a thread builds its action with its own TDispo array, made from
        /// m_Dispo with that thread's risk factors. Later calls for the same thread return that
        /// same instance, so result sources and GetDR see the state the simulation updated. The
        /// splitter and the JARelation are shared by all threads.
        /// </summary>
        public override IAction CreateAction(ActionCreateParam param)
        {
            if (m_threads == null)
                m_threads = new Dictionary<int, DispoZinsaufwandAction>();
            if (!m_threads.ContainsKey(param.thread))
            {
                m_threads[param.thread] = new DispoZinsaufwandAction(param.thread, m_MaxLimi, m_Splitter, m_JARelation,
                    m_Dispo.Select(x => x.ToTDispo(param.thread, m_faktoren[param.thread])).ToArray());
            }
            return m_threads[param.thread];
        }

        public override void Initialize(Initializer ini)
        {
            base.Initialize(ini);
            // Adds the formula templates only during variable setup of period 0 and alternative 0.
            // The pvt check keeps later calls from adding them a second time.
            if (ini.action == IniAction.SetVariableValue && ini.period == 0 && ini.alt == 0)
            {
                if (pvt == null)
                {
                    var pdef = (ini.SimTemplate.SourceTemplate as Evdavik.Properties.PropertyTemplate).CreateCompileParam();
                    // institutsspezifische Cluster für Ratingklassen:
                    // Ratinganfang: --> AAA<AA<A<BBB<BB<B<CCC<CC<C<D=N=99999
                    // in CCR_Ausfall: Schwellen sind rechts neben den jeweiligen Ratingklassen dran und müssen ab der besseren Klasse definiert werden
                    // - d.h. Start mit -rating als AAA<rtg<=A entspricht der 10 bei institutsinternen Ratingklassen
                    pvt = new PropertyFormulaTemplate<double>("DPRating", m_dp.Param.GrossesRatingIsAAA ? (m_dp.Param.member+"[-1]") : ("-"+m_dp.Param.member+"[-1]"));
                    pvt.Compile(pdef);
                    ini.CodeGenerators.Add(pvt);
                    // The result has the form "upperFormula-(nonDispoFormula)", with the non-dispo
                    // part in brackets so that its own operators are subtracted as a whole.
                    pvt = new PropertyFormulaTemplate<double>("DPFormulaNDBV", string.Format("{0}-({1})", m_JAFormula, m_JARelation.NonDispoVerbindlichkeitenExternFormula()));
                    pvt.Compile(pdef);
                    ini.CodeGenerators.Add(pvt);
                }
            }
        }
        /// <summary>
        /// Prints a text description of the algorithm that DispoZinsaufwandAction.Action carries
        /// out, followed by each Dispo in stored order. The text has to be kept in step with Action
        /// by hand.
        /// </summary>
        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("constant: MaximumLiquideMittel={0}", m_MaxLimi);
            writer.WriteLine("Wenn MaximumLiquideMittel >0 und LiquideMittel >MaximumLiquideMittel");
            writer.WriteLine("    liquideMittel := liquideMittel-Min(verbindlichketeinBanken - NonDispoVerbindlichkeiten, LiquideMittel - MaximumLiquideMittel)");
            writer.WriteLine("    { verbindlichkeitenBanken sinken damit automatisch um den gleichen Betrag }");
            writer.WriteLine("dispo:= verbindlichkeitenBanken - NonDispoVerbindlichkeiten");
            writer.WriteLine("Der dispo-Betrag wird aufsteigend nach Zinsen bis zum jeweiligen Dispo-Limit auf alle Kredite verteilt");
            writer.WriteLine("Wenn dann noch dispo > 0, d.h. alle Kontokorrentkredite vollständig ausgeschöpft");
            writer.WriteLine("    restlichen Betrag auf alle Kontokorrente verteilen (gleichmäßig überziehen)");
            writer.WriteLine("zinsaufwand:= dispozinsaufwand + Nondispozinsaufwand");
            writer.WriteLine();
            writer.WriteLine("Dispokredite (nach zins aufsteigend sortiert)");
            writer.Indent++;
            foreach (Dispo d in m_Dispo)
                writer.WriteLine(d.ToString());
            writer.Indent--;
        }

        /// <summary>
        /// Throws InvalidOperationException when CreateAction has not yet created an action for
        /// this thread.
        /// </summary>
        public IDispoRahmen GetDR(int thread)
        {
            if (m_threads == null || !m_threads.ContainsKey(thread))
                throw new InvalidOperationException();
            return m_threads[thread];
        }

        public DispoZinsaufwandAction[] GetThreadDispo()
        {
            if (m_threads == null)
                throw new InvalidOperationException();
            // Dictionary enumeration order is not specified, so the keys are sorted together with
            // the values. Keys 2, 0, 1 yield the actions for threads 0, 1, 2.
            int[] threads = m_threads.Keys.ToArray();
            DispoZinsaufwandAction[] actions = m_threads.Values.ToArray();
            Array.Sort(threads, actions);
            return actions;
        }
        /// <summary>
        /// zinsaufwand is only written. liquideMittelAusgleich is read and written, because Action
        /// may shift cash. The bank liabilities and the formula inputs are only read.
        /// </summary>
        public override void Claim(EffectedPositions ep)
        {
            ep.Add(m_JARelation.zinsaufwand, op.Write);
            ep.Add(m_JARelation.liquideMittelAusgleich, op.ReadWrite);
            ep.Add(m_JARelation.verbindlichkeitenAusgleich, op.Read);
            m_JARelation.ClaimNDVE(ep);
            ep.Add(m_dp.Param.member, op.Read);
            ep.Add(m_dp.FormelObergrenze.UsedPositions, op.Read);
            ep.Add(m_dp.FormelMitte.UsedPositions, op.Read);
        }


        /// <summary>
        /// Must run after CreateAction for all threads, because the two aggregate sources call
        /// GetThreadDispo in their Initialize.
        /// </summary>
        public void RegisterInanspruchnahme(ResultInitializer ini)
        {
            ResultRequest rq;
            // NormUebInanspruchnahme beträgt Kreditlimit + Krediteinzelrahmen für Ueberziehung aber maximal Inanspruchnahme
            var maxueberobergrenze = m_dp.UntererKreditrahmen / m_Dispo.Count();
            foreach (Dispo d in m_Dispo)
            {
                // Plain usage and interest report the mean only. Aborted runs are excluded and
                // take the value 0.
                rq = new ResultRequest(d.id + "_Inanspruchnahme", ini.Competence)
                {
                    Field = { MitMittelwert = true, MitQuantilen = false, AbortedValue = 0, ExcludeAborted = true },
                    Source = new LastInanspruchnahme(d)
                };
                ini.AddResult(rq);
                rq = new ResultRequest(d.id + "_Zinsaufwand", ini.Competence)
                {
                    Field = { MitMittelwert = true, MitQuantilen = false, AbortedValue = 0, ExcludeAborted = true },
                    Source = new LastZinsaufwand(d)
                };
                ini.AddResult(rq);

                // The normalised overdraft figures also compute quantiles and keep aborted runs,
                // counting them at 0.
                rq = new ResultRequest(d.id + "_NormUebInanspruchnahme", ini.Competence)
                {
                    Field = { MitMittelwert = true, MitQuantilen = true, AbortedValue = 0, ExcludeAborted = false },
                    Source = new LastNormUebInanspruchnahme(d, maxueberobergrenze)
                };
                ini.AddResult(rq);

                rq = new ResultRequest(d.id + "_NormUebZinsaufwand", ini.Competence)
                {
                    Field = { MitMittelwert = true, MitQuantilen = true, AbortedValue = 0, ExcludeAborted = false },
                    Source = new LastNormUebZinsaufwand(d, maxueberobergrenze)
                };
                ini.AddResult(rq);
            }
            // Totals over all credits, read from the per-thread actions rather than from single
            // Dispos.
            rq = new ResultRequest("DispoInanspruchnahme", ini.Competence)
            {
                Field = { MitMittelwert = true, MitQuantilen = false, AbortedValue = 0, ExcludeAborted = true },
                Source = new MyDispoInanspruchnahnme(this)
            };
            ini.AddResult(rq);
            rq = new ResultRequest("DispoZinsaufwand", ini.Competence)
            {
                Field = { MitMittelwert = true, MitQuantilen = false, AbortedValue = 0, ExcludeAborted = true },
                Source = new MyDispoZinsaufwand(this)
            };
            ini.AddResult(rq);
        }
        #endregion

        public IEnumerable<Dispo> Dispos {
            get {
                return m_Dispo;
            }
        }

        /// <summary>
        /// Holds the last compiled formula template. Once it is non-null, Initialize no longer adds
        /// templates.
        /// </summary>
        private PropertyFormulaTemplate pvt;
    }
}
