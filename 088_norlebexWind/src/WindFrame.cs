using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Fluctuation;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;
using norlebex.IZ;
using norlebex.Risiken;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Wind
{
  /// <summary>
  /// Simulation of the wind park (member "NORLEBEX.Wind"): one alternative over the park's plan years, the document's risk
  /// factors (Wind_X, Strompreis_X and the cost groups' price factors), the park's draws, payments and rates (WindComponent).
  /// </summary>
  [Frame("Wind", "Windpark-Simulation")]
  public class WindFrame : AggregationFrame
  {
    public override SimBase2 CreateSimulator(IDocument doc, Evdavik.Framework.Simulation.SimSettings opt)
    {
      var rdoc = new RDoc(doc);
      var park = (Windpark)doc["NORLEBEX.Wind"];
      var setup = CreateSetup(opt);
      setup.SetTemplate(GlobalTemplates.Templates.simtemplate, GlobalTemplates.Templates.simtemplate);
      CheckPeriods(doc);
      setup.PrevPeriods = new JAROSequenceAlternativeManager("simulation", rdoc.Jahresabschluesse.ItemArray, GlobalTemplates.Templates.istreadonlytemplate).Sequence.AsArray1();
      setup.Context.Set<IRDoc>(Ctx.RDoc, rdoc);
      setup.Context.Set<IDocument>(Ctx.Document, doc);
      setup.Context.Set(Ftx.Planungsunsicherheiten, EinjahresFrame.CreateSchwankungsSet("PU"));

      CreateAlternativen(doc, park.MaxYears, setup);

      setup.AddComponent(new FluctuationComponent { name = "Fluctuation" });
      setup.AddComponent(new RFComponent(park.MaxYears) { name = "RF" });
      setup.AddComponent(new WindComponent { name = "Wind" });
      setup.AddComponent(new AllResultsComponent { name = "AllResults" });
      setup.CreateComponents();
      return CreateSimulator(setup);
    }

    /// <summary>The plan statements, followed by successors of the last one up to <paramref name="years"/>.</summary>
    public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
    {
      var plan = doc.PlanJahresabschluesse().ItemArray.ToList();
      while (plan.Count < years) plan.Add(new JASuccessorManager("Advance", plan[plan.Count - 1]).Successor);
      JASequenceExtension.AddAlternative(setup, years, new JANewSequence(setup.PrevPeriods, plan.Take(years)).Sequence2);
    }

    /// <summary>Each thread simulates copies of the statements chained to their previous years (as the single-year frame).</summary>
    public override void OrgPeriodsToSimPeriods(Alternative alt, ProviderTemplate t, SimulationContext context)
    {
      for (int r = 0; r < alt.simperiods.GetLength(0); r++)
      {
        var ja = new Jahresabschluss[alt.Periods];
        new JASequenceAlternativeManager("SimBuf", alt.orgperiods.Cast<Jahresabschluss>(), 0, t).Sequence.CopyTo(ja, alt.orgperiods.Length);
        for (int j = alt.orgperiods.Length; j < alt.Periods; j++)
          ja[j] = new JASuccessorManager("SimBuf-Nachfolger", ja[j - 1]).Successor;
        alt.simperiods[r] = ja;
      }
    }
  }

  /// <summary>
  /// The park's effects: its draws and each year's payment (WindparkEffect), the year's DCF (requested each year) and, in the last year (the internal
  /// rate reads every year's payment), the internal rate, present value and Baldwin rate at the rates of "Interner Zins" (035),
  /// requested as the run's results (period 0, with their histograms) that the report ZinsErgebnisWind reads and charts.
  /// </summary>
  public class WindComponent : SimComponent
  {
    WindparkEffect m_park;
    DCFEffect m_dcf;
    IZEffect m_iz;

    public override void CreateComponent(SimSetup setup)
    {
      var doc = setup.Context.Get<IDocument>(Ctx.Document);
      var zins = doc.Get(IZExtension.Data);
      var ssh = new SimSzenarioHolder((Windpark)doc["NORLEBEX.Wind"]);
      m_park = new WindparkEffect(ssh);
      m_dcf = new DCFEffect(ssh, zins.Diskontzins);
      m_iz = new IZEffect(ssh, zins.Diskontzins, zins.Habenzins, zins.Sollzins);
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
      ini.AddEffect(m_park);
      ini.AddEffect(m_dcf);
      ini.ResultInitializer.AddResult(new ResultRequest("DCFYear", ini) { Field = { MitVerteilung = true } });
      if (ini.Period != ini.Parent.Periods - 1) return;
      ini.AddEffect(m_iz);
      foreach (var name in new[] { "InternerZins", "Barwert", "BaldwinZins" })
        ini.ResultInitializer.AddResult(new ResultRequest(name, new Competence(0, ini.Alternative)) { Field = { MitVerteilung = true } });
    }
  }

  /// <summary>
  /// Registers the scenario drawn each loop ("Szenario", by the scenarios' weights) and the investment sum ("Investitionssumme"),
  /// then (after the risk factors) the park's capacity and cost groups; each year's action writes the year's payment
  /// "BewertZahlung": turnover less costs of the drawn scenario. Ranked before the DCF and internal rate, which read it.
  /// </summary>
  public class WindparkEffect : Effect
  {
    readonly SimSzenarioHolder m_ssh;
    Int<Dispenser> m_szenario;

    public WindparkEffect(SimSzenarioHolder ssh)
    {
      m_ssh = ssh;
      Rank = 100;
    }

    public override void Initialize(Initializer ini)
    {
      if (ini.action == IniAction.Register)
      {
        var park = m_ssh.Park;
        // sections of the positive weights, each starting at the sum of the weights before it
        var weights = park.Szenarien.Select((s, i) => (w: s.wkt, i)).Where(x => x.w > 0).ToList();
        double sum = weights.Sum(x => x.w), start = 0;
        var sections = new List<SchadensverteilungDiskret.Section>();
        foreach (var (w, i) in weights) { sections.Add(new SchadensverteilungDiskret.Section(start / sum, i)); start += w; }
        IDistribution szenario = sections.Count > 1 ? new SchadensverteilungDiskret(sections.ToArray()) : (IDistribution)new Constant(sections.Count == 1 ? sections[0].value : 0);
        m_szenario = ini.destiny.RegisterA(new GenericAllocator(szenario), Destiny.Drawing.PerLoop, "Szenario");
        ini.destiny.RegisterA(new Constant(park.Investitionssumme), Destiny.Drawing.PerLoop, "Investitionssumme");
      }
      else if (ini.action == IniAction.Destiny)
        m_ssh.Register(m_szenario, ini.destiny);
    }

    public override IAction CreateStagedAction(ActionCreateParam param)
    {
      if (param.stage == StageID.regular) return new WindparkAction(new Competence(param.period, -1, param.thread), m_szenario, m_ssh.szenarien);
      return null;
    }

    public override void Dump(System.CodeDom.Compiler.IndentedTextWriter writer)
    {
    }

    public override string Description => "Windpark: Umsatz - Kosten";

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);
      ep.Add("BewertZahlung", op.rw);
    }
  }

  public class WindparkAction : IAction
  {
    readonly Competence m_competence;
    readonly Int<Dispenser> m_szenario;
    readonly SimSzenario[] m_szenarien;
    IPropertyAccessor<double> m_zahlung;

    public WindparkAction(Competence competence, Int<Dispenser> szenario, SimSzenario[] szenarien)
    {
      m_competence = competence;
      m_szenario = szenario;
      m_szenarien = szenarien;
    }

    public ICompetence Competence => m_competence;

    public void Action(ActionParameter param)
    {
      var year = m_szenarien[(int)param.CurrentPoll[m_szenario]].szenarioyears[param.Period];
      param.simperiod[m_zahlung] = year.Umsatz.Compute(param) - year.Kosten.Compute(param);
    }

    public void Initialize(ActionParameter param)
    {
      m_zahlung = param.SimTemplate.SafeAccessorOf<double>("BewertZahlung");
    }
  }
}
