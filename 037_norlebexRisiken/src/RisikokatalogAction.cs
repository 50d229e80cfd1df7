using norlebex.uprofil;
// using norlebex.uprofil.data;
using System;
using Evdavik.Properties;
using Evdavik.Destiny;
using Evdavik.Sim;
using System.Collections.Generic;
using System.Linq;
using System.CodeDom.Compiler;
using teldarel.func;

using Int = Evdavik.Int<Evdavik.Destiny.Dispenser>;

namespace norlebex.Risiken
{
	/// <summary>
	/// Action, die von EffectRisikokatalog bzw EffectRisikokatalogVersicherungen erzeugt wird. 
	/// Setzt eine Tabelle von Impacts (die bereits alle auf die  Höhen- und
	/// Zeitpositionen gebunden sind) pro Einzelreduktion um. Damit wird  sichergestellt, 
	/// dass die einzelnen Risikobeiträge separat berechnet und dargestellt werden können.
	/// </summary>
	public class RisikokatalogAction : Evdavik.Sim.IAction
	{
		/// <summary>
		/// Standardkonstruktor der Action, wird aus EffectRisikokatalog erzeugt
		/// </summary>
		public RisikokatalogAction(IEnumerable<Impact> impacts, Competence c)
		{
			this.m_competence = c;
			// An empty impact list throws, so callers must check for impacts before constructing;
			// both CreateStagedAction overrides do.
			if (impacts == null || !impacts.Any())
			{
				throw new System.InvalidProgramException("Keine Risiken definiert");
			}
			// Copied to an array so the deferred LINQ query from CreateStagedAction is run once
			// and not again on every Action call.
			this.impacts = impacts.ToArray();
		}

		#region IAction Members

		ICompetence Evdavik.Sim.IAction.Competence
		{
			get
			{
				return this.m_competence;
			}
		}

		public virtual void Action(ActionParameter param)
		{
			// Each impact writes its own losses to the positions, which keeps the contribution of
			// each risk separate.
			for (int i = 0; i < impacts.Length; i++)
			{
				this.impacts[i].SchaedenAufPositionen(param);
			}
		}

		public virtual void Initialize(ActionParameter ini)
		{
			for (int i = 0; i < impacts.Length; i++)
			{
				this.impacts[i].Initialize(ini.al, ini);
			}
		}

		#endregion
		#region members
		protected readonly Competence m_competence;
		private readonly Impact[] impacts;
		#endregion

	}
	public class RisikokatalogActionMitVersicherung : RisikokatalogAction
	{
		public RisikokatalogActionMitVersicherung(IEnumerable<Impact> impacts, SimVersicherungen versicherungen, Competence competence) :
			base(impacts, competence)
		{
			this.m_versicherungen = versicherungen;
		}

		public override void Action(ActionParameter param)
		{
			// Insurance state is reset at the start of every action, before any impact applies
			// cover, so cover from a previous call is not carried over.
			this.m_versicherungen.Reset();

			base.Action(param);
		}


		private readonly SimVersicherungen m_versicherungen;
	}

	/// <summary>
	/// EffektModel für ein vollständigen Risikokatalog
	/// </summary>
	public class EffectRisikokatalog : Effect
	{

		/// <summary>
		/// constructor bringt den Risikokatalog in die initiale Form
		/// </summary>
		/// <param name="warehouse">Liste der Risiken und zugeordneten Parameter</param>
		/// <param name="maxyears">Anzahl der simulierten Jahre</param>
		public EffectRisikokatalog(RiskWarehouse warehouse, int maxyears)
		{
			if (warehouse == null)
			{
				throw new System.InvalidProgramException("Keine Risiken definiert");
			}
			this.m_warehouse = warehouse;
			this.m_maxyears = maxyears;
			this.Name = "Risikokatalog";
		}
		/// <summary>
		/// Der interne Katalog
		/// </summary>
		protected readonly RiskWarehouse m_warehouse;
		protected readonly int m_maxyears;

		#region Effect Members
		/// <summary>
		/// Returns null for an aborted stage or when no risk has an impact for this period and
		/// alternative.
		/// </summary>
		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage != StageID.aborted)
			{
				Competence c = param.CreateCompetence();
				// Each impact gets the same competence; the null means no insurance applicator.
				IEnumerable<Impact> impacts = from x in this.m_warehouse.Impacts(param.period, param.alternative) select x.CreateImpact(c, null);
				if (impacts.Any())
				{
					return new RisikokatalogAction(impacts, c);
				}
			}
			return null;
		}

		public int CountRisiken => this.m_warehouse.Risiken.Count();
		#endregion

		public override void Initialize(Initializer ini)
		{
			if (ini.action == IniAction.MakeAdder)
			{
				OnRegisterAdder(ini);
			}
		}

		/// <summary>
		/// Adders are registered before the random losses so the warehouse has its adder list in
		/// place first.
		/// </summary>
		private void OnRegisterAdder(Initializer ini)
		{
			this.m_warehouse.OnRegisterAdder(ini.AdderList);
			foreach (var r in this.m_warehouse.Risiken)
			{
				// Each risk registers a random loss for every one of the m_maxyears years.
				r.RegisterSchaden(ini.destiny, this.m_maxyears);
			}
		}

		public override void Dump(IndentedTextWriter writer)
		{
			this.m_warehouse.Dump(writer);
		}

	}
}
