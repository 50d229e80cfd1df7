/*
 * Specializes the credit effect for the real-estate simulation. CreateKredit maps each base credit
 * to a bond, a liability or a plain credit, and CreateAction hands the fixed credits to
 * ImmoActionKredite. After the base booking, that action books the last VB shares, writes the
 * interest in euros to the non-dispo interest expense and copies each credit's remaining debt to
 * its "_Rest" property.
 */
namespace norlebex.Immo.Simulation
{
  using System;
  using norlebex.KreditSpiegel;
  using norlebex.Risikofaktor;
  using Evdavik.Destiny;
  using Evdavik.DropZone;
  using Evdavik.Properties;
  using Evdavik.Sim;

  public class ImmoEffectKredite : EffectKredite
  {
    public ImmoEffectKredite(IThreadedFaktoreninventar faktoren)
      : base(faktoren)
    {
    }


    public override EffectKredite.XKredit CreateKredit(BaseKredit bk, KreditDoc.KreditInitializer ini)
    {
      // Only the first phase decides, so Phasen needs at least one entry; a bond phase wins over
      // the liability flag.
      if (bk.Phasen[0] is PhaseAnleihe)
      {
        return new EffectKredite.Anleihe(bk.id, bk.waehrung, ini);
      }
      else if (bk.Haftungskredit)
      {
        return new EffectKredite.HaftungsKredit(bk.id, bk.waehrung, ini);
      }
      else
      {
        return new EffectKredite.Kredit(bk.id, bk.waehrung, ini);
      }
    }

    public override void Claim(EffectedPositions ep)
    {
      base.Claim(ep);
      // This claim lets Action write the interest into this position.
      ep.Add("zinsaufwendungenNonDispo", op.ADD);
    }

    public override IAction CreateAction(ActionKredit.VBAnteile vb, Competence competence, EffectKredite.TXKreditFix[] kredite)
    {
      return new ImmoActionKredite(vb, competence, kredite);
    }

  }

  public class ImmoActionKredite : ActionKredit
  {
    protected readonly IPropertyAccessor<double>[] m_reste;

    public ImmoActionKredite(ActionKredit.VBAnteile vb, Competence competence, EffectKredite.TXKreditFix[] kredite)
      : base(vb, competence, kredite)
    {
      m_reste = new IPropertyAccessor<double>[kredite.Length];
    }

    public override void Action(ActionParameter param)
    {
      base.Action(param);

      m_LastVBAnteile.Accounting(param);
      param.simperiod[i_zinsaufwandNonDispo] = LastZinsInEuro();
      for (int i = 0; i < m_reste.Length; i++)
        param.simperiod[m_reste[i]] = m_kredite[i].RestschuldEUR();
    }

    public override void Initialize(ActionParameter param)
    {
      base.Initialize(param);

      // This must run before Action, because it fills one accessor per credit in m_kredite order.
      for (int i = 0; i < m_reste.Length; i++)
        m_reste[i] = param.SimTemplate.SafeAccessorOf<double>(m_kredite[i].Name + "_Rest");
    }
  }
}
