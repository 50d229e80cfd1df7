using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using norlebex.Divers;
using norlebex.Risikofaktor;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Books the credits of one thread and period: the remaining debts (EUR) are added to the
	/// liability positions the credits registered, the interest is written to
	/// zinsaufwendungenNonDispo.
	/// </summary>
	public class ActionKredit : IAction
	{
		/// <summary>The remaining debts per registered liability position of one thread.</summary>
		public class VBAnteile
		{
			private readonly string[] m_names;
			private readonly double[] m_values, m_booked;
			private IPropertyAccessor<double>[] m_acc;

			public VBAnteile(string[] names, Competence competence)
			{
				m_names = names; Competence = competence;
				m_values = new double[names.Length]; m_booked = new double[names.Length];
			}

			public Competence Competence { get; }
			public string[] Names => m_names;
			public int Length => m_names.Length;

			public double this[int index] { get => m_values[index]; set => m_values[index] = value; }

			public void Reset()
			{
				Array.Clear(m_values, 0, m_values.Length);
				Array.Clear(m_booked, 0, m_booked.Length);
			}

			public void Initialize(ActionParameter param)
			{
				if (m_acc == null) m_acc = m_names.Select(n => param.SimTemplate.SafeWriteableAccessorOf<double>(n)).ToArray();
			}

			/// <summary>Adds the debts to their positions; a second call in the same period books only what changed.</summary>
			public void Accounting(ActionParameter param)
			{
				for (int i = 0; i < m_values.Length; i++)
				{
					double d = m_values[i] - m_booked[i];
					if (d != 0) param.simperiod[m_acc[i]] += d;
					m_booked[i] = m_values[i];
				}
			}
		}

		protected readonly VBAnteile m_vb;
		protected readonly Competence m_competence;
		protected readonly EffectKredite.TXKreditFix[] m_kredite;
		protected VBAnteile m_LastVBAnteile;
		protected IPropertyAccessor<double> i_zinsaufwandNonDispo;
		private double m_lastZins, m_lastTilgung;

		public ActionKredit(VBAnteile vb, Competence competence, EffectKredite.TXKreditFix[] kredite)
		{
			m_vb = vb; m_competence = competence; m_kredite = kredite;
		}

		public ICompetence Competence => m_competence;

		public virtual void Initialize(ActionParameter param)
		{
			i_zinsaufwandNonDispo = param.SimTemplate.SafeWriteableAccessorOf<double>("zinsaufwendungenNonDispo");
			m_vb.Initialize(param);
		}

		public virtual void Action(ActionParameter param)
		{
			m_vb.Reset();
			m_lastZins = 0; m_lastTilgung = 0;
			foreach (var k in m_kredite)
			{
				if (k == null) continue;
				k.RestschuldEURAnteile(m_vb);
				m_lastZins += k.ZinsaufwandEUR();
				m_lastTilgung += k.TilgungEUR();
			}
			m_LastVBAnteile = m_vb;
			m_vb.Accounting(param);
			param.simperiod[i_zinsaufwandNonDispo] = m_lastZins;
		}

		/// <summary>Interest (EUR) of all credits in the last period.</summary>
		public double LastZinsInEuro() => m_lastZins;

		/// <summary>Repayment (EUR) of all credits in the last period.</summary>
		public double LastTilgungInEuro() => m_lastTilgung;
	}

	/// <summary>
	/// ABS: in the years beginyear..endyear, while last year's key figure is no worse than the
	/// limit, the share yearshare of the nominal of receivables is sold: cash rises, receivables
	/// fall, and the financing costs (rate times amount) are added to the interest.
	/// </summary>
	public class ActionABS : IAction
	{
		private readonly Competence m_competence;
		private readonly DataAbs m_data;
		private readonly Int<IHistory> m_evaluation;
		private readonly IRisikofaktor m_zins;
		private IPropertyAccessor<double> i_lm, i_ford, i_zins;

		public ActionABS(int thread, int alternative, DataAbs data, Int<IHistory> evaluation, IRisikofaktor zins)
		{
			m_competence = new Competence() { Thread = thread };
			m_data = data; m_evaluation = evaluation; m_zins = zins;
		}

		public ICompetence Competence => m_competence;

		public void Initialize(ActionParameter param)
		{
			i_lm = param.SimTemplate.SafeWriteableAccessorOf<double>("liquideMittel");
			i_ford = param.SimTemplate.SafeWriteableAccessorOf<double>("forderungenLuL");
			i_zins = param.SimTemplate.SafeWriteableAccessorOf<double>("zinsaufwendungenNonDispo");
		}

		public void Action(ActionParameter param)
		{
			int year = param.Period;
			if (year < m_data.beginyear || year > m_data.endyear || year - m_data.beginyear >= m_data.yearshare.Length) return;
			if (year > 0 && m_evaluation != null)
			{
				double wert = param.alt.History[m_evaluation].GetHistoricValue(year - 1, param);
				if (m_data.evaluation.GrossesRatingIsAAA) wert = -wert;
				if (wert > m_data.bonitaetsgrenze) return;
			}
			double betrag = Math.Min(m_data.nominal * m_data.yearshare[year - m_data.beginyear], Math.Max(0, param.simperiod[i_ford]));
			param.simperiod[i_ford] -= betrag;
			param.simperiod[i_lm] += betrag;
			param.simperiod[i_zins] += betrag * m_zins[year];
		}
	}

	/// <summary>
	/// Mezzanine capital: the capital (nominal, grown by the roll-up interest) is booked in the
	/// years beginyear..endyear, its debt share to langfristigeBankverbindlichkeiten and the rest
	/// to sonstPassiva; the cash coupon (times the year share) is added to the interest.
	/// </summary>
	public class ActionMezzanine : IAction
	{
		private readonly EffectMezzanine m_e;
		private readonly Competence m_competence;
		private readonly IRisikofaktor m_rollup, m_cash;
		private IPropertyAccessor<double> i_sonst, i_zins, i_lfr;

		public ActionMezzanine(EffectMezzanine e, IFaktoreninventar fi, int thread, int alternative, IRisikofaktor rollup, IRisikofaktor cashcoupon)
		{
			m_e = e; m_competence = new Competence() { Thread = thread }; m_rollup = rollup; m_cash = cashcoupon;
		}

		public ICompetence Competence => m_competence;

		public void Initialize(ActionParameter param)
		{
			i_sonst = param.SimTemplate.SafeWriteableAccessorOf<double>("sonstPassiva");
			i_zins = param.SimTemplate.SafeWriteableAccessorOf<double>("zinsaufwendungenNonDispo");
			i_lfr = param.SimTemplate.SafeWriteableAccessorOf<double>("langfristigeBankverbindlichkeiten");
		}

		/// <summary>Capital at the end of 'year' (nominal grown by the roll-up rate of the years since beginyear).</summary>
		public double Kapital(int year)
		{
			double k = m_e.nominal;
			for (int y = m_e.beginyear; y <= year; y++)
				k *= 1 + m_rollup[y] * Share(y);
			return k;
		}

		private double Share(int year) => year - m_e.beginyear < m_e.yearshare.Length ? m_e.yearshare[year - m_e.beginyear] : 1.0;

		public void Action(ActionParameter param)
		{
			int year = param.Period;
			if (year < m_e.beginyear || year > m_e.endyear) return;
			double kapital = Kapital(year);
			double basis = year == m_e.beginyear ? m_e.nominal : Kapital(year - 1);
			param.simperiod[i_zins] += basis * m_cash[year] * Share(year);
			if (year < m_e.endyear)
			{
				param.simperiod[i_lfr] += kapital * m_e.fremdkapitalanteil;
				param.simperiod[i_sonst] += kapital * (1 - m_e.fremdkapitalanteil);
			}
		}
	}

	/// <summary>The credit periods of one plan year (for the interest derivatives).</summary>
	public class KreditYear
	{
		public KreditYear(IEnumerable<KreditInterval> periods) { this.periods = periods.ToArray(); }
		public readonly KreditInterval[] periods;
		public int Length => periods.Length;
		public KreditInterval this[int index] => periods[index];
	}

	/// <summary>
	/// Last year of a currency swap settled at the end: besides the interest, the nominal is
	/// swapped back; the result is the difference of the instrument amount (fixed at the start
	/// year's rates) and the credit amount, both at the final year's rates.
	/// </summary>
	public class SwapDerivatEURActionFinal : SwapDerivatEURAction
	{
		private readonly int m_startyear;
		private readonly double m_nominal;

		public SwapDerivatEURActionFinal(int thread, int alternative, int year, string wirkungsposition, int startyear, double nominal,
			SwapInterval[] swapin, SwapInterval[] swapout, IKurs KreditWahrung, IKurs InstrumentWaehrung,
			IRisikofaktor SwapZinsIn, IRisikofaktor SwapZinsOut)
			: base(thread, alternative, year, wirkungsposition, swapin, swapout, KreditWahrung, InstrumentWaehrung, SwapZinsIn, SwapZinsOut)
		{
			m_startyear = Math.Max(0, startyear); m_nominal = nominal;
		}

		public override double Zahlung(int year)
		{
			double instrument = m_InstrumentWaehrung.ConvertFromEUR(m_KreditWaehrung.ConvertToEUR(m_nominal, m_startyear), m_startyear);
			return base.Zahlung(year) + m_InstrumentWaehrung.ConvertToEUR(instrument, year) - m_KreditWaehrung.ConvertToEUR(m_nominal, year);
		}
	}

	/// <summary>A swaption: the swap's payments, and in the purchase year its price.</summary>
	public class SwaptionDerivatEUR : SwapDerivatEUR
	{
		private readonly int m_kostenyear;
		private readonly Swaption m_swaption;

		public SwaptionDerivatEUR(Kreditphasen k, Swaption sw, ZinsParam zp, IThreadedFaktoreninventar rf, int MaxYears) : base(k, sw, zp, rf, MaxYears)
		{
			m_swaption = sw;
			m_kostenyear = zp.DateToYear(sw.Kaufdatum);
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			var a = base.CreateStagedAction(param);
			if (a is DerivatAction d && param.period == m_kostenyear)
				return new KostenAction(d, m_swaption.Preis, NonEuro.CreateKurs(m_swaption.Waehrung, m_faktoren[param.thread]), Wirkungsposition);
			return a;
		}

		private class KostenAction : DerivatAction
		{
			private readonly DerivatAction m_inner;
			private readonly double m_kosten;
			private readonly IKurs m_kurs;

			public KostenAction(DerivatAction inner, double kosten, IKurs kurs, string wirkungsposition) : base(inner.Competence, wirkungsposition)
			{
				m_inner = inner; m_kosten = kosten; m_kurs = kurs;
			}

			public override double Zahlung(int year) => m_inner.Zahlung(year) - m_kurs.ConvertToEUR(m_kosten, year);
		}
	}
}
