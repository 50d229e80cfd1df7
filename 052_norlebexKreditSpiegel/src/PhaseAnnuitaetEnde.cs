/*
 * Variant of the annuity phase that leaves a final lump amount outstanding. Rest returns the
 * Schlusstilgung of the credit's last phase when that phase is a PhaseSchluss, and 0 otherwise or
 * for a null credit. Tilgung and Zinsaufwand amortize only the previous debt minus that amount.
 */
using System;
using System.Linq;
using teldarel.data;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
	{
	public class PhaseAnnuitaetEnde : PhaseAnnuitaet
		{
		public override KreditPhase Clone()
			{
			return new PhaseAnnuitaetEnde() { TotalLength = TotalLength, PeriodLength = PeriodLength, ProjectionPeriods = ProjectionPeriods, Zinssatz = Zinssatz.Clone() };
			}

		public double Rest(BaseKredit kr)
			{
			if (kr == null) return 0;
			if (kr.Phasen.Last() is PhaseSchluss)
				return (kr.Phasen.Last() as PhaseSchluss).Schlusstilgung;
			else return 0;
			}
		
		public override double Tilgung(PhaseAbsolute ph, Interval interval, ZinsParam z)
			{
			double periodlen = PeriodLength.Absolute("30/360", ph.PhaseBegin).LengthInYears;
			double facint = Zinssatz.Festzins * periodlen;
			if (facint == 0) return double.NaN; // invalid 0 denominator exception
			if (PeriodInMonths == 0) return 0;
			// Example: a debt of 1000 with a final payment of 400 amortizes 600 over the projected
			// periods.
			double schuld = ph.RestschuldEndeVorphase - Rest(ph.Kredit);
			double rate = RateProPeriode(schuld, Zinssatz.Festzins, periodlen, ProjectedPeriods());
			double bank = rate - facint * schuld;
			double s = 0;
			foreach (KalenderInterval K in AbsoluteIntervals(ph))
				{
				if (interval.Contains(K.ende))
					s += bank;
				bank *= (1 + facint);
				}
			return s;
			}

		public override double Zinsaufwand(PhaseAbsolute ph, Interval interval, ZinsParam z)
			{
			double periodlen = PeriodLength.Absolute("30/360", ph.PhaseBegin).LengthInYears;
			double facint = Zinssatz.Festzins * periodlen;
			if (facint == 0) return double.NaN; // invalid 0 denominator exception
			if (PeriodInMonths == 0) return 0;
			double schuld = ph.RestschuldEndeVorphase - Rest(ph.Kredit);
			double rate = RateProPeriode(schuld, Zinssatz.Festzins, periodlen, ProjectedPeriods());
			double rate1 = rate - facint * schuld;
			double s = 0;
			// The final amount is not repaid during the phase but still bears interest, so its
			// interest is added to every period's charge.
			rate += Rest(ph.Kredit) * facint;
			foreach (KalenderInterval K in AbsoluteIntervals(ph))
				{
				if (interval.Contains(K.anfang))
					s += (rate - rate1);
				rate1 *= (1 + facint);
				}
			return s;
			}

		}
	}
