/*
 * Simulates one rental unit as a timeline of contracts within its compound's building. Step runs
 * once per simulation step. It books payments for contracts that overlap the step and continues
 * the open last contract. It then appends drawn contracts, each possibly preceded by a vacancy
 * contract, until the timeline reaches the step end. Contracts come from recycling pools, so Reset
 * must run before a new pass.
 */
using System;
using System.Linq;
using Evdavik.Destiny;

namespace norlebex.Immo.Simulation
{

	[System.Diagnostics.DebuggerDisplay("Unit {id}")]
	public class Unit
	{
		public readonly Compound compound;
		public readonly string id;
		public readonly IntervalList<Contract> contracts;
		public readonly IDistribution spacedistribution;
		readonly RecyclingFactory<Contract> emptycontracts;
		DraftContract generalDraft;
		public readonly ContractMonths months;
		public DraftContract knownDraft {get; private set;}
		public SimPrototype knownPrototype {get; private set;}

		public Unit(Compound parent, string id, IDistribution spacedistribution, SimCosts leerstandskosten, Recycler rec, int years, int StartMonth, int costcount) 
		{
			this.contracts = new IntervalList<Contract>(Contract._Dauer_, years * 12, 12, StartMonth); 
			this.compound = parent; 
			this.id = id; 
			this.spacedistribution = spacedistribution;
			emptycontracts = new RecyclingFactory<Contract>(() => { return new Contract(leerstandskosten, rec); });
			generalDraft=new DraftContract();
			this.months = new ContractMonths(this, 12, costcount);
		}

		/// <summary>
		/// Shallow copy: the clone shares the contract list, pools, drafts and months with the
		/// original.
		/// </summary>
		public Unit Clone() { return (Unit)MemberwiseClone(); }

		public void Reset() 
		{ 
			contracts.Clear(); 
			emptycontracts.Clear();
		}

		public void SetKnownContract(SimPrototype sp, KnownContract kc, DateTime starttime)
		{
			knownDraft = new DraftContract();
			knownPrototype = sp;
			knownDraft.contractor = kc.contractor;
			knownDraft.Optionsanzahl = kc.Optionsanzahl;
			knownDraft.Optionslaufzeit = kc.Optionslaufzeit;
			knownDraft.Vertragslaufzeit = kc.Vertragslaufzeit;
			// The vacancy before a known contract runs from the simulation start to that
			// contract's start.
			knownDraft.LeerstandsDauer = TotalMonths(starttime, kc.Vertragsbeginn);
		}

		public static int TotalMonths(DateTime first, DateTime second)
		{
			// A second date on a month's last day counts as the next month: first in month 1 with
			// second on the last day of month 3 gives 3, and an earlier day in month 3 gives 2.
			second = second.AddDays(1);
			return 12 * (second.Year - first.Year) + (second.Month - first.Month);
		}

		/// <summary>
		/// End month of the timeline; with no contracts it is the building's start month, clamped
		/// to at least 0.
		/// </summary>
		public int uende { get { return contracts.Count == 0 ? Math.Max(0, compound.Building.startmonth) : contracts.Last.ende; } }

		void CreateEmptyContract(ContractStep trm, Recycler rec, int UpToMonth)
		{
			// The first contract draws a floor space rounded to one decimal, and later vacancies
			// take the previous contract's space.
			var space = contracts.Count == 0 ? Math.Round(spacedistribution.DrawLocked(), 1) : contracts.Last().space;
			var c = emptycontracts.Create();
			c.ResetEmpty(uende, UpToMonth, space, this);
			contracts.Add(c);
			c.AddPayments(trm);
		}

		void CreateByPrototype(ContractStep trm, Recycler rec, string contractor)
		{
			SimPrototype prototype;
			DraftContract draft;
			// The known contract is used only as the unit's first contract.
			if (knownPrototype != null && contracts.Count() == 0)
			{
				prototype = knownPrototype;
				draft = knownDraft;
			}
			else
			{
				prototype = compound.Draw();
				draft = generalDraft;
				prototype.ToDraft(draft, contractor, uende);
			}
			if (draft.LeerstandsDauer > 0)
				CreateEmptyContract(trm, rec, Math.Min(uende + draft.LeerstandsDauer, compound.Building.endmonth));

			if (uende < trm.FinalEnd)
			{
				var c = prototype.contracts.Create();
				c.Reset(uende, draft, Math.Round(spacedistribution.DrawLocked(), 1), this);
				contracts.Add(c);

				// A contract starting after this step is only added here; later Step calls
				// continue it and book its payments.
				if (c.begin < trm.StepEnd)
				{
					c.ContinueContract(trm);
					c.AddPayments(trm);
				}
			}
		}

		public void Step(ContractStep trm, Recycler rec, Namer Contractors)
		{
			if (uende >= trm.StepStart && contracts.Count > 0)
			{
				for (int i = 0; i < contracts.Count - 1;++i)
				{
					var c = contracts[i];

					if (c.ende >= trm.StepStart)
						c.AddPayments(trm);
				}

				var last = contracts[contracts.Count - 1];

				if ((last.state & Contract.State.closed) == 0)
					last.ContinueContract(trm);

				if (last.ende >= trm.StepStart)
					last.AddPayments(trm);
			}

			while (uende < trm.StepEnd)
			{
				CreateByPrototype(trm, rec, Contractors.Next());
				// A closing contract ends the unit: the rest of the time up to the building's end
				// becomes vacancy, and no further contracts are drawn.
				if ((contracts.Last().state & Contract.State.closeunit) == Contract.State.closeunit)
				{
					CreateEmptyContract(trm, rec, compound.Building.endmonth);
					break;
				}
			}
		}

		public cphase State(int month)
		{
			var c = ContractAt(month);

			if (c == null)
				return cphase.unknown;

			return c.StateAt(month);
		}

		public Contract ContractAt(int month)
		{
			for (int i = 0; i < contracts.Count; ++i)
				if (contracts[i].begin <= month && month < contracts[i].ende)
					return contracts[i];

			return null;
		}
	}

	public class ContractStep
	{
		public int StepStart;
		public int StepEnd;
		public int FinalEnd;
		public bool OpenEnd;
	}
}
