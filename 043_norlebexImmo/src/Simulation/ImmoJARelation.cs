/*
 * Maps the non-dispo liability figures for real estate: external non-dispo liabilities are read
 * straight from the NonDispoVerbindlichkeitenExtern position and claimed as SET on it, while
 * non-dispo liabilities and their interest expense are fixed at zero.
 */
namespace norlebex.Immo.Simulation
{
  using norlebex.KreditSpiegel;
  using teldarel.data;
  using Evdavik.Properties;

  public class ImmoJARelation : JARelation
  {

    public override double NonDispoVerbindlichkeitenExtern(Jahresabschluss j)
    {
      return j["NonDispoVerbindlichkeitenExtern"];
    }

    public override string NonDispoVerbindlichkeitenExternFormula()
    {
      return "NonDispoVerbindlichkeitenExtern";
    }

    public override void ClaimNDVE(EffectedPositions ep)
    {
      ep.Add("NonDispoVerbindlichkeitenExtern", op.SET);
    }


    public override double NonDispoVerbindlichkeiten
    {
      get { return 0; }
    }

    public override double NonDispoZinsaufwand
    {
      get { return 0; }
    }

  }
}
