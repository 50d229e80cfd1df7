/*
 * Values loans from simulated default probabilities and discount factors, and computes a capital
 * requirement. A Bewertung holds one Bewertungsparam whose current loan is switched through
 * SetKredit before each loan in a sum, so the instance methods value the loan set last. For each
 * loan, the value weights a path with default in year i (payments up to that year plus recovery)
 * and a no-default path by the probabilities from NeuerAusfall. It then adds the discounted
 * buy-out stream from Abloese.
 */
using System;
using Evdavik.Basics;
using System.Xml.Serialization;
using System.Xml.Schema;
using norlebex.Divers;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Sim;
using Evdavik.DropZone;
using Evdavik.Services;

namespace norlebex.KreditSpiegel
{
	public class Bewertung
	{
    /// <summary>
    /// Flags combine with | and are tested with &amp;; Sanierung and noRisiko carry the same values
    /// as mitsanierung and none.
    /// </summary>
    [Flags]
    public enum options
    {
      none = 0,
      mitsanierung = 1,
      hausbankonly = 2,
      instrumenteanwenden = 4,
      // names 077 (restructuring) uses: Sanierung = with restructuring; noRisiko sets no flag (the loan value is always the one of the simulated defaults)
      Sanierung = mitsanierung,
      noRisiko = none
    }

    readonly Bewertungsparam bw;

		public Bewertung(Bewertungsparam bw)
		{
			this.bw = bw;
		}

    // standard normal density; the equity requirement below takes the distribution function

    public static double dnorm(double x) { return 0.3989422804014327 * Math.Exp(-(0.5) * x * x); }

    /// <summary>
    /// Capital per unit of exposure. It is zero when the residual debt at the date is below the
    /// recovery amount. Otherwise a correlation falls from 0.24 at zero default probability toward
    /// 0.12 as the probability grows, and is cut by up to 0.04 for turnover of at most 50 million:
    /// fully at 5 million or less, 0.02 at 27.5 million. The correlation enters a 99.9% normal
    /// quantile term, scaled by the maturity factor from b. Expected loss can be added, and the
    /// result is multiplied by the unrecovered share.
    /// </summary>
    public static double EKAnforderung(Kreditphasen kr, DateTime at, double ausfall, ZinsParam z, bool IndikatorExpectedLoss, double umsatz, bool mitsanierung)
    {
      double mT; // in Jahren

      // if kredit is at Recovery Rate do not require Eq.
      Recovery r = mitsanierung ? kr.kredit.RecoveryRateSanierung : kr.kredit.RecoveryRate;
      if (r.IsAbsolute) // Test ob Kredit > RR
      {
        if (kr.Restschuld(at, z) < r.Absolute) return 0;
      }
      else
      {
        if (kr.Restschuld(at, z) < r.Rate * kr.kredit.nominal) return 0;
      }

      double rEK = 0.24 - 0.12 * (1 - Math.Exp(-50 * ausfall));

      if (umsatz <= 5000000.0)
        rEK -= 0.04;
      else if (umsatz <= 50000000.0)
        rEK -= 0.04 * (1 - (umsatz - 5000000.0) / 45000000.0);

      if (DateTime.Compare(kr.ende, at) > 0)
        mT = new norlebex.Divers.Interval(at, kr.ende, true).LengthInYears;
      else
        mT = 0; // sonst werden ewige Instrumente als Gewinn berechnet

      double laufzeitAnpassung = b(ausfall);

      double EKA = ((Evdavik.Destiny.norm.pnorm((1 / Math.Sqrt(1 - rEK)) * Evdavik.Destiny.NormalZufall.NormInv(ausfall, 0, 1) +
        Math.Sqrt(rEK / (1 - rEK)) * Evdavik.Destiny.NormalZufall.NormInv(0.999, 0, 1))) - ausfall)
                     * (1 + (mT - 2.5) * laufzeitAnpassung) / (1 - 1.5 * laufzeitAnpassung);

      if (IndikatorExpectedLoss)
        EKA += ausfall;

      return EKA * Math.Max(0, 1 - r.RecoveryRate(kr.kredit.nominal));
    }

    public static double b(double PD)
    {
      double bb = 0.11852 - 0.05478 * Math.Log(PD);
      return bb * bb;
    }

