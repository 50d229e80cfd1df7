/*
 * Simulation component that turns interest-rate instruments attached to loans into derivative
 * objects. At creation it walks every member of the "Derivate" bundle from the context. It
 * replaces collars, swaptions and swaps grouped under a loan with EUR derivative wrappers built
 * from the loan's current schedule, the rate parameters and the threaded factor inventory. For
 * each alternative period, CreateEffects adds every Derivat in that alternative's bundle entry as
 * an effect and skips other objects.
 */
using System;
using Evdavik.Sim;
using norlebex.Risikofaktor;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
  public class DerivateComponent : SimComponent
  {
    int MaxYears;

    public override void CreateComponent(SimSetup setup)
    {
      KreditDoc doc = setup.Context.Get<KreditDoc>(KS.KreditDoc);

      InstrumentenBuendel mixe = (InstrumentenBuendel)setup.Context["Derivate"];
      // MaxYears is stored before SimulationsDerivate runs, because each wrapper it builds
      // receives this value.
      MaxYears = setup.MaxPeriods;

      SimulationsDerivate(mixe, doc, setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI), doc.Planungen);
    }

    public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
    {
      InstrumentenBuendel mixe = (InstrumentenBuendel)setup.Context["Derivate"];

      if (mixe[ini.Alternative] != null)
        foreach (object dito in mixe[ini.Alternative].Instrumente)
        {
          norlebex.Risikofaktor.Derivat d = dito as norlebex.Risikofaktor.Derivat;

          if (d != null)
            ini.AddEffect(d);
        }
    }

    protected void SimulationsDerivate(InstrumentenBuendel mixe, KreditDoc kdoc, norlebex.Risikofaktor.IThreadedFaktoreninventar rf, teldarel.data.Jahresabschluesse pl)
    {
      ZinsParam zp = new ZinsParam(kdoc.faktoreninventar, pl);

      foreach (InstrumentenBuendel.Mix m in mixe)
        foreach (InstrumentenBuendel.MixMember memb in m.Member)
        {
          BaseKredit kr = memb.group as BaseKredit;

          if (kr != null)
          {
            BaseInstrument bi = memb.member as BaseInstrument;
            if (bi != null)
            {
              // Members of other instrument types, or members not grouped under a loan, are left
              // unchanged.
              if (bi is ZinsCollar zc)
              {
                memb.Replace(new ZinsDerivatEUR(kr.Kreditphasen, zc, zp, rf, MaxYears));
              }
              else if (bi is Swaption sw)
              {
                memb.Replace(new SwaptionDerivatEUR(kr.Kreditphasen, sw, zp, rf, MaxYears));
              }
              else if (bi is Swap sp)
              {
                memb.Replace(new SwapDerivatEUR(kr.Kreditphasen, sp, zp, rf, MaxYears));
              }
            }
          }
        }
    }
  }
}
