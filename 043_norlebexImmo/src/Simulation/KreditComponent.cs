/*
 * Builds the credit effects of every alternative once in CreateComponent and hands them out per
 * alternative in CreateEffects. For each alternative, a credit effect, an asset-sale effect, an
 * emergency effect and, when an abort condition is set, a bankruptcy effect share one credit
 * stock. Only alternative 0 also registers results: per-credit remaining debt, loss and
 * expected-loss figures, one figure per priority, and totals for the distressed-sale and
 * asset-sale positions. RegisterRFQ reads the effects of alternative 0, so it depends on
 * CreateComponent having filled kredite.
 */
namespace norlebex.Immo.Simulation
{
  using System.Collections.Generic;
  using System.Linq;
  using norlebex.KreditSpiegel;
  using norlebex.Risikofaktor;
  using Evdavik.Aggr;
  using Evdavik.BaseData;
  using Evdavik.Destiny;
  using Evdavik.DropZone;
  using Evdavik.Properties;
  using Evdavik.Sim;
  using norlebex.Risiken;

  public class KreditComponent : SimComponent
  {
    protected List<IEnumerable<Effect>> kredite;

    public override void CreateComponent(SimSetup setup)
    {
      var kd = setup.Context.Get<KreditDoc>(KS.KreditDoc);
      var doc = setup.Context.Get<IDocument>(Ctx.Document);
      // Unique IDs are assigned before the credit effects of any alternative are created.
      kd.kreditinventar.CreateUniqueIDs(1);
      kredite = new List<IEnumerable<Effect>>();
      // Every alternative is built, so kredite has one entry per alternative and CreateEffects indexes it by
      // ini.Alternative.
      for (int i = 0; i < setup.Alternative.Count(); i++)
        kredite.Add(CreateEffectKredit(setup.Context, i, setup.Alternative[i].PeriodCount));
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
      ini.AddEffect(kredite[ini.Alternative].ToArray());

      // Assetsales nur für Originalsimulation
      if (ini.Alternative == 0)
      {
        var ac = setup.Context.Get<IDocument>(Ctx.Document).Get<ACParam>(SimResult.AC);
        // When no abort condition is set, null is passed on as the condition of the combined
        // results.
        RegisterRFQ(ini.ResultInitializer, ac.IsAbortEmpty ? null : ac.AbortCondition, ini);

        // NotVKW
        ResultRequest rq1 = new ResultRequest("Notverkehrswert", ini);
        rq1.Source = new ImmoValueSource("Notverkehrswert");
        // Mean and quantile are added to whatever result types the request already carries.
        rq1.Field.Results |= ResultType.Mittelwert | ResultType.Quantil;
        ini.ResultInitializer.AddResult(rq1);

        // AssetSales
        rq1 = new ResultRequest("AssetSales", ini);
        rq1.Source = new ImmoValueSource("AssetSales");
        rq1.Field.Results |= ResultType.Mittelwert | ResultType.Quantil;
        ini.ResultInitializer.AddResult(rq1);

        // EmergencyEstateSale
        rq1 = new ResultRequest("EmergencyEstateSale", ini);
        // Unlike the ImmoValueSource used above, BankruptValueSource yields 0 in the regular stage
        // and in aborted periods whose stage period is 0.
        rq1.Source = new BankruptValueSource("EmergencyEstateSale");
        rq1.Field.Results |= ResultType.Mittelwert | ResultType.Quantil;
        ini.ResultInitializer.AddResult(rq1);

        // EmergencyAssetSales
        rq1 = new ResultRequest("EmergencyAssetSales", ini);
        rq1.Source = new BankruptValueSource("EmergencyAssetSales");
        rq1.Field.Results |= ResultType.Mittelwert | ResultType.Quantil;
        ini.ResultInitializer.AddResult(rq1);
      }
    }

    protected IEnumerable<Effect> CreateEffectKredit(SimulationContext context, int Alternative, int years)
    {
      var setup = context.Get<SimSetup>(Ctx.Setup);
      var kd = context.Get<KreditDoc>(KS.KreditDoc);
      var eft = new ImmoEffectKredite(setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI));
      var xeffs = kd.SimKredite(eft, years, Alternative);
      // Without simulated credits, the asset-sale and emergency effects are still added, built
      // with no credits and no sales.
      if (xeffs == null)
        return new Effect[]{
                      new RFQEffect(null, null),
                      new EmergencyEffect(null, null)
        };

