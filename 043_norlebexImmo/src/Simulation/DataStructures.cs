/*
 * Models the credits of a property simulation and the random risk events drawn for it. CreateStock
 * turns a credit document into CreditStock objects, and each gets a priority, or 1000 when none is
 * configured. SimKreditPriorities groups these credits by priority so that a sum of sale proceeds
 * can be spent on unpaid balances one group at a time, in ascending priority order. Each credit
 * follows a fixed cycle per year: Initialize binds its named positions, Update resets the payable
 * maximum and the unpaid amount, Split lowers the unpaid amount, and Action writes the results
 * back. SimRisks draws at most one risk event per call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Daten.ObjektBasis;
using Evdavik.Properties;

using teldarel.data;
using norlebex.KreditSpiegel;


namespace norlebex.Immo.Simulation
{
	/// <summary>
	/// One priority rank together with all credits that share it; Split lowers their unpaid amounts
	/// together.
	/// </summary>
	public class SimKreditPriority
	{
		public readonly double priority;
		private readonly IKreditFacility[] kredits;
		public IPropertyAccessor<double> MinAbschlag;
		public readonly string MinAbschlagName;

		/// <summary>
		/// index is the 1-based rank of this group, so MinAbschlagName is unique for each group
		/// within one SimKreditPriorities.
		/// </summary>
		public SimKreditPriority(double priority,IKreditFacility[] kredits,int index)
		{
			this.priority = priority;
			this.kredits = kredits;
			MinAbschlagName = "MaxAbschlag_Priority"+index;
		}

		/// <summary>
		/// Sum of the payable maximum over the group; it is current only after each credit's Update
		/// for the year.
		/// </summary>
		public double RestMax
		{
			get
			{
				return kredits.Sum(x=>x.RestMax);
			}
		}

		/// <summary>
		/// Spends sum on this group's unpaid balances and leaves the remainder in sum for the next
		/// group. Unpaid 100 and 300 with sum 200 give ratio 0.5, leaving 50 and 150 and a sum of
		/// 0. A zero or negative sum changes nothing.
		/// </summary>
		public void Split(ref double sum)
		{
			if (sum <= 0) return;
			var Unpaied = kredits.Sum(x=>x.Unpaied);
			// The test is strictly greater, so an equal sum takes the else branch with ratio 1,
			// which clears every balance and sets sum to 0. A group whose total unpaid is 0 takes
			// this branch, so no division by zero occurs.
			if (sum > Unpaied)
			{
				foreach (var k in kredits) k.Unpaied = 0;
				sum -= Unpaied;
			}
			else
			{
				var ratio = sum/Unpaied;
				foreach (var k in kredits) k.Unpaied -= k.Unpaied*ratio;
				sum = 0;
			}
		}
	}

	public class SimKreditPriorities
	{
		public readonly SimKreditPriority[] skp;

		/// <summary>
		/// Collects the distinct priorities, sorted ascending; group i gets index i+1.
		/// </summary>
		public SimKreditPriorities(IKreditFacility[] kredits)
		{
			var rankset = new HashSet<double>();
			foreach (var k in kredits) rankset.Add(k.Priority);
			var ranks = rankset.ToArray(); Array.Sort(ranks);
			skp = new SimKreditPriority[ranks.Length];
			for (int i = 0; i < ranks.Length; i++)
			{
				skp[i] =new SimKreditPriority(ranks[i],kredits.Where(x=>x.Priority == ranks[i]).ToArray(),i+1); 
			}
		}
		/// <summary>
		/// Groups are paid in ascending priority value, so later groups get only what earlier ones
		/// left.
		/// </summary>
		public void Split(ref double sum)
		{
			for (int i = 0; i < skp.Length; i++)
			{
				skp[i].Split(ref sum);
			}
		}
	}

	public class CreditStock : IKreditFacility
	{
		public readonly string positionname;
		protected IPropertyAccessor<double> rest;
		protected IPropertyAccessor<double> restmax;
		protected IPropertyAccessor<double> unpaied;
		protected IPropertyAccessor<double> rfq;
		
		public double Priority
		{
			get;
			private set;
		}

		/// <summary>
		/// Amount still unpaid; Update sets it to RestMax and Split lowers it.
		/// </summary>
		public double Unpaied
		{
			get; set;
		}

		public double RestMax
		{
			get; protected set;
		}

		public double Total
		{
			get;
			private set;
		}

		public string Label
		{
			get;
			private set;
		}

		public CreditStock(string name, string label,double priority, double total)
		{
			positionname = name;
			Priority = priority;	
			Total = total;
			Label = label;
			
		}

		/// <summary>
		/// Shallow copy: the value properties are copied, and the accessor references stay shared
		/// until Initialize runs on the copy.
		/// </summary>
		public CreditStock Clone()
		{
			return (CreditStock)MemberwiseClone();
		}

		/// <summary>
		/// The payable maximum is this year's _Rest; this must run after Initialize and before
		/// Split.
		/// </summary>
		public virtual void Update(PropertyProvider simjahr, int year)
		{
			RestMax = simjahr[rest];
			Unpaied = RestMax;
		}
		/// <summary>
		/// Writes the unpaid amount to _Ausfall and (Unpaied-RestMax)/RestMax to _RFQ; when RestMax
		/// is 0 this division gives NaN or infinity.
		/// </summary>
		public virtual void Action(PropertyProvider simjahr)
		{
			simjahr[unpaied] = Unpaied;
			simjahr[rfq] = (Unpaied-RestMax)/RestMax;
			simjahr[restmax] = RestMax;
		} 
		
		/// <summary>
		/// Binds the positions named positionname plus _Rest, _RestMax, _Ausfall and _RFQ; the last
		/// two are requested as writeable.
		/// </summary>
		public void Initialize(IReadonlyTemplate t)
		{
			rest = t.SafeAccessorOf<double>(positionname+"_Rest") ;
			restmax = t.SafeAccessorOf<double>(positionname+"_RestMax") ;
			unpaied = t.SafeWriteableAccessorOf<double>(positionname+"_Ausfall");
			rfq = t.SafeWriteableAccessorOf<double>(positionname+"_RFQ");
		}

		/// <summary>
		/// Builds one credit per inventory entry and one per priority node. An id without a
		/// configured priority gets 1000. Inventory credits start from their residual debt at the
		/// first planning's start date and take their start year from kredit.anfang. Priority nodes
		/// get Total NaN.
		/// </summary>
		public static CreditStock[] CreateStock(KreditDoc kdoc)
		{
			KreditPriorities kp =	kdoc.doc.Get<KreditPriorities>(KS.KreditePriorities);
			List<CreditStock> list = new List<CreditStock>(); 
		
			kdoc.kreditinventar.CreateUniqueIDs(1);
			foreach (var kredit in kdoc.kreditinventar.kredite)
			{
		
				var priority =  kp.priorities.FirstOrDefault(x=>x.id ==  kredit.id);
				if (kredit.IsDispo)
				{
					list.Add(new SingleDispoKredit(kredit.id,
												   kredit.bezeichnung,
						                           priority ==  null ? 1000 : priority.priority,
					                               kredit.nominal,
					                               kredit.Kreditphasen.RestschuldEUR(kdoc.Planungen[0].startdate,kdoc.ZinsParam()),
						                           kdoc.ZinsParam().DateToYear(kredit.anfang)));
				}
				else
				{
					list.Add(new SingleKredit(kredit.id,
					                          kredit.bezeichnung,
					                          priority ==  null ? 1000 : priority.priority,
					                          kredit.nominal,
					                          kredit.Kreditphasen.RestschuldEUR(kdoc.Planungen[0].startdate,kdoc.ZinsParam()),
					                          kdoc.ZinsParam().DateToYear(kredit.anfang)));
				}
			}
			foreach (var kredit in KreditPriorityNode.CreateList())
			{
				var priority =kp.priorities.FirstOrDefault(x=>x.id ==  kredit.ID);
				list.Add(new CreditStock(kredit.ID,kredit.Label,priority ==  null ? 1000 : priority.priority,double.NaN));
			}
		
			return list.ToArray();
		}
	}

	public class SingleKredit : CreditStock
	{
		protected readonly double Nominal;
		protected readonly double RestStart;
		protected readonly int StartYear;

		public SingleKredit(string name, string label, double priority, double nominal, double RestStart, int StartYear)
			: base(name, label, priority, nominal)
		{
			Nominal = nominal;
			this.RestStart = RestStart;
			this.StartYear = StartYear;
		}

		/// <summary>
		/// The StartYear test comes first, so it wins even when StartYear is 0. Otherwise year 0
		/// uses the opening residual debt, and later years use the previous year's _Rest.
		/// </summary>
		public override void Update(PropertyProvider simjahr, int year)
		{
			if (year == StartYear)
			{
				RestMax = Nominal;
			}
			else if (year == 0)
			{
				RestMax = RestStart;
			}
			else
			{
				RestMax = ((Jahresabschluss)simjahr).Vorjahr[rest];
			}
			Unpaied = RestMax;
		}

		/// <summary>
		/// Here _RFQ is the share of the nominal that is not unpaid: nominal 1000 with 250 unpaid
		/// gives 0.75.
		/// </summary>
		public override void Action(PropertyProvider simjahr)
		{
			simjahr[unpaied] = Unpaied;
			simjahr[rfq] = (Nominal - Unpaied) / Nominal;	
			simjahr[restmax] = RestMax;
		}
	}

	public class SingleDispoKredit : SingleKredit
	{
		public SingleDispoKredit(string name, string label, double priority, double nominal, double RestStart, int StartYear)
			: base(name, label, priority, nominal, RestStart, StartYear)
		{
		}

		/// <summary>
		/// Later years use the previous year's _Rest, and year 0 or below uses the current year's;
		/// StartYear and the nominal play no part.
		/// </summary>
		public override void Update(PropertyProvider simjahr, int year)
		{
			if (year > 0)
			{
				RestMax = ((Jahresabschluss)simjahr).Vorjahr[rest];
			}
			else
			{
				RestMax = simjahr[rest];
			}
			Unpaied = RestMax;
		}
	}

	public class Plot
	{
		public readonly List<Building> buildings;
		public Plot()
		{
			buildings = new List<Building>();
		}
	}

	public class Salesman
	{
		public int month;
		public int salemonth;
		public Contract contract;
		public cphase phase;
		public double space;
		internal Building.Multiplier sale;
		public SimPrototype prototype;
		public SaleReference saleref;
		public readonly StringIndex Prices;
		public readonly StringIndex Phases;
		public readonly int iBankrott;
		public readonly int iEmpty;
		public readonly int iNormal;
		/// <summary>
		/// Indexed as [price][phase], following the order of the constructor arrays.
		/// </summary>
		public readonly SalePayments[][] payments;
		public Salesman(string[] prices, string[] phases)
		{
			Prices = new StringIndex(true);
			payments = new SalePayments[prices.Length][];
			for (int i = 0; i < prices.Length;i++ )
				payments[i] = new SalePayments[phases.Length];

			Prices = new StringIndex(prices.Length, true);
			for (int i = 0; i < prices.Length; i++)
				Prices.Register(prices[i]);
			
			Phases = new StringIndex(phases.Length,true);
			for (int i = 0; i < phases.Length; i++)
				Phases.Register(phases[i]);
			// Indexes of the fixed phase names within the registered phases.
			iBankrott = Phases.SafeIndexOf("Bankrott");
			iEmpty = Phases.SafeIndexOf("Empty");
			iNormal = Phases.SafeIndexOf("Normal");
		}

		/// <summary>
		/// True only when all four references are set.
		/// </summary>
		public  bool IsValid()
		{
			return contract != null && sale != null && prototype != null && saleref != null;
		}
	}

	public class SimRisk
	{
		public Evdavik.Destiny.Occurence<bool>.DrawDelegate occurence;
		public Evdavik.Destiny.IDistribution damage;
		public Evdavik.Destiny.IDistribution duration;
		public double RentReduction;
		public double CostReduction;
	}

	public class DrawnRisk
	{
		public double damage;
		public int start;
		public int duration;
		public double RentReduction;
		public double CostReduction;
	}

	public class SimRisks : List<SimRisk>
	{
		private Evdavik.Destiny.IDistribution start;

		/// <summary>
		/// Adds one SimRisk per list entry, holding its occurrence test, its damage and duration
		/// distributions and its reductions.
		/// </summary>
		public SimRisks(BuildingRiskList risks)
		{
			foreach (var risk in risks)
			{
				Add(new SimRisk {
					occurence = Evdavik.Destiny.Occurence<bool>.Create(risk.wkt,true,false),
				    damage = risk.damage.CreateDistribution(),
					duration = risk.duration.CreateDistribution(),
					RentReduction = risk.RentReduktion,
				    CostReduction = risk.CostReduktion
				});
			}
			start = new Evdavik.Destiny.StandardUniformDistribution();
		}

		/// <summary>
		/// Checks the risks in list order and returns the first one that occurs, so each call
		/// yields at most one event, or null. The start is month plus a whole number of months from
		/// 0 to 11 taken from a standard uniform draw: a draw of 0.5 gives month+6. The duration is
		/// the rounded draw.
		/// </summary>
		public DrawnRisk DrawRisk(int month)
		{
			for(int i = 0; i < Count;i++)
			{
				if (this[i].occurence.Invoke())
					return new DrawnRisk { damage = this[i].damage.Draw(),
						                   duration = (int) Math.Round(this[i].duration.Draw()),
						                   RentReduction = this[i].RentReduction,
						                   CostReduction = this[i].CostReduction,
						                   start = month + (int)Math.Floor(start.Draw() * 12)
					                       };
			}
			return null;
		}
	}
}
