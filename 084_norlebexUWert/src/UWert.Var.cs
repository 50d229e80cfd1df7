/*
 * Risk-premium valuation whose discount factor comes from the coefficient of variation of the
 * simulated result. The constructor reads the result means at the representative period and at the
 * first risk period. It then builds the risk measure and fixes one constant discount factor for
 * all periods. This order matters because Risikopreis and Variationskoeffzient, used in the last
 * step, need rm and the means to be set already.
 */
using System;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;
using norlebex.Risiken;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.UWert
{
  public class UWVariationskoeffizient : UWRisikozuschlag
  {
    #region private and protected fields
    private double RPunconditional;
    private double RPconditional;

    private Result ergebnis0;
    private int RP;
    private int Rfsp;
    private Risikomass rm = null;
    private IDiskont m_diskont = null;

    #endregion
    public UWVariationskoeffizient(UWDocument doc, SimResultAlternative ms)
      : base(doc, ms)
    {
      RP = u.RealRepresentativePeriod(TVPeriod);
      Rfsp = u.FirstRiskPeriod;
      Result result = m_sra.Result(u.ergebnisbezug, RP);
      if (result == null)
      {
          RPunconditional = Double.NaN;
          RPconditional = Double.NaN;
      }
      else
      {
          RPunconditional = ((Evdavik.DropZone.Summary)result).mw;
          RPconditional = ((Evdavik.DropZone.Summary)result).conditionalmw ?? Double.NaN;
      }

      ergebnis0 = m_sra.Result(u.ergebnisbezug, Rfsp);
      rm = Risikomass.CreateRisikomass(u.Risikomass);
      // Example: rlz 0.03, Risikopreis 0.5, coefficient 0.2 and Diversifikationsfaktor 0.5 give
      // 1.03 / (1 − 0.05) ≈ 1.084.
      m_diskont = new DiskontConstant((1 + u.rlz) / (1 - Risikopreis() * Variationskoeffzient() * (1 - doc.UWParameter.Diversifikationsfaktor)));
    }

    public override IDiskont Diskontsatz()
    {
      return m_diskont;
    }

    public override double TaxShield()
    {
       if (Ergebnisbezug.Create(u, null).OhneTS) return 0;
       // Capitalises the mean interest expense by dividing it by the terminal discount rate plus
       // BedPD, then applies both tax rates.
       return m_sra.SafeResult("zinsaufwendungen", TVPeriod).mw / (DiskontsatzTV(Zahlung(TVPeriod)) + BedPD()) * u.Steuersatz * u.steuersatz0b;
    }

    public double Variationskoeffzient()
    {
      if (!m_sra.Simulated) return Double.NaN;
      double rmsplit = RisikomengeSplitted();
      if (double.IsNaN(rmsplit))
      {
          if (null == ergebnis0) return Double.NaN;
        // Fallback when no split risk amount exists. Example: risk 10 over mean 100, scaled by
        // revenue 120 / 100 between the two periods, gives 0.12.
        return (rm.Risikomenge(ergebnis0, u.Niveau) / RPunconditional * m_sra.SafeResult(Positionen.umsatz, RP).mw / m_sra.SafeResult(Positionen.umsatz, Rfsp).mw);
      }
      return rmsplit / RPconditional;
    }

    public double RisikomengeSplitted()
    {
      if (!m_sra.Simulated) return Double.NaN;
      return ((Evdavik.DropZone.Summary)m_sra.Result(Positionen.RMSplitted, 0))?.conditionalmw ?? Double.NaN;
    }

    public double Risikopreis() => (u.RenditeMarktportfolio - u.rlz) / rm.Normal(1 - u.Niveau, u.RenditeMarktportfolio, u.DevMR);
  }
}
