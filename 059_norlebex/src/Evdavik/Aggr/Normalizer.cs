// Jahresabschlussausgleich: the normalizer that closes each simulated year's accounts (interest
// expense and income, negative bank liabilities, profit retention / over-indebtedness
// compensation). Used by the frames of 026, 042, 043, 077 and 084.
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>
	/// The period's normalizer (rank 700 unless set otherwise): runs its steps in the order interest
	/// expense, interest income, negative bank liabilities, retention. Steps left null are skipped.
	/// </summary>
	public class Normalizer : Effect
	{
		public NormalizerComponent ComputeZinsaufwand { get; set; }
		public NormalizerComponent ComputeZinsertrag { get; set; }
		public NormalizerComponent NegativeBankverbindlichkeiten { get; set; }
		public NormalizerComponent Thesaurierung { get; set; }

		public Normalizer()
		{
			Name = "Normalizer";
			Rank = 700;
		}

		protected IEnumerable<NormalizerComponent> Steps =>
			new[] { ComputeZinsaufwand, ComputeZinsertrag, NegativeBankverbindlichkeiten, Thesaurierung }.Where(x => x != null);

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage == StageID.aborted) return null;
			return new NormalizerAction(param.CreateCompetence(), Steps.Select(s => s.CreateAction(param)).Where(a => a != null).ToArray());
		}

		public override void Claim(EffectedPositions ep)
		{
			foreach (var s in Steps) s.Claim(ep);
		}

		public override void Initialize(Initializer ini)
		{
			base.Initialize(ini);
			foreach (var s in Steps) s.Initialize(ini);
		}
	}

	/// <summary>The action of a normalizer: its steps one after the other (inner loops of 084 SplittedLoop run up to it).</summary>
	public class NormalizerAction : IAction
	{
		private readonly ICompetence m_competence;
		private readonly IAction[] m_steps;

		public NormalizerAction(ICompetence competence, IAction[] steps)
		{
			m_competence = competence;
			m_steps = steps;
		}

		public ICompetence Competence => m_competence;

		public void Initialize(ActionParameter param)
		{
			foreach (var s in m_steps) s.Initialize(param);
		}

		public void Action(ActionParameter param)
		{
			foreach (var s in m_steps) s.Action(param);
		}
	}

	/// <summary>Base of an action on the simulated year that reads/writes a few named positions (absent ones are skipped).</summary>
	public abstract class NormalizerStepAction : IAction
	{
		private readonly ICompetence m_competence;
		protected NormalizerStepAction(ICompetence competence) { m_competence = competence; }
		public ICompetence Competence => m_competence;
		public abstract void Initialize(ActionParameter param);
		public abstract void Action(ActionParameter param);

		protected static IPropertyAccessor<double> Acc(ActionParameter param, string name) =>
			string.IsNullOrEmpty(name) ? null : param.SimTemplate.AccessorOf<double>(name);

		protected static double Get(ActionParameter param, IPropertyAccessor<double> a) => a == null ? 0.0 : param.simperiod[a];

		protected static void Set(ActionParameter param, IPropertyAccessor<double> a, double value)
		{
			if (a != null && a.Writeable) param.simperiod[a] = value;
		}
	}

	/// <summary>
	/// Interest expense on bank liabilities with the interest fluctuation of the plan
	/// uncertainties. OnCreateComponent is the frames' hook at setup time.
	/// </summary>
	public abstract class ZinsaufwandMitSchwankung : NormalizerComponent
	{
		public const string Zinsaufwand = "zinsaufwendungen";
		public const string Bankverbindlichkeiten = "verbindlichkeitenBanken";
		public const string LiquideMittel = "liquideMittel";

		/// <summary>
		/// Setup hook of the normalizer components: the interest fluctuation is read per template
		/// from the fluctuation effect (FluctuationImpactEffect.ReadOnlyAccessorOf gives 1 when the
		/// set has none), so there is nothing to register beyond the frame's fluctuation set.
		/// </summary>
		public static void OnCreateComponent(SimSetup setup)
		{
			if (setup == null) throw new ArgumentNullException(nameof(setup));
		}

		public override void Claim(EffectedPositions ep)
		{
			ep.Add(Zinsaufwand, op.write, 700);
			ep.Add(Bankverbindlichkeiten, op.write, 700);
			ep.Add(LiquideMittel, op.write, 700);
		}
	}

	/// <summary>
	/// Interest expense = planned rate of the period x interest fluctuation x bank liabilities;
	/// before that, liquid funds above maxlimi repay (Tilgung) bank liabilities.
	/// </summary>
	public class ZinsaufwandMitTilgung : ZinsaufwandMitSchwankung
	{
		private readonly double[] m_rates;
		private readonly Func<IReadonlyTemplate, IReadOnlyAccessor<double>> m_zins;
		private readonly double m_maxlimi;

		public ZinsaufwandMitTilgung(double[] rates, Func<IReadonlyTemplate, IReadOnlyAccessor<double>> zins, double maxlimi)
		{
			m_rates = rates;
			m_zins = zins;
			m_maxlimi = maxlimi;
		}

		public override IAction CreateAction(ActionCreateParam param) => new Act(param.CreateCompetence(), this);

		private sealed class Act : NormalizerStepAction
		{
			private readonly ZinsaufwandMitTilgung m_owner;
			private IPropertyAccessor<double> a_za, a_vb, a_lm;
			private IPropertyAccessor<double> a_fz;
			public Act(ICompetence c, ZinsaufwandMitTilgung owner) : base(c) { m_owner = owner; }

			public override void Initialize(ActionParameter param)
			{
				a_za = Acc(param, Zinsaufwand);
				a_vb = Acc(param, Bankverbindlichkeiten);
				a_lm = Acc(param, LiquideMittel);
				a_fz = m_owner.m_zins?.Invoke(param.SimTemplate);
			}

			public override void Action(ActionParameter param)
			{
				double lm = Get(param, a_lm), vb = Get(param, a_vb);
				if (lm > m_owner.m_maxlimi && vb > 0)
				{
					double t = Math.Min(lm - m_owner.m_maxlimi, vb);
					Set(param, a_lm, lm - t);
					Set(param, a_vb, vb - t);
					vb -= t;
				}
				int p = Math.Min(param.Period, m_owner.m_rates.Length - 1);
				double rate = p < 0 ? 0.0 : m_owner.m_rates[p];
				double f = a_fz == null ? 1.0 : param.simperiod[a_fz];
				Set(param, a_za, rate * f * Math.Max(vb, 0.0));
			}
		}
	}

	/// <summary>Position names of the negative-bank-liabilities step.</summary>
	public class NegativeBVJARelation
	{
		public string verbindlichkeitenBanken { get; set; } = "verbindlichkeitenBanken";
		public string liquideMittel { get; set; } = "liquideMittel";
	}

	/// <summary>Negative bank liabilities are a credit balance: they move to the liquid funds.</summary>
	public class GeneralNegativeBankverbindlichkeiten : NormalizerComponent
	{
		private readonly NegativeBVJARelation m_rel;
		public GeneralNegativeBankverbindlichkeiten(NegativeBVJARelation relation)
		{
			m_rel = relation ?? throw new ArgumentNullException(nameof(relation));
		}

		public override IAction CreateAction(ActionCreateParam param) => new Act(param.CreateCompetence(), m_rel);

		public override void Claim(EffectedPositions ep)
		{
			ep.Add(m_rel.verbindlichkeitenBanken, op.write, 700);
			ep.Add(m_rel.liquideMittel, op.write, 700);
		}

		private sealed class Act : NormalizerStepAction
		{
			private readonly NegativeBVJARelation m_rel;
			private IPropertyAccessor<double> a_vb, a_lm;
			public Act(ICompetence c, NegativeBVJARelation rel) : base(c) { m_rel = rel; }
			public override void Initialize(ActionParameter param)
			{
				a_vb = Acc(param, m_rel.verbindlichkeitenBanken);
				a_lm = Acc(param, m_rel.liquideMittel);
			}
			public override void Action(ActionParameter param)
			{
				double vb = Get(param, a_vb);
				if (vb >= 0 || a_vb == null || a_lm == null) return;
				Set(param, a_lm, Get(param, a_lm) - vb);
				Set(param, a_vb, 0.0);
			}
		}
	}

	/// <summary>
	/// Profit retention: the balance-sheet profit is last year's plus this year's net income
	/// (only where the balance-sheet profit is writable).
	/// </summary>
	public class GeneralThesaurierung : NormalizerComponent
	{
		public const string Bilanzgewinn = "bilanzgewinn";
		public const string Jahresueberschuss = "Jahresueberschuss";

		public override IAction CreateAction(ActionCreateParam param) => new Act(param.CreateCompetence());

		public override void Claim(EffectedPositions ep)
		{
			ep.Add(Bilanzgewinn, op.write, 700);
			ep.Add(Jahresueberschuss, op.read, ushort.MaxValue);
		}

		private sealed class Act : NormalizerStepAction
		{
			private IPropertyAccessor<double> a_bg, a_jue;
			public Act(ICompetence c) : base(c) { }
			public override void Initialize(ActionParameter param)
			{
				a_bg = Acc(param, Bilanzgewinn);
				a_jue = Acc(param, Jahresueberschuss);
			}
			public override void Action(ActionParameter param)
			{
				if (a_bg == null || !a_bg.Writeable) return;
				PropertyProvider prev = Previous(param);
				double vorjahr = prev == null ? 0.0 : param.Period > 0 ? prev[a_bg] : prev[a_bg.Name]; // period 0: the last actual year is no compiled period, read by name
				param.simperiod[a_bg] = vorjahr + Get(param, a_jue);
			}
		}

		/// <summary>The simulated year before the current one (the last actual year in period 0).</summary>
		internal static PropertyProvider Previous(ActionParameter param)
		{
			if (param.alt == null) return null;
			if (param.Period > 0) return param.alt.simperiods[param.Period - 1];
			var prev = param.alt.prevperiods;
			return prev != null && prev.Length > 0 ? prev[prev.Length - 1] : null;
		}
	}

	/// <summary>
	/// Over-indebtedness compensation (in place of retention when the balance-sheet profit is not
	/// writable): negative equity is covered by a capital injection (EKB_Spritze) paid into the
	/// liquid funds; SpritzeKumuliert sums the injections over the years.
	/// </summary>
	public class UeberschuldungsAusgleich : NormalizerComponent
	{
		public const string Eigenkapital = "eigenkapital";
		public const string Spritze = "EKB_Spritze";
		public const string SpritzeKumuliert = "SpritzeKumuliert";

		public override IAction CreateAction(ActionCreateParam param) => new Act(param.CreateCompetence());

		public override void Claim(EffectedPositions ep)
		{
			ep.Add(Spritze, op.write, 700);
			ep.Add(SpritzeKumuliert, op.write, 700);
			ep.Add(ZinsaufwandMitSchwankung.LiquideMittel, op.write, 700);
		}

		private sealed class Act : NormalizerStepAction
		{
			private IPropertyAccessor<double> a_ek, a_sp, a_spk, a_lm;
			public Act(ICompetence c) : base(c) { }
			public override void Initialize(ActionParameter param)
			{
				a_ek = Acc(param, Eigenkapital);
				a_sp = Acc(param, Spritze);
				a_spk = Acc(param, SpritzeKumuliert);
				a_lm = Acc(param, ZinsaufwandMitSchwankung.LiquideMittel);
			}
			public override void Action(ActionParameter param)
			{
				double ek = Get(param, a_ek);
				double spritze = ek < 0 ? -ek : 0.0;
				Set(param, a_sp, Get(param, a_sp) + spritze);
				PropertyProvider prev = GeneralThesaurierung.Previous(param);
				double kum = prev == null || a_spk == null || param.Period == 0 ? 0.0 : prev[a_spk];
				Set(param, a_spk, kum + Get(param, a_sp));
				if (spritze > 0)
				{
					Set(param, a_lm, Get(param, a_lm) + spritze);
					Set(param, a_ek, 0.0);
				}
			}
		}
	}

	/// <summary>Sets the year's capital injection (EKB_Spritze) back to 0 before the year is simulated (rank 0).</summary>
	public class UAEReset : Effect
	{
		public UAEReset() { Name = "UAEReset"; }

		public override IAction CreateStagedAction(ActionCreateParam param) =>
			param.stage == StageID.aborted ? null : new Act(param.CreateCompetence());

		public override void Claim(EffectedPositions ep) => ep.Add(UeberschuldungsAusgleich.Spritze, op.write, Rank);

		private sealed class Act : NormalizerStepAction
		{
			private IPropertyAccessor<double> a_sp;
			public Act(ICompetence c) : base(c) { }
			public override void Initialize(ActionParameter param) => a_sp = Acc(param, UeberschuldungsAusgleich.Spritze);
			public override void Action(ActionParameter param) => Set(param, a_sp, 0.0);
		}
	}

	/// <summary>
	/// UAE duration: of the last kapInterval simulated years up to the current one, the number in
	/// which a capital injection (EKB_Spritze &gt; 0) was needed.
	/// </summary>
	public class UAEDauer : IValueSource<double>
	{
		private readonly int m_kapInterval;
		private IPropertyAccessor<double> a_sp;

		public UAEDauer(int kapInterval) { m_kapInterval = Math.Max(1, kapInterval); }

		public string Name => "UAEDauer";

		public double GetValue(ActionParameter param)
		{
			if (a_sp == null || param.alt == null) return 0.0;
			int n = 0;
			for (int p = Math.Max(0, param.Period - m_kapInterval + 1); p <= param.Period; p++)
				if (param.alt.simperiods[p][a_sp] > 0) n++;
			return n;
		}

		public void Initialize(ActionParameter param) => a_sp = param.SimTemplate.AccessorOf<double>(UeberschuldungsAusgleich.Spritze);

		public void Claim(EffectedPositions ep) => ep.Add(UeberschuldungsAusgleich.Spritze, op.read, ushort.MaxValue);

		public IValueSource<double> Clone() => new UAEDauer(m_kapInterval);
	}
}
