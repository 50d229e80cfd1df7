/*
 * Turns a contract prototype, or a known contract based on one, into the distributions and rent
 * lists the simulation draws from, along with a pool of Contract objects bound to it. ToDraft
 * fills a reused DraftContract with drawn option count, option and contract terms, and the vacancy
 * before the contract. ClearLoop resets the pool and the cost state between simulation loops.
 */
using Evdavik.Destiny;
using System.Linq;

namespace norlebex.Immo.Simulation 
{
	[System.Diagnostics.DebuggerDisplay("SimPrototype {prototype.typename}")]
	public class SimPrototype
	{
		public readonly ContractPrototype prototype;
		public readonly string id;
		public readonly SimLeerstaende leerstaende;
		public readonly IDistribution Vertragslaufzeit;
		readonly IDistribution Optionslaufzeit;
		readonly IDistribution Optionsanzahl;
		public readonly Occurence<bool>.DrawDelegate Optionswahrscheinlichkeit;
		public readonly IDistribution Verlängerungswahrscheinlichkeit;
		public readonly IDistribution PoD;
		public readonly SimCosts Costs;
		public readonly SimRentList Rent;
		public readonly SimRentList Rent2;
		public readonly RecyclingFactory<Contract> contracts;

		public SimPrototype(ContractPrototype cp, SimCostDefinitions def, InflationInventar ii, Recycler rec, StringIndex kou) 
		{
			prototype = cp;
			id = cp.typename;
			PoD = OccurenceDistribution.Create(cp.Ausfalldauer.CreateDistribution().Minimum(1).Round(0), cp.PoD);
			Optionsanzahl = cp.Optionsanzahl.CreateDistribution().Minimum(0).Round(0);
			Optionslaufzeit = cp.Optionslaufzeit.CreateDistribution().Minimum(1).Round(0);
			Optionswahrscheinlichkeit = Occurence<bool>.Create(cp.OptionsWahrscheinlichkeit, true, false);
			Verlängerungswahrscheinlichkeit = OccurenceDistribution.Create(cp.VerlängerungsDauer.CreateDistribution().Minimum(1).Round(0), cp.VerlängerungsWahrscheinlichkeit);
			Vertragslaufzeit = cp.Vertragslaufzeit.CreateDistribution().Minimum(1).Round(0);
			leerstaende = new SimLeerstaende(cp.leerstand.Select(x => new SimLeerstand(x.frommonth, x.LeerstandsDauer.CreateDistribution().Minimum(0).Round(0))).ToArray());
			Costs = SimCosts.CreateSimCosts(cp.Costs, def, ii);
			// Rent stays null unless the definition has at least one phase, and the same holds for
			// Rent2.
			if (cp.Rent != null && cp.Rent.phases != null && cp.Rent.phases.Count > 0)
				Rent = new SimRentList(cp.Rent, ii, true);
			if (cp.Rent2 != null && cp.Rent2.phases != null && cp.Rent2.phases.Count > 0)
				Rent2 = new SimRentList(cp.Rent2, ii, false);
			// The creator binds each new Contract to this prototype, so recycled contracts keep
			// that link.
			contracts = new RecyclingFactory<Contract>(() => { return new Contract(this, rec, kou); });
		}

		public SimPrototype(KnownContract kc, SimPrototype sp, SimCostDefinitions def, InflationInventar ii, Recycler rec, StringIndex kou) 
		{
			prototype = sp.prototype;
			// The id joins the type name, the contractor and a random number below 100000, which
			// keeps known contracts of one type apart.
			id = prototype.typename+kc.contractor+new System.Random().Next(100000).ToString();
			// The contract-term, option and vacancy distributions stay null here, so ToDraft needs
			// a prototype from the first constructor. Unit pairs known prototypes with the draft
			// built by SetKnownContract.
			PoD = sp.PoD;
			Optionswahrscheinlichkeit = sp.Optionswahrscheinlichkeit;
			Verlängerungswahrscheinlichkeit = sp.Verlängerungswahrscheinlichkeit;
			Costs = SimCosts.CreateSimCosts(kc.Costs, def, ii);
			if (kc.Rent != null && kc.Rent.phases.Count > 0)
				Rent = new SimRentList(kc.Rent, ii, true);
			if (kc.Rent2 != null && kc.Rent2.phases.Count > 0)
				Rent2 = new SimRentList(kc.Rent2, ii, false);
			contracts = new RecyclingFactory<Contract>(() => { return new Contract(this, rec, kou); });
		}

		public void ClearLoop()
		{
			contracts.Clear();
			Costs.ClearLoop();
		}

		public void ToDraft(DraftContract c, string contractor, int month)
		{
			c.contractor = contractor;
			c.Optionsanzahl = (int)Optionsanzahl.Draw();

			// Without options, Optionslaufzeit keeps whatever value the reused draft held before.
			if (c.Optionsanzahl > 0)
				c.Optionslaufzeit = (int)Optionslaufzeit.Draw();

			c.Vertragslaufzeit = (int)Vertragslaufzeit.Draw();
			c.LeerstandsDauer = leerstaende.Draw(month);
		}
	}
}
