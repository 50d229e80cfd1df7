/*
 * Adds InBankruptAction only for the bankruptcy stage and returns null in every other stage. Claim
 * registers the eight positions that this action zeroes, on top of the base claims.
 */
namespace norlebex.Immo.Simulation
{
  using Evdavik.Properties;
  using Evdavik.Sim;

  public class InBankruptEffect : Effect
  {
    public override Evdavik.Sim.IAction CreateStagedAction(ActionCreateParam param)
    {
      IAction res = null;
      if (param.stage == StageID.bankrupt)
      {
        res = new InBankruptAction();
      }

      return res;
    }

    public override string Description
    {
      get { return "Bankrupt-Effekt"; }
    }

    public override void Claim(Evdavik.Properties.EffectedPositions ep)
    {
      base.Claim(ep);

      // These ADD claims use the same names that InBankruptAction writes.
      ep.Add("zinsaufwendungenDispo", op.ADD);
      ep.Add("zinsaufwendungenNonDispo", op.ADD);
      ep.Add("zinsaehnlicheAufwendungen", op.ADD);
      ep.Add("abschreibungenIM", op.ADD);
      ep.Add("abschreibungenUV", op.ADD);
      ep.Add("AfaImmo", op.ADD);
      ep.Add("beteiligungsertraege", op.ADD);
      ep.Add("wertpapierertraege", op.ADD);
    }
  }
}
