using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// The phases of a credit placed on the calendar: remaining debt, repayment, interest and
	/// restructuring income of the whole credit, summed over its phases.
	/// </summary>
	public class Kreditphasen
	{
		/// <summary>Kinds of restructuring income (PhaseSchluss).</summary>
		public enum ErlassType { Erlass, Ablöse, Abloese = Ablöse, ErlassUndAblöse, Gesamt, ZinsEndfaelligkeit, Forderungsverzicht }

		public Kreditphasen(BaseKredit kredit, KreditPhase[] phasen)
		{
			this.kredit = kredit;
			this.phasen = phasen ?? new KreditPhase[0];
		}

		public BaseKredit kredit { get; }
		public KreditPhase[] phasen { get; }
		public int Length => phasen.Length;
		public DateTime anfang => kredit.anfang;

		/// <summary>The phases with their begin and the debt left by the previous phase.</summary>
		protected virtual IEnumerable<PhaseAbsolute> Absolutes(ZinsParam z) => new PhaseEnumerator(this, z).ToList();

		/// <summary>Last day of the credit (begin of a closing phase of length 0, else end of the last phase).</summary>
		public DateTime ende
		{
			get
			{
				DateTime e = anfang;
				foreach (PhaseAbsolute pa in new PhaseEnumerator(this, null))
					e = pa.Phase.TotalLength.IsEmpty ? pa.PhaseBegin : pa.Phase.TotalLength.Absolute(kredit.kalender, pa.PhaseBegin).ende;
				return e;
			}
		}

		public Interval Laufzeit => new Interval(anfang, ende, true);

		/// <summary>Debt left at the end of day 'at' in the credit's currency.</summary>
		public double Restschuld(DateTime at, ZinsParam z)
		{
			double r = 0;
			foreach (PhaseAbsolute pa in Absolutes(z))
			{
				if (at.AddDays(1) < pa.PhaseBegin) break;
				r = pa.Phase.Restschuld(pa, at, z);
			}
			return r;
		}

		public double RestschuldEUR(DateTime at, ZinsParam z) => z.ConvertToEUR(Restschuld(at, z), at, kredit.waehrung);

		public double Tilgung(Interval interval, ZinsParam z) => Absolutes(z).Sum(pa => pa.Phase.Tilgung(pa, interval, z));

		public double Zinsaufwand(Interval interval, ZinsParam z) => Absolutes(z).Sum(pa => pa.Phase.Zinsaufwand(pa, interval, z));

		public double ZinsaufwandEUR(Interval interval, ZinsParam z) => z.ConvertToEUR(Zinsaufwand(interval, z), interval.ende, kredit.waehrung);

		/// <summary>Repayment plus interest paid in the interval.</summary>
		public double Rate(Interval interval, ZinsParam z) => Tilgung(interval, z) + Zinsaufwand(interval, z);

		public double TilgungEUR(Interval interval, ZinsParam z) => z.ConvertToEUR(Tilgung(interval, z), interval.ende, kredit.waehrung);

		public double RateEUR(Interval interval, ZinsParam z) => z.ConvertToEUR(Rate(interval, z), interval.ende, kredit.waehrung);

		/// <summary>Index of the phase running on day 'at' (the last phase also after the end), -1 before the credit.</summary>
		public int PhaseAt(DateTime at)
		{
			int i = -1, n = 0;
			foreach (PhaseAbsolute pa in Absolutes(null))
			{
				if (at < pa.PhaseBegin) break;
				i = n++;
			}
			return i;
		}

		/// <summary>Expected interest rate on day 'at' of the phase running then (0 before the credit).</summary>
		public double Zinssatz(DateTime at, ZinsParam z)
		{
			PhaseAbsolute? cur = null;
			foreach (PhaseAbsolute pa in Absolutes(z))
			{
				if (at < pa.PhaseBegin) break;
				cur = pa;
			}
			return cur == null ? 0 : z.ZinsEWAt(cur.Value.Phase.Zinssatz, at, cur.Value.PhaseBegin);
		}

		public double Sanierungserloes(Interval interval, ZinsParam z, ErlassType types) => Absolutes(z).Sum(pa => pa.Phase.Sanierungserloes(pa, interval, z, types));

		/// <summary>The payment periods of all phases.</summary>
		public Interval[] KreditPeriods() => Absolutes(null).SelectMany(pa => pa.Phase.AbsoluteIntervals(pa)).Select(k => (Interval)k).ToArray();
	}

	/// <summary>The phases frozen against one ZinsParam: the phase enumeration runs once.</summary>
	public class KreditphasenStatic : Kreditphasen
	{
		private readonly PhaseStaticEnumerator m_static;
		private readonly ZinsParam m_zp;

		public KreditphasenStatic(BaseKredit kredit, KreditPhase[] phasen, ZinsParam zp) : base(kredit, phasen)
		{
			m_zp = zp;
			m_static = new PhaseStaticEnumerator(this, zp);
		}

		protected override IEnumerable<PhaseAbsolute> Absolutes(ZinsParam z) => z == m_zp || z == null ? m_static.GetEnumerator() : base.Absolutes(z);
	}
}

namespace norlebex.KreditSpiegel
{
	public static class RisikofaktorExtension
	{
		/// <summary>The factor's (expected) value of the year.</summary>
		public static double Erwartungswert(this Evdavik.TimeSeries.IRisikofaktor f, int year) => f[year];
	}
}

namespace norlebex.KreditSpiegel
{
	public static class JahresabschlussExtension
	{
		/// <summary>Moves the statement's balance date by the given years (for copies shown beyond the plan).</summary>
		public static void AddYears(this teldarel.data.Jahresabschluss j, int years) => j.enddate = j.enddate.AddYears(years);
	}
}
