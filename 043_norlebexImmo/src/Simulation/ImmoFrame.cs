/*
 * Builds the real-estate simulator from a document. It fills the shared setup context with the
 * document, risk, credit and fluctuation data, derives the growth phase length and creates the
 * alternatives. It then registers the components in a fixed order before CreateComponents runs
 * them. The context and the alternatives must be in place first, because components read them
 * while they are created. After results are set up, requests without a source that match a
 * template property are read through ImmoValueSource.
 */
namespace norlebex.Immo.Simulation
{
  using norlebex.KreditSpiegel;
  using norlebex.Risiken;
  using norlebex.Risikofaktor;
  using norlebex.UWert;
  using Evdavik;
  using Evdavik.Algebra;
  using Evdavik.Aggr;
  using Evdavik.BaseData;
  using Evdavik.Destiny;
  using Evdavik.DropZone;
  using Evdavik.Fluctuation;
  using Evdavik.Properties;
  using Evdavik.Sim;

  [Frame("ImmoFrame", "Immobilien Simulation")]
  public partial class ImmoFrame : AggregationFrame
  {
    public override SimBase2 CreateSimulator(IDocument doc, Evdavik.Framework.Simulation.SimSettings opt)
    {
      var setup = this.CreateSetup(opt);
      CheckPeriods(doc);
      
      var eft = new teldarel.data.JAROSequenceAlternativeManager("simulation", doc.Get<teldarel.data.Jahresabschluesse>(teldarel.data.JA.ISTJAHRESABSCHLUESSE).ItemArray, teldarel.data.GlobalTemplates.Templates.istreadonlytemplate);

      // The periods before the simulation come from the annual statements stored under
      // JA.ISTJAHRESABSCHLUESSE.
      setup.PrevPeriods = eft.Sequence.AsArray1();
      setup.Context.Set<IRDoc>(Ctx.RDoc, new RDoc(doc));
      setup.Context.Set<IDocument>(Ctx.Document, doc);
      setup.Context.Set<KreditDoc>(KS.KreditDoc, new KreditDoc(doc));
      setup.Context.Set<FluctuationSet>(Ftx.Planungsunsicherheiten, EinjahresFrame.CreateSchwankungsSet("PU"));

      var bdoc = (ImmoDoc)doc["NORLEBEX.IMMO"];
      var uwdoc = new UWDocument(doc);
      // Phase 1 covers the simulation years not taken by planning years, minus one further year;
      // for example, 10 simulation years and 3 plannings give 10 - 3 - 1 = 6.
      uwdoc.Wachstum.LaengePhase1 = bdoc.SimulationYears - uwdoc.Planungen.Length - 1;


      this.CreateAlternativen(doc, bdoc.SimulationYears, setup);

      setup.AddComponent(new RisikoSimulatorComponent(true, new RiskConverterMitWirkung(Central.Instance)) { name = "RisikoSimulator" });
      setup.AddComponent(new FluctuationComponent() { name = "Fluctuation" });
      setup.AddComponent(new PlanschwankungenComponent(false));
      setup.AddComponent(new RFComponent(bdoc.SimulationYears) { name = "RF" });
      setup.AddComponent(new RisikoprofilComponent() { name = "Risikoprofil" });
      
      setup.AddComponent(new OneForAllComponent(new EffectSelfMultiply()) { name = "SelfMultiply" });
      setup.AddComponent(new ImmoComponent() { name = "Immo" });
      setup.AddComponent(new KreditComponent());
      setup.AddComponent(new teldarel.MJPlanung.FinanzratingResultsComponent() { name = "FRResults" });
      setup.AddComponent(new ImmoNormalizerComponent() { name = "Normalizer" });
	  setup.AddComponent(new EarlyConditionComponent());
	  setup.AddComponent(new ImmoConditionComponent() { name = "SimpleConditions" });
	  // The custom condition component is added only when the document holds a custom condition
	  // list.
	  if (doc.Member.ContainsKey(Custom.Condition.ID))
	  {
		var clist = doc.Get<CustomConditionList>(Custom.Condition);
		setup.AddComponent(new CustomConditionComponent(clist) { name = "CustomCondition" });
	  }
      setup.AddComponent(new UWComponent(this) { name = "UW" });
      setup.AddComponent(new teldarel.MJPlanung.CockpitResultsComponent() { name = "Cockpit" });
      setup.AddComponent(new AllResultsComponent());

      setup.CreateComponents();
      return this.CreateSimulator(setup);
    }

    protected override SimBase2 CreateSimulator(SimSetup setup)
    {
      return new ImmoBase(setup);
    }

    public override bool CreateResults(SimulationContext context, AlternativePeriod ini)
    {
      // If the base setup fails, no sources are assigned and false is passed on.
      if (!base.CreateResults(context, ini))
        return false;

      var setup = context.Get<SimSetup>(Ctx.Setup);
      foreach (var rq in ini.ResultInitializer.Requests)
      {
        // A request keeps any source it already has; only unsourced names known to the prepare
        // template get an ImmoValueSource.
        if (rq.Source == null && setup.PrepareTemplate.SimTemplate.AccessorOf(rq.Name) != null)
          rq.Source = new ImmoValueSource(rq.Name);
      }

      return true;
    }
  }
}
