namespace norlebex.Immo.Simulation
{
  public class ImmoComponent : Evdavik.Sim.SimComponent
  {
    private ImmoEffect m_effect;

    public override void CreateComponent(Evdavik.Sim.SimSetup setup)
    {
      // The document part is looked up under the "NORLEBEX.IMMO" key; the effect is built once
      // here and the same instance is reused for every alternative period in CreateEffects.
      var wdoc = new Evdavik.Documents.SafeWrap<ImmoDoc>(setup.Context.Get<Evdavik.Documents.IDocument>(Evdavik.Aggr.Ctx.Document), "NORLEBEX.IMMO");
      this.m_effect = new ImmoEffect(wdoc.Content, setup.Context.Get<norlebex.Risikofaktor.IThreadedFaktoreninventar>(norlebex.Risikofaktor.RF.TFI));
    }

    public override void CreateEffects(Evdavik.Sim.SimSetup setup, Evdavik.Sim.AlternativePeriod ini)
    {
      ini.AddEffect(new InBankruptEffect());
      ini.AddEffect(m_effect);

      var ac = setup.Context.Get<Evdavik.Documents.IDocument>(Evdavik.Aggr.Ctx.Document).Get<Evdavik.Aggr.ACParam>(Evdavik.Aggr.SimResult.AC);
      // Two-in-one results are only added when an abort condition is set, one per request already
      // registered at this point.
      if (!ac.IsAbortEmpty)
      {
        foreach (var rq in ini.ResultInitializer.Requests)
        {
          ini.AddResult(new Evdavik.Aggr.TwoInOneResult(rq.Name, ac.AbortCondition));
        }
      }
    }

  }
}
