/*
 * Holds what one loan valuation needs besides discounting: rate parameters, the current schedule,
 * restructuring flags and the residual default share. Bewertung swaps the loan through SetKredit
 * and reads yearly rates, capped recoveries and the nominal to subtract for restructuring loans
 * from here.
 */
using norlebex.KreditSpiegel;
using System;
using System.Linq;
using norlebex.Divers;
using teldarel.data;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
	public class Bewertungsparam : DiskontParam
	{
    protected Kreditphasen m_kr;
    public readonly ZinsParam z;
    public readonly bool mitsanierung;
    public readonly double AusfallRest;
    public bool IsSanierungsKredit;
    public readonly string umschuldung;

    public Bewertungsparam(Kreditphasen kr, ZinsParam z, double[] diskont, double AusfallRest, bool IsSanierungsKredit,
      string umschuldung, bool mitsanierung, double ueberhang) : base(diskont, ueberhang)
    {
      this.m_kr = kr;
      this.z = z;
      this.mitsanierung = mitsanierung;
      this.AusfallRest = AusfallRest;
      this.IsSanierungsKredit = IsSanierungsKredit;
      this.umschuldung = umschuldung;
    }

    public void SetKredit(Kreditphasen kr, bool issanierung)
    {
      m_kr = kr;
      IsSanierungsKredit = issanierung;
    }

    // wg 10 jahren und .5 ueberhang
    public DateTime at
    {
      get
      {
        // Moves the first closing date forward by ueberhang, limited to 0..1, times the first
        // period: with 0.5 and closings one year apart, the date lies about six months in.
        DateTime at = z.Bilanzstichtage[0];
        return at.AddDays(Math.Max(ueberhang, 0) * (z.Bilanzstichtage[1] - z.Bilanzstichtage[0]).TotalDays);
      }
    }

    public DateTime at1
    {
      get { return z.Bilanzstichtage[1]; }
    }
    public Kreditphasen kr { get { return m_kr; } }

    public double NominalIfSanierung
    {
      get
      {
        if (IsSanierungsKredit)
          return kr.kredit.nominal;
        else
          return 0;
      }
    }

    // Bezug auf Stammkredit falls Sanierungskredit ?
    protected Recovery RecoveryRate
    {
      get
      {
        // With restructuring enabled, ordinary loans use the restructuring recovery, while
        // restructuring loans keep the normal one.
        return mitsanierung && !IsSanierungsKredit ? kr.kredit.RecoveryRateSanierung : kr.kredit.RecoveryRate;
      }
    }

    protected double RecoveryWert
    {
      get
      {
        if (RecoveryRate.IsAbsolute) return RecoveryRate.Absolute;
        else return RecoveryRate.Rate * kr.kredit.nominal;
      }
    }

    public double RecoveryRest(DateTime at)
    {
      // Recovery never exceeds what is still owed: a recovery of 40 000 against a 25 000 residual
      // gives 25 000.
      return Math.Min(RecoveryWert, kr.Restschuld(at, z));
    }

    public double Rate(int jahr)
    {
      // Year 0 starts at the shifted valuation date, so only the part of the first year after at
      // is counted.
      var at = jahr == 0 ? this.at : z.Bilanzintervalle[jahr].anfang;

      return Rate(new Interval(at, z.Bilanzintervalle[jahr].ende, true));
    }

    public double Rate(Interval period)
    {
      return kr.Rate(period, z);
    }
	}
}