      var wdoc = new SafeWrap<AssetSales>(kd.doc, "NORLEBEX.AssetSales");
      var credits = CreditStock.CreateStock(kd);
      // Each configured sale position gets its abschlag distribution, and Notverkehrswert is
      // appended with a constant zero distribution.
      var assetsale = new RFQEffect(credits, wdoc.Content.sales.Select(x => new RFQAction.AssetSale(x.position, x.abschlag.CreateDistribution())).Union(new RFQAction.AssetSale[] { new RFQAction.AssetSale("Notverkehrswert", Constant.Zero) }).ToArray());
      // The emergency sales use the same positions, each with its dauer distribution, and have no
      // Notverkehrswert entry.
      var emergency = new EmergencyEffect(credits, wdoc.Content.sales.Select(x => new EmergencyAction.AssetSale(x.position, x.dauer.CreateDistribution())).ToArray());
      
      Effect abort = null;
      var ac = setup.Context.Get<IDocument>(Ctx.Document).Get<ACParam>(SimResult.AC);
      // The bankruptcy effect exists only if an abort condition is set; otherwise it is left out.
      if (ac != null && !ac.IsAbortEmpty)
        abort = new EffectBankrupt(ac.AbortCondition, credits);

      // Create is given the simulated credits after the other effects are built; the Where clause
      // drops the bankruptcy effect when it was not made.
      eft.Create(xeffs);
      return new Effect[]
            {
                eft,
                assetsale,
                emergency,
                abort
            }.Where(x => x != null);
    }

    public void RegisterRFQ(ResultInitializer ini, string AbortCondition, AlternativePeriod ay)
    {
      // Only the effects of alternative 0 are searched; with no RFQ effect or no credit stock, no
      // results are registered.
      var kreditrq = kredite[0].FirstOrDefault(x => x is RFQEffect) as RFQEffect;
      if (kreditrq != null && kreditrq.credits != null)
      {
        foreach (var credit in kreditrq.credits)
        {
          // Each credit yields five requests, named by its position name plus _Rest, _RestMax,
          // _Ausfall, _RFQ and _ExpectedLoss. Each one excludes aborted runs with 0 as the aborted
          // value and is also registered on the alternative period, paired with the abort
          // condition.
          ResultRequest rq = new ResultRequest(credit.positionname + "_Rest", ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          rq.Source = new PropertyValueSource(credit.positionname + "_Rest");
          ini.AddResult(rq);
          ay.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, AbortCondition));

          rq = new ResultRequest(credit.positionname + "_RestMax", ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          rq.Source = new PropertyValueSource(credit.positionname + "_RestMax");
          ini.AddResult(rq);
          ay.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, AbortCondition));

          rq = new ResultRequest(credit.positionname + "_Ausfall", ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          rq.Source = new PropertyValueSource(credit.positionname + "_Ausfall");
          ini.AddResult(rq);
          ay.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, AbortCondition));

          // Unlike the others, this request sets ReverseNiveau and gets no source here.
          rq = new ResultRequest(credit.positionname + "_RFQ", ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          rq.Field.ReverseNiveau = true;
          ini.AddResult(rq);
          ay.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, AbortCondition));

          rq = new ResultRequest(credit.positionname + "_ExpectedLoss", ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          // Through BankruptValueSource, expected loss counts only in non-regular stages whose
          // stage period is not zero.
          rq.Source = new BankruptValueSource(credit.positionname + "_ExpectedLoss");
          ini.AddResult(rq);
          ay.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, AbortCondition));
        }

        // Each credit priority gets one request named by its MinAbschlagName; these requests are
        // added only to the result initializer and are not paired with the abort condition.
        var skps = new SimKreditPriorities(kreditrq.credits);
        foreach (var skp in skps.skp)
        {
          ResultRequest rq = new ResultRequest(skp.MinAbschlagName, ini.Competence);
          rq.Field.MitMittelwert = rq.Field.MitQuantilen = true;
          rq.Field.AbortedValue = 0;
          rq.Field.ExcludeAborted = true;
          ini.AddResult(rq);
        }
      }
    }

    /// <summary>
    /// Reads a double property for results, but yields 0 in the regular stage and in aborted
    /// periods whose StagePeriod is 0; in every other case it reads the property.
    /// </summary>
    public class BankruptValueSource : IValueSource<double>
    {
      protected string m_fieldname;
      protected IPropertyAccessor<double> m_templateindex;

      public BankruptValueSource(string fieldname)
      {
        m_fieldname = fieldname;
      }


      public double GetValue(ActionParameter param)
      {
        if (param.Stage == StageID.regular || (param.Stage == StageID.aborted && param.alt.Abort.StagePeriod(param.Period) == 0))
          return 0;
        else
          return m_templateindex[param.simperiod];
      }

      public void Initialize(ActionParameter param)
      {
        m_templateindex = param.SimTemplate.AccessorOf<double>(m_fieldname);
      }

      public void Claim(EffectedPositions ep)
      {
        ep.Add(m_fieldname, op.SET);
      }

      public IValueSource<double> Clone()
      {
        return new BankruptValueSource(m_fieldname);
      }


      public string Name
      {
        get { return m_fieldname; }
      }
    }
  }
}
