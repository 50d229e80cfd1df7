/*
 * Adds property-specific conditions and effects to the simulation: a dispo-based illiquidity
 * condition, a bankruptcy effect at rank 720 and an asset sale effect at rank 780. When the
 * bankruptcy condition holds, BankruptAction moves the alternative to the aborted stage and keeps
 * bank liabilities at their previous values. RFQAction values the assets at drawn discounts,
 * refreshes each credit's payable maximum, spends the sale value on the credits group by group in
 * priority order, and writes unpaid amounts and recovery rates. RFQEffect registers the per-year
 * positions and random draws these actions use and declares them in Claim. It also gives each
 * action its own copies of the credits.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Test;
using Evdavik.Compiler;
using Evdavik.Daten;
using Evdavik.Destiny;
using Evdavik.Fluctuation;
using Evdavik.Algebra;
using Evdavik.DropZone;
using Evdavik.Sim;

using norlebex.KreditSpiegel;
using norlebex.Risiken;

using Evdavik.BaseData;
using Evdavik.Aggr;
using Evdavik.Properties;
using norlebex.uprofil.Data;
using Evdavik.Commands;
using Evdavik.AST;

using teldarel.data;

using Config = Evdavik.Aggr.Config;

namespace norlebex.Immo.Simulation
{
	public class ImmoConditionComponent : SimpleConditionComponent
	{
		/// <summary>
		/// Registers source as a condition and creates its target. The abort condition named in ac
		/// gets a full-buffered target and is handed back in abortCondition; any other condition
		/// gets a plain aborted target.
		/// </summary>
		protected void AddCondition(AlternativePeriod ini, IValueSource<bool> source, ACParam ac ,  ref IValueSource<bool> abortCondition, int loops)
		{
			ini.ConditionInitializer.AddCondition(source);			
			IValueTarget<bool> target;

			var condition = new ResultName(source.Name,ini.Period,ini.Alternative);
			if (ac.AbortCondition  ==  source.Name)
			{
				target = new ConditionItemFullBufferedTrueAborted(condition,loops);
				abortCondition = source;
			}
			else
			{
				target = new ConditionItemTrueAborted(condition,loops);		
			}
			ini.ConditionInitializer.AddTarget(source.Name, target);
		
		}
	
		/// <summary>
		/// Base effects run first, so the normal condition setup exists before its source is
		/// replaced. The replacement is an IlliquiditaetDispo built from the document's dispo
		/// parameters and the normalizer's interest cost object.
		/// </summary>
		public override void CreateEffects(SimSetup setup,  AlternativePeriod ini )
		{
			base.CreateEffects(setup, ini);
			var normtarget = (ini.Normalizer as Normalizer).ComputeZinsaufwand as IDispoRahmenProvider;
			LiquiditaetsParameter dispoparam = (setup.Context.Get<KreditDoc>(KS.KreditDoc)).Dispoparameter;

			IlliquiditaetDispo source = new IlliquiditaetDispo(dispoparam, normtarget);
			var cin = ini.ConditionInitializer;
			cin.ReplaceConditionSource(source);

			var usage =setup.Context.Get<IDocument>(Ctx.Document).Get<ACParam>(SimResult.AC);
			// When an abort condition is configured, only its first ConditionItemFalseAborted
			// target is swapped for a full-buffered true-aborted target; the return ends the
			// method after that swap.
			if (!usage.IsAbortEmpty)
			{
				var targets =	cin.TargetsFor(usage.AbortCondition);
				if (targets != null)
				{
					if (targets.Any())
					{
						var condition = new ResultName(usage.AbortCondition,ini.Period,ini.Alternative);
						for (int i = 0; i < targets.Count; i++)
						{
							if (targets[i] is ConditionItemFalseAborted)
							{
								targets[i] = new ConditionItemFullBufferedTrueAborted(condition,setup.Loops);
								return;
							}
						}
					}
				}
			}
		}
	}

	public partial class ImmoBase	: SimBase2
	{
		public ImmoBase(SimSetup setup) 
			: base(setup)
		{
		}

		/// <summary>
		/// Sets the alternatives to 3 after the base fills findings, which replaces any value set
		/// there.
		/// </summary>
		public override void AdditionalFindings(Findings findings)
		{
			base.AdditionalFindings(findings);
			findings.MaxAlternatives = 3;
		}
	}

	public class EarlyConditionComponent : SimComponent
	{
		public override void CreateComponent(SimSetup setup)
		{
		}

		public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
		{
			ini.AddResult(new ConditionEffect(ini.Alternative, ini.Period)
			{
				Rank = 701		// must be after all conditions are present
			});
		}
	}

	/// <summary>
	/// Ends an alternative when the named default condition holds and passes the credits on to the
	/// action.
	/// </summary>
	public class EffectBankrupt : Effect
	{
		protected string m_Ausfall;
		private IDType<Stage> i_abort;
		private readonly CreditStock[] m_credits;

		public EffectBankrupt(string ausfallcondition, CreditStock[] credits)
		{
			m_Ausfall = ausfallcondition;
			m_credits = credits;
			Name = "Bankrott";
			Rank = 720;
		}

		/// <summary>
		/// Only the regular stage gets an action, and that action is told to move to
		/// StageID.aborted.
		/// </summary>
		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			var threadnr = param.thread;
			switch (param.stage)
			{
				case var s when s == StageID.regular: return new BankruptAction(m_Ausfall, threadnr, param.period, param.alternative, StageID.aborted, m_credits);
				default: return null;
			}
		}

		/// <summary>
		/// The bankrupt stage is registered only during the registration pass.
		/// </summary>
		public override void Initialize(Initializer ini)
		{
			base.Initialize(ini);
			if (ini.action == IniAction.Register)
				ini.StageManager.Register(StageID.bankrupt);
		}

		public override string Description
		{
			get { return "Bankrott bei " + this.m_Ausfall; }
		}
	}

	public class BankruptAction : IAction
	{
		protected IConditionValue c_Ausfall;
		protected string m_ausfall;
		protected IDType<Stage> i_abort;
		protected Competence m_competence;
		private readonly CreditStock[] m_credits;

		public BankruptAction(string ausfall, int threadnr, int period, int alternative, IDType<Stage> abort, CreditStock[] credits)
		{
			this.m_ausfall = ausfall;
			this.i_abort = abort;
			this.m_credits = credits;
			m_competence = new Competence(period, alternative, threadnr);
		}

		/// <summary>
		/// When the condition holds, the alternative is aborted at this period and the long- and
		/// short-term bank liabilities are copied from the previous simulated period. For period 0
		/// they come from the last preceding period instead. Each credit's _Rest is copied only for
		/// periods after 0.
		/// </summary>
		void IAction.Action(ActionParameter param)
		{
			if (c_Ausfall.Complied)
			{
				param.alt.Abort.StageTo(param.Period, i_abort);
				if (param.Period > 0)
				{
					param.simperiod["langfristigeBankverbindlichkeiten"] = param.alt.simperiods[param.Period - 1]["langfristigeBankverbindlichkeiten"];
					param.simperiod["kurzfristigeBankverbindlichkeiten"] = param.alt.simperiods[param.Period - 1]["kurzfristigeBankverbindlichkeiten"];

					foreach (var cs in m_credits)
						param.simperiod[cs.positionname+"_Rest"] = param.alt.simperiods[param.Period - 1][cs.positionname+"_Rest"];
				}
				else
				{
					param.simperiod["langfristigeBankverbindlichkeiten"] = param.alt.prevperiods.Last()["langfristigeBankverbindlichkeiten"];
					param.simperiod["kurzfristigeBankverbindlichkeiten"] = param.alt.prevperiods.Last()["kurzfristigeBankverbindlichkeiten"];
				}
			}

		}

		/// <summary>
		/// Builds a buffered reader of the condition by name for this period and thread; it must
		/// run before Action.
		/// </summary>
		void IAction.Initialize(ActionParameter ini)
		{
			c_Ausfall = new ConditionValueBufferS(ini.simperiod, m_ausfall, ini.Thread);
			if (c_Ausfall == null)
				throw new System.InvalidProgramException(string.Format("Condition {0} not found", c_Ausfall));

		}

		ICompetence IAction.Competence
		{
			get { return m_competence; }
		}
	}

	public class RFQAction : IAction
	{
		public class AssetSale
		{
			public readonly string positionname;
			public IPropertyAccessor<double> position;
			public Int<Dispenser> abschlag;
			public readonly IDistribution DAbschlag;

			public AssetSale(string name, IDistribution d)
			{
				positionname = name;
				DAbschlag = d;
			}

			/// <summary>
			/// Position value times one minus this alternative's drawn discount: 1000 with a
			/// discount of 0.2 gives 800.
			/// </summary>
			public double Wert(ActionParameter param)
			{
				return position[param.simperiod] * (1 - ((RandomParameter)param).CurrentPoll[abschlag]);
			}
		}

		private readonly AssetSale[] assets;
		private readonly CreditStock[] credits;
		private readonly SimKreditPriorities skp;
		private IPropertyAccessor<double> sale;
		private IPropertyAccessor<double> ImmoVerkaufswert;
		public RFQAction(AssetSale[] assets, CreditStock[] credits)
		{
			this.assets = assets;
			this.credits = credits;

			// The array cast keeps the same objects, so Split in skp lowers Unpaied on exactly the
			// credits whose Action later writes the results.
			var x = credits as IKreditFacility[];
			skp = new SimKreditPriorities(x);
		}

		/// <summary>
		/// Order matters: Update resets Unpaied to RestMax, Split then lowers it, and Action writes
		/// the lowered values last.
		/// </summary>
		public void Action(ActionParameter param)
		{
			double value = 0;
			double valueImmoOnly = 0;
			foreach (var asset in assets)
			{
				double v = asset.Wert(param);
				value += v;
				// Notverkehrswert counts toward the amount being split but not toward the property
				// value used for MinAbschlag.
				if (asset.positionname != "Notverkehrswert") valueImmoOnly += v;
			}


			foreach (var c in credits)
				c.Update(param.simperiod,param.Period);

			sale[param.simperiod] = value;
			double rest = 0;
			// Running over the groups in ascending priority with a cumulative RestMax, MinAbschlag
			// is 1 − (cumulative rest − property value)/Verkaufswert. A cumulative rest of 800, a
			// value of 500 and a Verkaufswert of 1000 give 0.7.
			foreach (var kp in skp.skp)
			{
				rest += kp.RestMax;
				kp.MinAbschlag[param.simperiod] = 1 - (rest - valueImmoOnly)/ImmoVerkaufswert[param.simperiod];
			}

			skp.Split(ref value);

			foreach (var c in credits)
				c.Action(param.simperiod);
		}

		public ICompetence Competence
		{
			get { return Evdavik.Sim.Competence.Any; }
		}

		/// <summary>
		/// asset.position is bound only once, because the AssetSale objects are shared between
		/// actions; each credit copy binds its own accessors.
		/// </summary>
		public void Initialize(ActionParameter param)
		{
			sale = param.SimTemplate.SafeWriteableAccessorOf<double>("AssetSales");
			ImmoVerkaufswert = param.SimTemplate.SafeAccessorOf<double>("Verkaufswert");
			foreach (var asset in assets)
			{
				if (asset.position == null)
					asset.position = param.SimTemplate.SafeAccessorOf<double>(asset.positionname);
			}
			foreach (var kp in skp.skp)
				kp.MinAbschlag = param.SimTemplate.SafeWriteableAccessorOf<double>(kp.MinAbschlagName);

			foreach (var c in credits)
				c.Initialize(param.SimTemplate);
		}
	}

	public class RFQEffect : Effect
	{
		private RFQAction.AssetSale[] assets;
		public readonly CreditStock[] credits;
		public RFQEffect(CreditStock[] credits, RFQAction.AssetSale[] assets)
		{
			this.credits = credits;
			this.assets = assets;
			Rank = 780;
		}
		/// <summary>
		/// During registration this declares per-year, per-alternative, per-thread values for every
		/// position the action uses. It also registers one Monte Carlo discount draw per asset and
		/// alternative, named positionname_Abschlag, and stores it in the shared AssetSale.
		/// </summary>
		public override void Initialize(Initializer ini)
		{
			base.Initialize(ini);
			if (ini.action == IniAction.Register)
			{
				ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("Notverkehrswert"));

				ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("AssetSales"));

				if (credits != null)
				{
					for (int i = 0; i < credits.Length; i++)
					{
						ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(credits[i].positionname + "_Rest"));
						ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(credits[i].positionname + "_RestMax"));
						ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(credits[i].positionname + "_Ausfall"));
						ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(credits[i].positionname + "_RFQ"));
					}

					// A fresh grouping gives the same MinAbschlag names as the one in RFQAction,
					// because the names depend only on the sorted rank.
					var Prioritites = new SimKreditPriorities(credits);
					foreach (var kp in Prioritites.skp)
						ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>(kp.MinAbschlagName));
				}

				if (assets != null)
				{
					foreach (var asset in assets)
						asset.abschlag = ini.destiny.RegisterD(asset.DAbschlag, Destiny.Drawing.Monte, AllocationType.Alternatives, asset.positionname + "_Abschlag");

				}
			}


		}
		/// <summary>
		/// Any stage gets an action when both arrays are set. The credits are cloned so that each
		/// action holds its own RestMax and Unpaied.
		/// </summary>
		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if ((assets == null) || (credits == null)) return null;
			return new RFQAction(assets,credits.Select(x=>x.Clone()).ToArray()) ;
		}

		/// <summary>
		/// The declared reads and writes match the positions that RFQAction uses; when assets or
		/// credits are null, only the base claims are made.
		/// </summary>
		public override void Claim(EffectedPositions ep)
		{
			base.Claim(ep);
			if ((assets == null) || (credits == null)) return;
			ep.Add("AssetSales",op.Write);
			ep.Add("Verkaufswert",op.Read);
			foreach (var asset in this.assets)
				ep.Add(asset.positionname,op.Read);

			var Prioritites = new SimKreditPriorities(credits);
			foreach (var kp in Prioritites.skp)
				ep.Add(kp.MinAbschlagName,op.Write);
		
			foreach (var c in credits)
			{
				ep.Add(c.positionname+"_Rest",op.Read);
				ep.Add(c.positionname+"_RestMax",op.Read);
				ep.Add(c.positionname+"_Ausfall",op.Write);
				ep.Add(c.positionname+"_RFQ",op.Write);
			}
		}
	}
}