    /// <summary>
    /// Sums discounted buy-out proceeds per interval. The first interval runs from at to at1 and
    /// each later one covers the following year, until an interval starts after the schedule end.
    /// The first ten years use cumulative factors; later years divide by one plus the last rate.
    /// </summary>
    public double Abloese()
    {
      double sum = 0;

      int year = 0;
      DateTime p = bw.kr.ende;
      norlebex.Divers.Interval pp = new norlebex.Divers.Interval(bw.at, bw.at1, false);
      while (pp.anfang <= p)
      {
        // boniunabh. Diskont
        double dkkum;
        if (year < bw.diskontkum.Length)
          dkkum = bw.diskontkum[year];
        else
          dkkum = 1 + bw.diskont[bw.diskont.Length - 1]; // kein Tilgungsbeitrag

        // Wenn Kredit Restschuld nicht geht dann eig auch nichts anders geben
        sum += bw.kr.Sanierungserloes(pp, bw.z, Kreditphasen.ErlassType.Abloese) / dkkum;

        pp = new norlebex.Divers.Interval(pp.ende.AddDays(1), pp.ende.AddYears(1), true);
        year++;
      }
      return sum;
    }

    /// <summary>
    /// Element i of neuerausfall weights default in balance year i and the last element weights
    /// survival; the survival path is skipped when its weight is 0. Overdraft loans instead return
    /// the mean stored in the simulation results under the loan id plus a restructuring suffix, or
    /// NaN if it is missing.
    /// </summary>
    public double Kreditbewertung(double[] neuerausfall, Findings sim)
    {
      if (bw.kr.kredit.IsDispo) // umgeleitet aus Kreditbewertungsmodul für Dispo
      {
        Result r = sim.Result[bw.kr.kredit.id + (bw.mitsanierung ? "_DispowertMit" : "_DispowertOhne")];
        if (r == null) return double.NaN;
        return ((Evdavik.DropZone.Summary)r).mw;
      }

      double t = 0;

      for (int i = 0; i < neuerausfall.Length - 1; i++)
        t += neuerausfall[i] * KreditbewertungMitAusfall(i);

      if (neuerausfall[neuerausfall.Length - 1] > 0)
        t += neuerausfall[neuerausfall.Length - 1] * KreditbewertungOhneAusfall();

      return t + Abloese();
    }

    protected double KreditbewertungMitAusfall(int ausfalljahr)
    {
      // Returns 0 when the default year starts before the loan start date.
      if (DateTime.Compare(bw.z.Bilanzintervalle[ausfalljahr].anfang, bw.kr.anfang) < 0)
        return 0;// Kredit schon erledigt

      // Adds the discounted payments of years 0 through the default year, then the recovery at the
      // end of that year, and subtracts the nominal for restructuring loans.
      double s = 0;

      for (int i = 0; i <= ausfalljahr; i++)
        s += KreditwertOhneAusfall(i); // im Ausfalljahr selbst noch zinsen und tilgungen

      s += KreditwertMitAusfall(ausfalljahr);
      s -= this.bw.NominalIfSanierung;
      return s;
    }

    /// <summary>
    /// Inside the simulated years it adds discounted rates. Beyond them it compounds the last rate
    /// yearly and adds the rate plus a recovery share, weighted by rrk, which shrinks by 1 −
    /// AusfallRest each year: AusfallRest 0.02 gives weights 1, 0.98 and 0.9604.
    /// </summary>
    protected double KreditbewertungOhneAusfall()
    {
      double sum = 0;
      int year = 0;
      DateTime p = bw.kr.ende;

      double diskont = 1 + bw.diskont[bw.diskontkum.Length - 1];
      double dkkum = bw.diskontkum[bw.diskontkum.Length - 1];

      Interval pp = new Interval(bw.at, bw.at1, false);

      double rr = 1 - bw.AusfallRest;
      double rrk = 1.0;

      while (DateTime.Compare(pp.anfang, p) <= 0)
      {
        if (year < bw.z.Bilanzintervalle.Length)
          sum += KreditwertOhneAusfall(year);
        else
        {
          dkkum *= diskont;
          sum += (bw.Rate(pp) + bw.RecoveryRest(pp.ende) * bw.AusfallRest * rr) * rrk / dkkum;// nominal
          rrk *= rr;
        }

        pp = new Interval(pp.ende.AddDays(1), pp.ende.AddYears(1), true);

        year++;
      }

      return sum - this.bw.NominalIfSanierung;
    }

    protected double KreditwertMitAusfall(int jahr)
    {
      return bw.RecoveryRest(bw.z.Bilanzintervalle[jahr].ende) / bw.diskontkum[jahr];
    }

    protected double KreditwertOhneAusfall(int jahr)
    {
      return bw.Rate(jahr) / bw.diskontkum[jahr];
    }

