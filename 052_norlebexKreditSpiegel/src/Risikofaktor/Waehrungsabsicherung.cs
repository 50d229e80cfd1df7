using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
	/// <summary>Kinds of currency hedges (codes stored with the hedge, as the hedge's page stores them: FormWaehrungsabsicherung).</summary>
	public enum WAType
	{
		Future = 0,
		CallLong = 1,
		CallShort = 2,
		PutLong = 3,
		PutShort = 4,
		FutureLong = 5,
		/// <summary>Credit commitment in the foreign currency (amount held over its term).</summary>
		KZusage = 6,
		/// <summary>Credit commitment, short side.</summary>
		KZusageaba = 7,
	}

	/// <summary>
	/// A hedge prepared for the simulation: per plan period the hedged amount (units of 'auf') and
	/// the option price paid (in 'waehrung').
	/// </summary>
	public class Waehrungsabsicherung
	{
		public Waehrungsabsicherung(string name, WAType type, int periods, double kurs, string waehrung, string auf)
		{
			this.name = name; this.type = type; this.kurs = kurs; this.waehrung = waehrung; this.auf = auf;
			Betrag = new double[periods]; Preis = new double[periods];
		}

		public string name { get; }
		public WAType type { get; }
		public double kurs { get; }
		public string waehrung { get; }
		public string auf { get; }
		public double[] Betrag { get; }
		public double[] Preis { get; }

		public void SetBetrag(int period, double betrag) { if (period >= 0 && period < Betrag.Length) Betrag[period] = betrag; }
		public void SetPreis(int period, double preis) { if (period >= 0 && period < Preis.Length) Preis[period] = preis; }

		/// <summary>
		/// Result of the period in 'waehrung' at the simulated rate 'kassa' of 'auf' (units of
		/// waehrung per unit of auf): futures gain the difference to the agreed rate (short:
		/// Future, long: FutureLong), options their inner value minus the price.
		/// </summary>
		public double Ergebnis(int period, double kassa)
		{
			double b = Betrag[period], p = Preis[period];
			switch (type)
			{
				case WAType.Future: case WAType.KZusageaba: return b * (kurs - kassa);
				case WAType.FutureLong: case WAType.KZusage: return b * (kassa - kurs);
				case WAType.CallLong: return b * Math.Max(kassa - kurs, 0) - p;
				case WAType.CallShort: return p - b * Math.Max(kassa - kurs, 0);
				case WAType.PutLong: return b * Math.Max(kurs - kassa, 0) - p;
				case WAType.PutShort: return p - b * Math.Max(kurs - kassa, 0);
			}
			return 0;
		}
	}

	/// <summary>
	/// Books the results of the currency hedges into extraordinary income/expenses (EUR, at the
	/// simulated exchange rates of each thread).
	/// </summary>
	public class EffectWaehrungsabsicherung : Effect
	{
		private readonly List<Waehrungsabsicherung> m_absis;
		private readonly IThreadedFaktoreninventar m_rf;

		public EffectWaehrungsabsicherung(IEnumerable<Waehrungsabsicherung> absis, IThreadedFaktoreninventar rf, RFDefinitions defs)
		{
			Name = "Währungsabsicherung";
			m_absis = absis.ToList();
			m_rf = rf ?? throw new ArgumentNullException(nameof(rf));
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage != StageID.regular) return null;
			return new HedgeAction(param.thread, m_absis, m_rf[param.thread]);
		}

		public override void Claim(EffectedPositions ep)
		{
			base.Claim(ep);
			ep.Add("aoaufwendungen", op.SafeAdd);
			ep.Add("aoertraege", op.SafeAdd);
		}

		public override void Dump(IndentedTextWriter writer)
		{
			foreach (var a in m_absis)
				writer.WriteLine("{0}: {1} {2} auf {3} zu {4}", a.name, a.type, a.waehrung, a.auf, a.kurs);
		}

		private class HedgeAction : IAction
		{
			private readonly int m_thread;
			private readonly List<Waehrungsabsicherung> m_absis;
			private readonly IFaktoreninventar m_fi;
			private IPropertyAccessor<double> i_aoAufwand, i_aoErtrag;

			public HedgeAction(int thread, List<Waehrungsabsicherung> absis, IFaktoreninventar fi) { m_thread = thread; m_absis = absis; m_fi = fi; }

			public ICompetence Competence => new Competence() { Thread = m_thread };

			/// <summary>Rate of 'rf' in units per EUR (EUR: 1).</summary>
			private double Kurs(string rf, int period) => string.IsNullOrEmpty(rf) || rf == "EUR" || !m_fi.ContainsKey(rf) ? 1.0 : m_fi[rf][period];

			public void Action(ActionParameter param)
			{
				int period = param.Period;
				double val = 0;
				foreach (var a in m_absis)
				{
					if (period >= a.Betrag.Length) continue;
					// units of waehrung per unit of auf = (waehrung per EUR) / (auf per EUR)
					double kassa = Kurs(a.waehrung, period) / Kurs(a.auf, period);
					val += a.Ergebnis(period, kassa) / Kurs(a.waehrung, period);
				}
				if (val < 0) param.simperiod[i_aoAufwand] -= val;
				else param.simperiod[i_aoErtrag] += val;
			}

			public void Initialize(ActionParameter param)
			{
				i_aoAufwand = param.SimTemplate.SafeWriteableAccessorOf<double>("aoaufwendungen");
				i_aoErtrag = param.SimTemplate.SafeWriteableAccessorOf<double>("aoertraege");
			}
		}
	}
}
