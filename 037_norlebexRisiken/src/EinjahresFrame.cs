/*
 * Builds a single-year simulation from a document. CreateSetup wraps the document, sets the
 * simulation template and checks periods. It turns the document's statements into previous periods
 * and stores the document and the fluctuation set in the context. It then adds one alternative and
 * a fixed chain of components before creating them. The fluctuation set comes from the catalog's
 * effect definition. OrgPeriodsToSimPeriods fills each simulation slot with copied periods,
 * extended by successors.
 */
using System.Collections.Generic;
using System.Linq;
using teldarel.data;
using teldarel.MJPlanung;
using Evdavik;
using Evdavik.Aggr;
// using Evdavik.Aggr.CustomFormulas;
using Evdavik.Documents;
using Evdavik.Framework.Simulation;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Services;
using norlebex.Jitter;

namespace norlebex.Risiken
{
    [Evdavik.Infrastructure.Attributes.Frame("SingleYear", "Einjahressimulation")]
    public class EinjahresFrame : AggregationFrame
    {
        /// <summary>
        /// When set, CreateSetup adds a normalizer built on NoNormalizer in place of the general
        /// normalizer component.
        /// </summary>
        public bool nonormalization;

        /// <summary>
        /// Only the first plan statement is used, so an empty plan list makes the index access
        /// fail. It is copied into a new alternative, appended after the previous periods set up in
        /// CreateSetup, and the sequence is passed to AddAlternative with 1.
        /// </summary>
        public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
        {
            teldarel.data.Jahresabschluss firstja = doc.PlanJahresabschluesse()[0];

            var simman = new JAAlternativeManager("SimCopy", firstja, null);

            var alt = simman.Alternative;

            var nseq = new JANewSequence(setup.PrevPeriods, new PropertyProvider[] { alt });
            setup.AddAlternative(1, nseq.Sequence2);
        }

        public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
        {
            // The earnings-before-tax result is added only when the base results were created.
            if (!base.CreateResults(context, ini))
            {
                return false;
            }
            ini.ResultInitializer.AddResult("ErgebnisVorSteuer", ini);
            return true;
        }
  

        /// <summary>
        /// Overridable hook; CreateSetup calls it after the fluctuation and jitter components, so a
        /// replacement keeps that position in the component order.
        /// </summary>
        protected virtual void CreateRisikoSimulator(SimSetup setup)
        {
            setup.AddComponent(new RisikoSimulatorComponent(true, new RiskConverterMitWirkung(Central.Instance)) { name = "RisikoSimulator" });
        }

        protected override SimBase2 CreateSimulator(SimSetup setup)
        {
            return new SimBase2(setup);
        }

        public static FluctuationSet CreateSchwankungsSet(string name = "PU")
        {
            return new FluctuationSet(name, Fluctuations());
        }

        /// <summary>
        /// Reads the catalog when enumerated, not when called. A fluctuation with a share entry
        /// whose ShareOf equals its name ID becomes a shared fluctuation carrying that share's
        /// varanteile; otherwise it becomes a simple one. Only the first matching share counts.
        /// </summary>
        private static IEnumerable<IFluctuation> Fluctuations()
        {
            WirkungsDefinition wd = Central.Instance.Catalog().JAConfig().Wirkungsdefinition;
            foreach (SchwankungsDefinition item in wd.schwankungen)
            {
                BaseDefinition<Fluct> definition = item;
                var share = wd.Shares.FirstOrDefault(x => x.ShareOf == definition.name.ID);
                IEnumerable<IInfluence> influences = item.wirkungen.Select(x => new SingleInfluence(x));
                if (share != null)
                {
                    yield return new SharedSchwankung(definition.name, definition.CurrentLabel, influences, item.BelowZero, share.varanteile);
                }
                else
                {
                    yield return new SimpleSchwankungBZ(definition.name, definition.CurrentLabel, influences, item.BelowZero);
                }
            }
        }

