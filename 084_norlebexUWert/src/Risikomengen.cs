/*
 * Computes a diversified risk quantity for each year from simulation results and extends it past
 * the simulated horizon. Initialize sets the horizon to the simulated periods plus uw.Dauer, then
 * calls SetSim. SetSim builds a revenue path from simulated revenue, then plan revenue, then two
 * growth phases, and fills DiversifizierteRisikomenge. EinjahresRisikomenge reads one entry, and
 * MehrjahresRisikomenge takes the maximum over a window of Dauer years. Indexes past the list give
 * NaN.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Investigator;
using Evdavik.Aggr;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;

namespace norlebex.UWert
{
	public class Risikomengen
	{
		protected ACParam ac;
		protected List<Double> AllUmsatz;
		protected List<Double> DiversifizierteRisikomenge;
		protected Int32 LaengePhase0;
		protected Int32 LastYear;
		protected Double PDLastSim;
		protected List<Double> PlanUmsatz;
		protected SimResultAlternative sra;
		protected List<Double> SimUmsatz;
		protected UnternehmenswertParameter uw;
		protected WachstumsParameter wp;
		protected SimResultAlternative.CacheSimResult risikobezug;
		protected SimResultAlternative.CacheSimResult umsatz;

		public Risikomengen(UWDocument doc, SimResultAlternative sra, Boolean ohnePlanung)
		{
			// ohnePlanung only removes the plan length from phase 0; plan revenues are still
			// collected to fill the years after the simulation.
			LaengePhase0 = ohnePlanung ? 0 : doc.Planungen.Length;
			PlanUmsatz = new List<Double>();
			for (Int32 i = 0; i < doc.Planungen.Length; i++) PlanUmsatz.Add(doc.Planungen[i]["umsatz"]);
			Initialize(doc.UWParameter, doc.Wachstum, sra, doc.ACParam);
		}

		public Risikomengen(UnternehmenswertParameter uw, WachstumsParameter wp, SimResultAlternative sra, Int32 LaengePhase0, ACParam ac)
		{
			this.LaengePhase0 = LaengePhase0;
			PlanUmsatz = new List<Double>();
			Initialize(uw, wp, sra, ac);
		}

		public Double MehrjahresRisikomenge(Int32 index)
		{
			if (index >= DiversifizierteRisikomenge.Count) return Double.NaN;
			if (uw.Dauer <= 1) return DiversifizierteRisikomenge[index];
			// Example with Dauer 3 and blockweise: index 4 gives start 3 and end 5, capped at
			// LastYear − 1. Without blockweise the window starts at 4.
			Int32 start = uw.blockweise ? (index / uw.Dauer) * uw.Dauer : index;
			Int32 end = Math.Min(start + uw.Dauer - 1,LastYear-1);
			// start exceeds end only when start lies at or beyond LastYear.
			if (start > end) return 0;
			Double r = Double.MinValue;
			for (Int32 i = start; i <= end; i++) r = Math.Max(r, DiversifizierteRisikomenge[i]);
			return r;
		}

		public String DescriptionMehrjährig(DescriptionType dt, String Zahlung)
		{
			String d = DescriptionEinjährig(dt, Zahlung);
			if (uw.Dauer <= 1) return d;
			String i1 = (uw.blockweise ? "Round(i / Dauer) * Dauer" : "i");
			String i2 = i1 + " + Dauer - 1";
			return String.Format("<stack><div>{1}</div><div>Max</div><div>{0}</div>{2}", i1, i2, d);
		}

		public Double EinjahresRisikomenge(Int32 index)
		{
			if (index < DiversifizierteRisikomenge.Count) return DiversifizierteRisikomenge[index];
			return Double.NaN;
		}

		protected void Initialize(UnternehmenswertParameter uw, WachstumsParameter wp, SimResultAlternative sra, ACParam ac)
		{
			this.uw = uw;
			this.wp = wp;
			this.sra = sra;
			this.ac = ac;
			// Without a simulated alternative the horizon is just Dauer years and SetSim leaves
			// the list empty, so every lookup gives NaN.
			Int32 MaxSimJahre = sra?.Simulated == true ? sra.MaxPeriods : 0;
			LastYear = MaxSimJahre + uw.Dauer;
			DiversifizierteRisikomenge = new List<Double>();
			SimUmsatz = new List<Double>();
			AllUmsatz = new List<Double>();
			SetSim(sra, MaxSimJahre);
		}

		public String Label()
		{
			return "Risikomenge " + Risikomass.CreateRisikomass(uw.Risikomass).Description(DescriptionType.North, CulturePositionLabel.GetLabel(uw.risikobezug), uw.Niveau.ToString("0.#%"));
		}

		public void SetSim(SimResultAlternative sra, Int32 MaxSimJahre)
		{
			if (sra == null || !sra.Simulated)
			{
				PDLastSim = Double.NaN;
				return;
			}
			risikobezug = sra.Cache(uw.risikobezug);
			umsatz = sra.Cache("Umsatz");
			Int32 i = 0;
			for (; i < MaxSimJahre; i++)
			{
				Result r = umsatz[i];
				if (r != null) SimUmsatz.Add(r.mw);
			}
			if (SimUmsatz.Count == 0)
			{
				PDLastSim = Double.NaN;
				return;
			}
			AllUmsatz.AddRange(SimUmsatz);
			// Plan revenue fills only the years the simulation did not reach. Example: 3 simulated
			// and 5 plan years add plan years 3 and 4.
			if (PlanUmsatz.Count > SimUmsatz.Count) AllUmsatz.AddRange(PlanUmsatz.GetRange(SimUmsatz.Count, PlanUmsatz.Count - SimUmsatz.Count));
			Double LastValue = SimUmsatz.Last();
			// Growth starts from the last simulated revenue, not the last plan value. Phase-1 rate
			// applies up to phase 0 plus phase 1, then phase-2 rate up to LastYear; each value is
			// grown before it is added.
			for (; AllUmsatz.Count < LaengePhase0 + wp.LaengePhase1; AllUmsatz.Add(LastValue)) LastValue *= (1 + wp.WachstumsrateUmsatz1);
			for (; AllUmsatz.Count < LastYear; AllUmsatz.Add(LastValue)) LastValue *= (1 + wp.WachstumsrateUmsatz2);
			Risikomass m = Risikomass.CreateRisikomass(uw.Risikomass);
			Result Last = null;
			// "never" gives a default probability of 0, so the projection later is not reduced for
			// survival. Otherwise the value comes from SafeLikeliness for the last simulated
			// period.
			if (String.Equals(ac.AbortCondition, "never", StringComparison.OrdinalIgnoreCase)) PDLastSim = 0;
			else PDLastSim = sra.SafeLikeliness(ac.AbortCondition, MaxSimJahre - 1);
			Double Risikomenge = 0;
			Double korrektur = 0;
			for (i = 0; i < Math.Max(MaxSimJahre, LastYear); i++)
			{
				Result r = risikobezug[i];
				if (r != null)
				{
					Last = r;
					Risikomenge = m.Risikomenge(Last, uw.Niveau);
					korrektur = m.Korrektur(Last);
					// Example: d 0.2, R 100, korrektur 10, kaufpreis 0 gives 0.8·100 − 0.2·10 =
					// 78.
					DiversifizierteRisikomenge.Add(Math.Max(0, (1 - uw.Diversifikationsfaktor) * Risikomenge - uw.Diversifikationsfaktor * korrektur + uw.kaufpreis));
				}
				else if (DiversifizierteRisikomenge.Count > 0)
				{
					// After the last available result, that year's R and korrektur are carried
					// forward. With PDLastSim 1 the entry is 0. Otherwise it is scaled by revenue
					// growth and by the correlation growth of the last result's mabw. Years
					// without a result before the first one add no entry.
					if (PDLastSim == 1) DiversifizierteRisikomenge.Add(0);
					else DiversifizierteRisikomenge.Add(Math.Max(0, WachstumUmsatz(i) * ((1 - uw.Diversifikationsfaktor) * (Risikomenge + korrektur) * WachstumKorrel(Last.mabw, i - MaxSimJahre + 1) - korrektur) + uw.kaufpreis));
				}
			}
		}

		public String DescriptionEinjährig(DescriptionType dt,String Zahlung)
		{
			String r = Risikomass.CreateRisikomass(uw.Risikomass).DescriptionKorrektur(dt, Zahlung);
			// An empty correction description leaves out the d·korrektur term.
			if (String.IsNullOrEmpty(r)) return String.Format("Max(0, (1-d)<symbol>sdot</symbol>R({0})+Kaufpreis)", Zahlung);
			return String.Format("Max(0, (1-d)<symbol>sdot</symbol>R({0})-d<symbol>sdot</symbol>{1}+Kaufpreis)", Zahlung, r);
		}

		protected Double WachstumKorrel(Double Stabw, Int32 Fortschreibungsjahr)
		{
			// No correlation gives 1. Without KorrMehrjaehrig the factor is sqrt(n + 1 + 2·r·n); n
			// 2, r 0.5 gives sqrt 5 ≈ 2.236.
			if (uw.KorrR0 == 0) return 1;
			if (!uw.KorrMehrjaehrig) return Math.Sqrt(Fortschreibungsjahr + 1 + 2 * uw.KorrR0 * Fortschreibungsjahr);
			// Each year adds one variance plus a correlation term to the running variance; the
			// result is its root relative to Stabw. Example: Stabw 1, r 0.5, n 1 gives r = 1 + 2 =
			// 3, so the factor is sqrt 3 ≈ 1.732.
			Double k = Stabw * Stabw;
			Double r = k;
			for (Int32 i = 0; i < Fortschreibungsjahr; i++) r += (k + 2 * Stabw * uw.KorrR0 * Math.Sqrt(r));
			return (Math.Sqrt(r) / Stabw);
		}

		protected Double WachstumUmsatz(Int32 t)
		{
			if (t <= LastSim) throw new InvalidOperationException("t must be larger than LastSim");
			// Averages year t's revenue with the last simulated revenue, relative to the latter,
			// and applies survival (1 − PDLastSim) once per year after it. Example: revenues 100
			// and 120 with PD 0.1, one year on, gives 1.1·0.9 = 0.99.
			return ((AllUmsatz[t] + AllUmsatz[LastSim]) / (2 * AllUmsatz[LastSim]) * Math.Pow(1 - PDLastSim, t - LastSim));
		}

		protected Int32 LastSim => sra.MaxPeriods - 1;
	}
}
