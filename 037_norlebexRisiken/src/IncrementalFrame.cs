/*
 * Builds the simulation setup for the one-year incremental frame. CreateSetup starts from the base
 * setup, attaches the simulation template and the prior periods drawn from the document's annual
 * statements, and stores the document in the setup context. It then creates the alternatives
 * before registering a fixed sequence of components, and finishes by calling CreateComponents once
 * every component has been added.
 */
using System.Windows.Forms;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Framework;
using Evdavik.Sim;
using Evdavik.Framework.Simulation;
using Evdavik.Services;
using Evdavik.DropZone;
// using Evdavik.Logging;
using teldarel.MJPlanung;
// using Evdavik.Summary;
// using Evdavik.Excel;
// using Evdavik.Documents.Persistence;
using teldarel;
using teldarel.data;
using Evdavik.Properties;

namespace norlebex.Risiken
{
    /// <summary>
    /// Frame für einjährige Simulation (inkrementelle Simulation).
    /// </summary>
    [Evdavik.Infrastructure.Attributes.Frame("Incremental", "InkrementelleSimulation")]
    public class IncrementalFrame : EinjahresFrame
    {
        public override SimSetup CreateSetup(IDocument doc, SimSettings opt)
        {
            // The wrapped document supplies the annual statements used for the prior periods, and
            // both it and the raw document are put into the context.
            var document = new RDoc(doc);

            /////////////////// Setup
            var result = base.CreateSetup(opt);
            var sim = _GlobalTemplates.GlobalTemplates(Central.Instance).simtemplate;
            // The same template is passed for both arguments.
            result.SetTemplate(sim, sim);

            // Prior periods come from the "simulation" sequence over the document's annual
            // statements, built with the read-only template.
            result.PrevPeriods = new teldarel.data.JAROSequenceAlternativeManager("simulation", document.Jahresabschluesse.ItemArray, _GlobalTemplates.GlobalTemplates(Central.Instance).istreadonlytemplate).Sequence.AsArray1();

            result.Context.Set(Ctx.RDoc, document);
            result.Context.Set(Ctx.Document, doc);
            // The set key "PU" matches the key given to the JitterComponent further down.
            result.Context.Set(Ftx.Planungsunsicherheiten, CreateSchwankungsSet("PU"));

            //Alternativen des Simulators erstellen.
            //Es müssen schon hier die PreSim und PostSim erstellt werden, weil Module die SideMultiply Effects vor dem FirstCalculator deklarieren.
            CreateAlternativen(doc, 1, result);

            //FluctuationComponent
            result.AddComponent(new FluctuationComponent { name = "Fluctuation" });

            //Jitter Component
            result.AddComponent(new norlebex.Jitter.JitterComponent(1, "PU") { name = "Jitter" });


            //RisikoSimulatorComponent
            result.AddComponent(new RisikoSimulatorComponent(true, new RiskConverterMitWirkung(Central.Instance)) { name = "RisikoSimulator" });

            //PlanschwankungsComponent
            result.AddComponent(new PlanschwankungenComponent(true)
            {
                name = "Schwankungen"
            });

            //Komponenten für 1-Jahr-Analyse
            result.AddComponent(new FinanzratingResultsComponent() { name = "FRResults" });
        
            result.AddComponent(new CockpitResultsComponent() { name = "CockpitResults" });

            //SelfMultiplyComponent
            result.AddComponent(new OneForAllComponent(new Evdavik.Sim.EffectSelfMultiply()) { name = "SelfMultiply" });

            // Either branch registers exactly one component named "Normalizer"; the flag only
            // picks which implementation it is.
            if (nonormalization)
            {
                result.AddComponent(new OneForAllComponent(new NoNormalizer()) { name = "Normalizer" });
            }
            else
            {
                result.AddComponent(new GeneralNormalizerComponent { name = "Normalizer" });
            }
            result.AddComponent(new AllResultsComponent() { name = "AllResults" });
            result.AddComponent(new SimpleConditionComponent() { name = "SimpleConditions" });
            result.AddComponent(new LiquiditaetResultsComponent() { name = "LiquiditaetResult" });

            // This runs after every AddComponent call, so all of the components above are
            // registered before it.
            result.CreateComponents();

           return result;
        }

    }

}
