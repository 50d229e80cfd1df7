/*
 * Books the gains and losses from foreign-currency holdings in a simulation. EffectFremdwaehrung
 * collects the planned rates per currency and period once, appends EUR to the currency list, and
 * declares which positions it reads and writes. For each regular-stage thread it creates an
 * ActionFremdwaehrung with that thread's risk-factor inventory. Initialize must run on the action
 * before Action, because it resolves the holding accessors. Each period the action sums the rate
 * deviations across currencies and books a negative total as expense and a positive total as
 * income.
 */
using System;
using System.CodeDom.Compiler;

using Evdavik;
using Evdavik.Sim;
using Evdavik.Destiny;
using Evdavik.Properties;
// using Evdavik.Forschung;
using Evdavik.TimeSeries;
using Evdavik.Framework;

namespace teldarel.Aggr
{
	public class ActionFremdwaehrung : IAction
	{

		protected IPropertyAccessor<double> i_aoAufwand;
		protected IPropertyAccessor<double> i_aoErtrag;

		protected readonly IPropertyAccessor<double>[] CURBestandIndex;
		protected readonly IRisikofaktor[] CURFaktorIndexKurs;

		protected readonly int curCount;
		protected readonly string[] CURNames;
		protected readonly int m_thread;
		protected readonly double[,] m_planwerte;

		public ActionFremdwaehrung(int thread, string[] CurNames, IFaktoreninventar rf, double[,] planwerte)
		{
			if (rf == null) throw new ArgumentNullException();
			m_thread = thread;
			m_planwerte = planwerte ?? throw new ArgumentNullException();
			CURNames = CurNames;
			// Row i of planwerte must belong to CurNames[i]. EffectFremdwaehrung builds both from
			// the same CURNames array. A null CurNames fails here when Length is read.
			CURFaktorIndexKurs = new IRisikofaktor[curCount = CurNames.Length];

			for (int i = 0; i < curCount; i++)
			{
				CURFaktorIndexKurs[i] = rf[CurNames[i]];
			}
			CURBestandIndex = new IPropertyAccessor<double>[curCount];
		}

		#region IAction Members

		public ICompetence Competence => new Competence() { Thread = m_thread };

		public void Action(ActionParameter param)
		{
			double val = 0;
			for (int i = 0; i < curCount; i++)
			{
				int period = param.Period;
				// A currency without a holding books nothing (its rate may be unset, 0).
				if (param.simperiod[CURBestandIndex[i]] == 0) continue;
				var rnd = CURFaktorIndexKurs[i][period];
				// Relative rate deviation times holding, e.g. holding 1000, plan 1.10, simulated
				// 1.00 gives 1000 * 0.10 / 1.00 = 100.
				val += param.simperiod[CURBestandIndex[i]] * (m_planwerte[i, param.Period] - rnd) / rnd;
			}

			if (val < 0)
			{
				// Subtracting a negative total books its absolute value as expense. For example,
				// val = -50 adds 50 to aoaufwendungen.
				param.simperiod[i_aoAufwand] -= val;
			}
			else
			{
				param.simperiod[i_aoErtrag] += val;
			}

		}

		public void Initialize(ActionParameter param)
		{
			for (int i = 0; i < curCount; i ++)
			{
				// Resolves the holding position "<currency>Kapital" for each currency. These are
				// the names that Claim declares as read.
				CURBestandIndex[i] = param.SimTemplate.SafeAccessorOf<double>(CURNames[i] + "Kapital");
			}
			i_aoAufwand = param.SimTemplate.SafeWriteableAccessorOf<double>("aoaufwendungen");
			i_aoErtrag = param.SimTemplate.SafeWriteableAccessorOf<double>("aoertraege");
		}

		#endregion
	}

	/// <summary>
	/// Effekt, um bei Unternehmen Kursgewinne und -verluste bei Fremwährungsanteilen zu berücksichtigen.
	/// </summary>
	public class EffectFremdwaehrung : Effect
	{

		protected readonly norlebex.Risikofaktor.IThreadedFaktoreninventar srf;
		protected double[,] Planannahmen;
		protected string[] CURNames;

		public EffectFremdwaehrung(string[] waehrungen, norlebex.Risikofaktor.IThreadedFaktoreninventar srf)
		{
			this.Name = "Fremdwährung";
			this.srf = srf ?? throw new ArgumentNullException("EffectFremdwaehrung.srf");
			// EUR is always appended last, so it takes the final row of Planannahmen and gets its
			// own "Plan_EUR" value and "EURKapital" holding.
			CURNames = new string[waehrungen.Length + 1];
			Array.Copy(waehrungen, 0, CURNames, 0, waehrungen.Length);
			CURNames[waehrungen.Length] = "EUR";
		}

		public override void Initialize(Effect.Initializer ini)
		{
			// Fills the table only once, for the default parameters of alternative 0 at period 0.
			// The plan values come from "Plan_<currency>" in each original period.
			if (ini.action == Effect.IniAction.DefaultParam && ini.alt == 0 && ini.period == 0)
			{
				Planannahmen = new double[CURNames.Length, ini.MaxPeriods];
				for (int i = 0; i < CURNames.Length; i++)
				{
					for (int j = 0; j < ini.MaxPeriods; j++)
					{
						Planannahmen[i, j] = ini.Alternative.orgperiods[j]["Plan_" + CURNames[i]];
					}
				}
			}
		}

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage != StageID.regular) return null;
			// Every thread's action shares the same Planannahmen array. If Initialize has not
			// filled it, it is still null and the action constructor throws.
			return new ActionFremdwaehrung(param.thread, CURNames, srf[param.thread], Planannahmen);
		}

		public override void Claim(EffectedPositions ep)
		{
			base.Claim(ep);

			// Claims write access to both booking positions and read access to every holding, EUR
			// included. These match the accessors that ActionFremdwaehrung.Initialize resolves.
			ep.Add("aoaufwendungen", op.Write);
			ep.Add("aoertraege", op.Write);
			foreach (var fremdwaehrung in CURNames)
			{
				ep.Add(fremdwaehrung + "Kapital", op.Read);
			}
		}

		public override void Dump(IndentedTextWriter writer)
		{
			writer.WriteLine("Für alle Währungen i");
			writer.WriteLine("{");
			writer.WriteLine("\trnd = srf.CKurs(CURFaktorKurs[i]);");
			writer.WriteLine("\tao += simjahr[CURBestand[i]] * ");
			writer.WriteLine("\t\t(srf.m_planwerte[CURFaktorKurs[i],param.period] - rnd)/rnd;");
			writer.WriteLine("}");
		}
	}
}
