using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Sim;
using norlebex.UWert;
using teldarel.data;

namespace norlebex.Immo.Simulation
{
  public partial class ImmoFrame
  {
    /// <summary>
    /// One alternative over the simulated years: the plan statements, followed by successors of the last one up to
    /// <paramref name="years"/>; the simulated statements use the simulation template of the JA configuration.
    /// </summary>
    public override void CreateAlternativen(IDocument doc, int years, SimSetup setup)
    {
      var sim = Evdavik.Services._GlobalTemplates.GlobalTemplates(Central.Instance).simtemplate;
      setup.SetTemplate(sim, sim);
      var template = setup.PrepareTemplate.TemporaryTemplate;
      var plan = new JASequenceAlternativeManager("SimCopy", new UWDocument(doc).Planungen, 0, template);
      System.Collections.Generic.IEnumerable<Jahresabschluss> seq = plan.Sequence;
      if (plan.Sequence.Count() < years)
      {
        // the years after the plan follow as successors of the last plan year
        var itd = plan.Sequence.Last();
        for (int y = plan.Sequence.Count(); y < years; y++)
          itd = new JASuccessorManager("Advance", itd).Successor;
        seq = ((JASuccessorManager)itd.JAManager).ExtendedSequence(years);
      }
      JASequenceExtension.AddAlternative(setup, years, new JANewSequence(setup.PrevPeriods, seq.Take(years)).Sequence2);
    }

    /// <summary>
    /// Each thread simulates copies of the statements chained to their previous years (as the single-year frame):
    /// the original periods, then successors up to the simulated years.
    /// </summary>
    public override void OrgPeriodsToSimPeriods(Alternative alt, Evdavik.Properties.ProviderTemplate t, SimulationContext context)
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

  public partial class ImmoBase
  {
    /// <summary>The bankruptcy action (EffectBankrupt) moves an insolvent run to the aborted stage, so the stage is registered first.</summary>
    protected override void OnBeforeInit(Effect.Initializer ini)
    {
      base.OnBeforeInit(ini);
      ini.StageManager.Register(StageID.aborted);
    }
  }
}