    public static double KreditwertSumme(IDocument doc, Bewertungskredite ki, Zinsstruktur zs, Bewertung.options o, double ausfallrest, double ueberhang)
    {
      // The default curve comes from simulation alternative 1 when mitsanierung is set, else 0;
      // the Bewertungsparam starts without a loan because KreditwertSummeX sets each one.
      double[] ausfall = Bewertung.NeuerAusfall(doc, ((o & Bewertung.options.mitsanierung) != 0 ? 1 /* mit Sanierung*/ : 0 /* ohne Sanierung*/));
      ZinsParam zp = new ZinsParam(norlebex.Risikofaktor.Faktoreninventar.DefaultWrap(doc).Content, doc.PlanJahresabschluesse());
      Bewertungsparam bw = new Bewertungsparam(null, zp, zs.DiskontFaktor(),
        ausfallrest, false, (o & Bewertung.options.mitsanierung) != 0 ? "UmschuldungMit" : "UmschuldungOhne", (o & options.mitsanierung) != 0, ueberhang);

      Findings sim = doc.Findings();
      Bewertung b = new Bewertung(bw);
      return b.KreditwertSummeX(ausfall, sim, ki, o);
    }

    protected double KreditwertSummeX(double[] ausfall, Findings sim, Bewertungskredite ki, options o, teldarel.data.Mix mix = teldarel.data.Mix.xNOT00)
    {
      double s = 0; // Summe

      for (int i = 0; i < ki.kredite.Length; ++i)
      {
        BaseKredit k = ki.kredite[i];

        // With hausbankonly only Hausbank loans are summed; with instrumenteanwenden each loan's
        // instruments in the mix are applied first.
        if (k.Hausbankkredit | (o & options.hausbankonly) == 0)
        {
          Kreditphasen kr;
          if ((o & options.instrumenteanwenden) != 0)
          {
            var kr2 = k.ApplyInstrumenteMix(this.bw.z, mix);
            kr = kr2.Kreditphasen;
          }
          else
          {
            kr = k.Kreditphasen;
          }

          // Sets the loan and its restructuring bit before valuation, since Kreditbewertung reads
          // both from bw.
          this.bw.SetKredit(kr, ki.Sanierung[i]);
          s += Kreditbewertung(ausfall, sim);
        }
      }

      return s;
    }

    public static double KreditwertSummeX(int fall, IDocument doc, Bewertungskredite ki, Zinsstruktur zs, options o, double ausfallrest, double ueberhang)
    {
      // Puts all weight on one path: fall 0 or 1 means default in that year, fall 2 means
      // survival, so fall 1 gives {0, 1, 0}.
      double[] ausfall = new double[3];
      for (int i = 0; i < 3; i++)
        ausfall[i] = i == fall ? 1.0 : 0;

      ZinsParam zp = new ZinsParam(norlebex.Risikofaktor.Faktoreninventar.DefaultWrap(doc).Content, doc.PlanJahresabschluesse());
      Bewertungsparam bw = new Bewertungsparam(null, zp, zs.DiskontFaktor(),
        ausfallrest, false, (o & options.mitsanierung) != 0 ? "UmschuldungMit" : "UmschuldungOhne", (o & options.mitsanierung) != 0, ueberhang);

      Findings sim = doc.Findings();
      Bewertung b = new Bewertung(bw);

      return b.KreditwertSummeX(ausfall, sim, ki, o);
    }

    /// <summary>
    /// Turns cumulative default probabilities into per-year increments plus a final survival entry,
    /// one element longer than the periods: cumulative 0.01, 0.03 and 0.06 give 0.01, 0.02, 0.03
    /// and 0.94. Missing or NaN probabilities and an empty abort condition count as 0. At least one
    /// period is required.
    /// </summary>
    public static double[] NeuerAusfall(IDocument doc, int alternative)
    {
      Findings sim = doc.Findings();
      int maxj = sim.MaxPeriods;
      double[] ausfall = new double[maxj];
      double[] p = new double[maxj + 1];
      ACParam acpar = doc.ACParam();
      string abortCondition = acpar.IsAbortEmpty ? string.Empty : acpar.AbortCondition;
      for (int y = 0; y < maxj; ++y)
      {
        if (acpar.IsAbortEmpty)
          ausfall[y] = 0;
        else
        {
          Evdavik.Sim.Likeliness l = sim.Likeliness[abortCondition, y, alternative];
          ausfall[y] = l == null ? 0 : double.IsNaN(((Evdavik.DropZone.Likeliness)l).Probability) ? 0 : ((Evdavik.DropZone.Likeliness)l).Probability;
        }
      }

      p[0] = ausfall[0];
      for (int y = 1; y < maxj; ++y)
        p[y] = ausfall[y] - ausfall[y - 1];

      p[maxj] = 1 - ausfall[maxj - 1];
      return p;
    }
	}
}