        public override SimSetup CreateSetup(IDocument doc, SimSettings opt)
        {
            var rdoc = new RDoc(doc);

            //Simulationsumgebung wird aufgebaut    
            SimSetup setup = base.CreateSetup(opt);
            // the simulated statements use the simulation template of the JA configuration
            var sim = Central.Instance.GlobalTemplates().simtemplate;
            setup.SetTemplate(sim, sim);
            CheckPeriods(doc);
            // CreateAlternativen reads PrevPeriods, so this assignment must come before that call.
            setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", rdoc.Jahresabschluesse.ItemArray, Central.Instance.GlobalTemplates().istreadonlytemplate).Sequence.AsArray1();

            setup.Context.Set<IRDoc>(Ctx.RDoc, rdoc);
            setup.Context.Set<IDocument>(Ctx.Document, doc);
            // The set's name, PU, is the same name given to the jitter component below.
            setup.Context.Set<FluctuationSet>(Ftx.Planungsunsicherheiten, CreateSchwankungsSet("PU"));
            setup.AddComponent(new CustomFormulaComponent());

            CreateAlternativen(doc, 1, setup);

            setup.AddComponent(new FluctuationComponent { name = "Fluctuation" });
            setup.AddComponent(new JitterComponent(1, "PU") { name = "Jitter" });
            CreateRisikoSimulator(setup);
            setup.AddComponent(new PlanschwankungenComponent(true) { name = "Schwankungen" });
            setup.AddComponent(new FinanzratingResultsComponent { name = "FRResults" });
            setup.AddComponent(new CockpitResultsComponent { name = "CockpitResults" });
            setup.AddComponent(new OneForAllComponent(new EffectSelfMultiply()) { name = "SelfMultiply" });
            if (nonormalization)
            {
                setup.AddComponent(new OneForAllComponent(new NoNormalizer()) { name = "Normalizer" });
            }
            else
            {
                setup.AddComponent(new GeneralNormalizerComponent { name = "Normalizer" });
            }
            setup.AddComponent(new AllResultsComponent { name = "AllResults" });
            setup.AddComponent(new SimpleConditionComponent { name = "SimpleConditions" });
            // Custom conditions are added only when the document holds that member, so Get is not
            // reached for a missing entry.
            if (doc.Member.ContainsKey(Custom.Condition.ID))
            {
                CustomConditionList conditions = doc.Get<CustomConditionList>(Custom.Condition);
                setup.AddComponent(new CustomConditionComponent(conditions) { name = "CustomCondition" });
            }
            setup.AddComponent(new LiquiditaetResultsComponent { name = "LiquiditaetResult" });

            // Called once every component has been added.
            setup.CreateComponents();
            return setup;
        }

        /// <summary>
        /// For each simulation slot, the original periods are copied with template t. If the
        /// alternative needs more periods than exist, the remaining slots are successors, each made
        /// from the slot before. With 2 originals and Periods 4, slots 2 and 3 are successors.
        /// </summary>
        public override void OrgPeriodsToSimPeriods(Alternative w, ProviderTemplate t, SimulationContext context)
        {
            for (var i = 0; i < w.simperiods.GetLength(0); i++)
            {
                var newgen = new teldarel.data.Jahresabschluss[w.Periods];
                var seq = new JASequenceAlternativeManager("SimBuf", w.orgperiods.Cast<teldarel.data.Jahresabschluss>(), 0, t).Sequence;

                // gen and newgen are the same array, so successors written through newgen end up
                // in what is stored in simperiods.
                var gen = newgen;
                seq.CopyTo(gen,w.orgperiods.Length);

                if (w.Periods > w.orgperiods.Length)
                {
                    for (var j = w.orgperiods.Length; j < w.Periods; j++)
                    {
                        newgen[j] = new JASuccessorManager("SumBuf-Nachfolger", newgen[j - 1]).Successor; //Nachfolger erstellen
                    }
                }

                w.simperiods[i] = gen;
            }
        }
    } //end class 
} //end namespace
