/*
 * Builds the per-year simulation inputs for one scenario of a wind park and the time-step
 * calculation of turnover. The constructor computes depreciation and quarterly investment shares.
 * It looks up the "Strompreis_X" and "Wind_X" dispensers in the DestinyComposer and makes sure a
 * "Capacity" dispenser exists, registering yearly allocators if it is missing. It then creates one
 * SimSzenarioYear per year from these parts and from the cost models. AllCostsPerSzenario throws
 * unless every cost name already has a dispenser; RegisterKosten and KostenIndex are the code here
 * that register them. At simulation time, TurnoverDailyPerSzenario.Compute reads the current and
 * previous-period samples and blends per-cluster minimum prices with a linearly interpolated
 * risk-factor price.
 */
using System.Linq;
using System.Collections.Generic;
using Evdavik;
using Evdavik.Controls.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Controls.Components;
using Evdavik.Destiny;
using norlebex.Risikofaktor;
using System;
using Evdavik.BaseData;
using Evdavik.Table;


namespace norlebex.Wind
{
	public class SimSzenario
	{
		/// <summary>
		/// One entry per year index 0 to maxyears-1, filled in order by the constructor.
		/// </summary>
		public readonly SimSzenarioYear[] szenarioyears;

		/// <summary>
		/// Flat array of four quarterly investment shares per year; year i occupies elements i*4 to
		/// i*4+3.
		/// </summary>
		public readonly double[] InvShareQuartal;

		public SimSzenario(Windpark park, Szenario sz, int maxyears, Int<Dispenser> SzenarioIndex, DestinyComposer composer)
		{
			var afa_share = AfaShare(park, sz, maxyears);
			var invshare4 = InvShareQuartal = InvShare(sz, maxyears);

			var PreisIndex = composer.Find("Strompreis_X");
			if (!PreisIndex.IsValid)
				throw new InvalidOperationException("RF Strompreis nicht definiert");

			var WindIndex = composer.Find("Wind_X");
			if (!WindIndex.IsValid)
				throw new InvalidOperationException("RF Wind nicht definiert");

			// Has one entry per non-empty cluster, so an empty result means no cluster has
			// devices.
			var ClusterShare = this.ClusterShare(sz, park);
			if (ClusterShare == null || ClusterShare.Length==0)
				throw new InvalidOperationException("keine nichtleeren Cluster definiert");

			// Must run before AllCostsPerSzenario, which throws when "Capacity" is not found.
			var CapacityIndex = this.CapacityIndex(SzenarioIndex, park, composer);

			szenarioyears = new SimSzenarioYear[maxyears];

			for (int i = 0; i < maxyears; i++)
			{
				double[] invshare = new double[4];
				// Copies this year's four quarters, e.g. i=2 takes elements 8 to 11; InvShare pads
				// with zeros so the array is long enough.
				Array.Copy(invshare4, i * 4, invshare, 0, 4);

				// For i=0 the previous-year call gets -1, which yields an all-zero array of the
				// right length.
				var td = new TurnoverDailyPerSzenario(
					i,
					WindIndex, CapacityIndex, PreisIndex,
					ClusterShare,
					this.MindestPreise(park, sz, i),
					this.MindestPreise(park, sz, i - 1));

				var ac = AllCostsPerSzenario(i, park, sz, composer);

				szenarioyears[i] = new SimSzenarioYear(
					afa_share[i],
					invshare,
					ac,
					td);
			}
		}

		/// <summary>
		/// Spreads a total of -1 over years and clusters in proportion to device count. A cluster
		/// of 5 out of 20 devices with Abschreibungsdauer 10 gets -0.025 per full year, -0.25 over
		/// its whole depreciation. Year windows start at park.StartPoint and are one calendar year
		/// long. Returns all zeros when there are no devices or the duration is not positive.
		/// </summary>
		public double[] AfaShare(Windpark park, Szenario sz, int years)
		{

			int total = 0;
			for (int i = 0; i < sz.cluster.Count; i++)
			{
				total += sz.cluster[i].NumberOfDevices;
			}
			double[] afa0 = new double[years];
			if ((total > 0) && (park.Abschreibungsdauer > 0))
			{
				double invers = -1.0 / park.Abschreibungsdauer / total;
				double[,] afa = new double[sz.cluster.Count, years];


				for (int i = 0; i < sz.cluster.Count; i++)
				{
					DateTime anfang = park.StartPoint.Date;
					DateTime ende;
					DateTime inbetriebnahme = sz.cluster[i].Inbetriebnahme.Date;
					DateTime betriebsdauer = inbetriebnahme.AddYears(park.Abschreibungsdauer);
					double amount = invers * sz.cluster[i].NumberOfDevices;

					for (int j = 0; j < years; j++)
					{
						ende = anfang.AddYears(1);
						// The window ends before commissioning, so nothing is depreciated yet.
						if (ende < sz.cluster[i].Inbetriebnahme.Date)
						{
							afa[i, j] = 0;
						}
						else if (anfang <= inbetriebnahme)
						{
							// Commissioning falls inside this window, so only the fraction from
							// commissioning to window end counts, e.g. roughly half for a mid-year
							// start.
							afa[i, j] = amount * LengthInYears(inbetriebnahme, ende);
						}
						else if (ende < betriebsdauer)
						{
							afa[i, j] = amount;
						}
						else if (anfang <= betriebsdauer)
						{
							// The last partial year counts only up to the end of depreciation.
							afa[i, j] = amount * LengthInYears(anfang, betriebsdauer);
						}
						else
						{
							afa[i, j] = 0;
						}
						anfang = ende;
					}
				}
				// Collapses the per-cluster table to one total per year.
				for (int j = 0; j < years; j++)
				{
					double calc = 0;
					for (int i = 0; i < sz.cluster.Count; i++)
					{
						calc += afa[i, j];
					}
					afa0[j] = calc;
				}
			}

			return afa0;
		}

		/// <summary>
		/// Returns the subsidised price per non-empty cluster for the given year, or 0 outside the
		/// support period. The period starts in the commissioning year and lasts the shorter of
		/// Betriebsdauer and FoerderDauer.
		/// </summary>
		public double[] MindestPreise(Windpark park, Szenario sz, int year)
		{
			if (year == -1)
			{
				// The length matches ClusterShare, which TurnoverDailyPerSzenario requires.
				return new double[sz.NonEmptyCluster(park.PowerOfDevices).Count()];
			}

			var mp = new List<double>();

			foreach (var cl in sz.NonEmptyCluster(park.PowerOfDevices))
			{
				if (year >= park.SpotInYear(cl.Inbetriebnahme)
					&& year < park.SpotInYear(cl.Inbetriebnahme.AddYears(Math.Min(cl.Betriebsdauer, cl.FoerderDauer))))
					mp.Add(park.GefoerderterStrompreis(cl.Inbetriebnahme));
				else
					mp.Add(0.0);
			}

			return mp.ToArray();
		}

		/// <summary>
		/// Keeps the whole InvSpread, even if it is longer than years*4, and pads shorter data with
		/// zeros.
		/// </summary>
		public double[] InvShare(Szenario sz, int years)
		{
			var inv1 = new List<double>();

			if (sz.InvSpread != null)
				inv1.AddRange(sz.InvSpread);

			while (inv1.Count < years * 4)
			{
				inv1.Add(0);
			}

			return inv1.ToArray();
		}

		/// <summary>
		/// Share of the year during which each cluster runs: 1 minus the fractional part of its
		/// SpotInTime. For example, 3.25 gives 0.75 and a whole number gives exactly 1.
		/// </summary>
		public double[] ClusterShare(Szenario sz, Windpark park)
		{
			var cs = new List<double>();
			foreach (var cl in sz.NonEmptyCluster(park.PowerOfDevices))
			{
				double time = park.SpotInTime(cl.Inbetriebnahme);
				cs.Add(1.0 - (time - Math.Truncate(time)));
			}

			return cs.ToArray();
		}

		/// <summary>
		/// Same day and month count whole years; otherwise it divides by the days of the year
		/// starting at anfang, e.g. 1 Mar to 1 Sep in a non-leap year is 184/365.
		/// </summary>
		public static double LengthInYears(DateTime anfang, DateTime ende)
		{
			if (anfang.Day==ende.Day && anfang.Month==ende.Month)
			{
				return ende.Year-anfang.Year;
			}
			DateTime start = anfang;
			return (ende - start).TotalDays / (anfang.AddYears(1).Subtract(anfang)).TotalDays;
		}

		/// <summary>
		/// Returns an existing "Capacity" dispenser unchanged. Otherwise, for each year it builds
		/// per scenario a SchClusterCapacity from per-cluster distributions. The first year
		/// registers the dispenser and later years add Override allocators for their own drawing
		/// year.
		/// </summary>
		public Int<Evdavik.Destiny.Dispenser> CapacityIndex(Int<Evdavik.Destiny.Dispenser> SzenarioIndex, Windpark windpark, DestinyComposer composer)
		{
			var capacityindex = composer.Find("Capacity");
			if (capacityindex.IsValid)
				return capacityindex;

			for (int Year = 0; Year < windpark.MaxYears; Year++)
			{
				var capacity_distribution = new List<Schadensverteilung>();

				foreach (var szenario in windpark.Szenarien)
				{
					var eff = new List<IFittable>();
					eff.AddRange(windpark.wirkungsgradstruktur.FilterByScope(Scope.park, windpark.__Efficiencies));
					eff.AddRange(windpark.wirkungsgradstruktur.FilterByScope(Scope.szenario, szenario.__Efficiencies));
					var dd = new List<IDistribution>();

					foreach (var cl in szenario.NonEmptyCluster(windpark.PowerOfDevices))
					{
						var eff2 = new List<IFittable>();
						eff2.AddRange(eff);
						eff2.AddRange(windpark.wirkungsgradstruktur.FilterByScope(Scope.cluster, cl.__Efficiencies));

						// Clusters outside operation still get an entry, Constant.Zero, so
						// positions stay aligned with the NonEmptyCluster order used by
						// ClusterShare and MindestPreise.
						if ( !( (Year >= windpark.SpotInYear(cl.Inbetriebnahme)) &&
							(Year < windpark.SpotInYear(cl.Inbetriebnahme.AddYears(cl.Betriebsdauer)))))
						{
							dd.Add(Constant.Zero);	//für diesen Wind-Cluster haben wir noch nichts drin.
							continue;
						}
						// The cluster's age in years, counted from its commissioning year.
						int YearAtCluster = Year - windpark.SpotInYear(cl.Inbetriebnahme);

						// The capacity scale is device count times device power.
						var dist = Fabric.KumulierterWirkungsgradRandom(
							eff2.ConvertAll((f)=>f as Wirkungsgrad).ToArray(),
							YearAtCluster,
							cl.NumberOfDevices * windpark.PowerOfDevices);
						dd.Add(dist);
					}

					capacity_distribution.Add(new SchClusterCapacity(dd.ToArray(), Year));
				}

				var buffer1 = new CapacityBufferProvider( windpark.MaxSimCluster );
				// A single scenario is used directly; several are chosen per draw through
				// SzenarioIndex.
				var SZCapacity = (capacity_distribution.Count <= 1)
					? (IAllocator)capacity_distribution[0]
					:
					new SampleSzenarioSelection(SzenarioIndex, capacity_distribution.ToArray())
					;

				// Only the first year registers the "Capacity" name and buffer; later years attach
				// to the dispenser created then.
				if (capacityindex.IsValid)
				{
					composer.GetDispenser(capacityindex).AddAllocator(
						SZCapacity,
						AllocationType.Override,
						new Destiny.Drawing(Destiny.DrawingType.Measure, Year));
				}
				else
				{
					capacityindex = composer.RegisterA(SZCapacity,
						new Destiny.Drawing(Destiny.DrawingType.Measure, Year),
						AllocationType.Override,
						"Capacity");

					if (buffer1 != null)
						composer.SetBuffer(capacityindex, buffer1);
				}
			}

			return capacityindex;
		}
		
		/// <summary>
		/// Builds one CostsPerRF per cost group and payment timing. A non-empty group key needs the
		/// "&lt;key&gt;_X" price dispenser; an empty key leaves the price index invalid.
		/// yearlyafter_oldprice costs are collected separately and passed with -1, all others with
		/// 0.
		/// </summary>
		public AllCostsPerSzenario AllCostsPerSzenario(int year, Windpark park, Szenario sz, IDestinyDefinition RNP)
		{
			// The same cluster shares serve every year, since they depend only on commissioning
			// dates.
			var cs = ClusterShare(sz, park);

			List<CostsPerRF> costs = new List<CostsPerRF>();
			var capidx = RNP.Find("Capacity");
			if (!capidx.IsValid)
				throw new InvalidOperationException("Capacity nicht definiert");

			var wind = RNP.Find("Wind_X");
			if (!wind.IsValid)
				throw new InvalidOperationException("RF Wind nicht definiert");

			var grp = park.GroupedKosten2();

			foreach (var gc in grp)
			{
				Int<Dispenser> priceindex = Int<Dispenser>.Invalid;
				
				if (!string.IsNullOrEmpty(gc.Key) )
				{
					priceindex = RNP.Find(gc.Key + "_X");
					if (!priceindex.IsValid)
						throw new InvalidOperationException(gc.Key + " nicht definiert");
				}
				var postpaid_new = new List<CostsPerPayment>();
				var postpaid_old = new List<CostsPerPayment>();
				foreach (var gc2 in gc)
				{
					var costindex = RNP.Find(MyClass.CostName(gc2));
					if (!costindex.IsValid)
						throw new InvalidOperationException(MyClass.CostName(gc2)+ " nicht definiert");

					switch (gc2.Payment)
					{
						case PaymentMethod.yearlyafter_newprice:
							postpaid_new.Add(new CostsPostpaid(wind, capidx, costindex, cs));
							break;
						case PaymentMethod.yearlyafter_oldprice:
							postpaid_old.Add(new CostsPostpaid(wind, capidx, costindex, cs));
							break;
						default:
							// Any payment method other than the two postpaid ones lands in the
							// new-price list: yearlybefore as prepaid, the rest as daily.
							postpaid_new.Add(
								(gc2.Payment == PaymentMethod.yearlybefore)
								? (CostsPerPayment)new CostsPrepaid( wind, capidx, costindex, cs)
								: new CostsPerPaymentDaily(wind, capidx, costindex, cs));
						break;
					}
				}

				if (postpaid_new.Count > 0)
					costs.Add( new CostsPerRF(priceindex, 0, postpaid_new.ToArray()));
				if (postpaid_old.Count > 0)
					costs.Add( new CostsPerRF(priceindex, -1, postpaid_old.ToArray()));
			}

			return new AllCostsPerSzenario(year, costs.ToArray());
		}

		/// <summary>
		/// Registers one cost dispenser per group and throws if its name already exists. Each year,
		/// costs of park, scenario and cluster scope are filtered by group.list and combined per
		/// cluster. Clusters out of operation get an empty SCKosten.
		/// </summary>
		protected static void KostenIndex(Int<Dispenser> SzenarioIndex, Windpark windpark, DestinyComposer composer, Windpark.GroupCost group)
		{
			var costsindex = composer.Find(MyClass.CostName(group));
			if (costsindex.IsValid)
				throw new InvalidOperationException(MyClass.CostName(group) + " already defined");

			for (int Year = 0; Year < windpark.MaxYears; Year++)
			{
				var cost_distribution = new List<Schadensverteilung>();
				foreach (var szenario in windpark.Szenarien)
				{
					var costs = new List<IFittable>();
					costs.AddRange(FittingStructure<KostenDef>.FilterByScope(group.list, Scope.park, windpark.__Costs));
					costs.AddRange(FittingStructure<KostenDef>.FilterByScope(group.list, Scope.szenario, szenario.__Costs));
					var cc = new List<SCKosten>();

					foreach (var cl in szenario.NonEmptyCluster(windpark.PowerOfDevices))
					{
						var c2 = new List<IFittable>();
						c2.AddRange(costs);
						c2.AddRange(FittingStructure<KostenDef>.FilterByScope(group.list, Scope.cluster, cl.__Costs));

						if (! (Year >= windpark.SpotInYear(cl.Inbetriebnahme) &&
							(Year < windpark.SpotInYear(cl.Inbetriebnahme.AddYears(cl.Betriebsdauer)))))
						{
							cc.Add(new SCKosten(null, cl.NumberOfDevices)); //Summe=0, 1 Draw
							continue;
						}
						int YearAtCluster = Year - windpark.SpotInYear(cl.Inbetriebnahme);
						SCKosten kosten = Fabric.KumulierteKostenRandom(
							c2.ConvertAll((f)=>f as Kosten).ToArray(),
							YearAtCluster,
							cl.NumberOfDevices);
						cc.Add(kosten);
					}

					cost_distribution.Add(new SchClusterKosten(cc.ToArray(), Year));
				}

				var buffer1 = new CostBufferProvider( windpark.MaxSimCluster );
				var SZcost = (cost_distribution.Count <= 1)
					? (IAllocator) cost_distribution[0]
					: 
					new SampleSzenarioSelection(SzenarioIndex, cost_distribution.ToArray())
					;

				// Always true in the first year because an existing name throws above; later years
				// take the else branch.
				if (!costsindex.IsValid)
				{
					costsindex = composer.RegisterA(SZcost,
						new Destiny.Drawing(Destiny.DrawingType.Measure, Year),
						AllocationType.Override,
						MyClass.CostName(group));

					if (buffer1 != null)
						composer.SetBuffer(costsindex, buffer1);
				}

				else
				{
					composer.GetDispenser(costsindex).AddAllocator(SZcost,
						Evdavik.Destiny.AllocationType.Override, 
						new Evdavik.Destiny.Destiny.Drawing(Evdavik.Destiny.Destiny.DrawingType.Measure, Year));
				}
			}
		}

		/// <summary>
		/// Calling this twice on the same composer throws, because KostenIndex rejects names that
		/// are already defined.
		/// </summary>
		public static void RegisterKosten(Int<Dispenser> SzenarioIndex, Windpark windpark, DestinyComposer composer)
		{
			foreach (var gc in windpark.GroupedKosten())
			{
				KostenIndex(SzenarioIndex, windpark, composer, gc);
			}
		}
	}

	/// <summary>
	/// Linear price over the year fraction: with preis0 40 and preis1 50, PreisAt(0.5) is 45.
	/// </summary>
	internal sealed class RFPreis
	{
		// RFPreis0 per Zufall festgelegt, in TurnoverDailyPerSzenario

		public double RFPreis0;
		public double RFPreisanstieg;

		public void Update( double preis0, double preis1)
		{
			RFPreis0 = preis0;
			RFPreisanstieg = (preis1 - preis0);
			}

		public double PreisAt( double at)
		{
			return RFPreis0+at*RFPreisanstieg;
		}

	}

	/// <summary>
	/// Holds dispenser indices and per-cluster arrays of equal length; Compute turns one simulation
	/// step into a turnover value.
	/// </summary>
	public class TurnoverDailyPerSzenario
	{
		protected readonly Int<Dispenser> m_CapacityIndex;
		protected readonly Int<Dispenser> m_WindIndex;
		protected readonly Int<Dispenser> m_PreisIndex;

		protected readonly double[] m_ClusterShare;
		protected readonly double[] m_MindestPreis;
		protected readonly double[] m_MindestPreisVorjahr;

		/// <summary>
		/// Overwritten on every Compute call, so each call depends on the instance's own state.
		/// </summary>
		internal RFPreis m_preis;
		internal int year;

		public TurnoverDailyPerSzenario(
			int year,
			Int<Dispenser> WindIndex,
			Int<Dispenser> CapacityIndex,
			Int<Dispenser> PreisIndex,
			double[] ClusterShare,
			double[] MindestPreis,
			double[] MindestPreisVorjahr
			)
		{

			if (ClusterShare == null || ClusterShare.Length == 0)
				throw new ArgumentNullException("TurnoverDailyPerSzenario.ClusterShare");
			if (MindestPreis == null || MindestPreis.Length != ClusterShare.Length)
				throw new ArgumentNullException("TurnoverDailyPerSzenario.MindestPreis");
			if (MindestPreisVorjahr == null )
				throw new ArgumentNullException("TurnoverDailyPerSzenario.MindestPreisVorjahr");

			if (ClusterShare.Length != MindestPreis.Length)
				throw new ArgumentException("TurnoverDailyPerSzenario.ClusterShare.Length != MindestPreis.Length");
			if (ClusterShare.Length != MindestPreisVorjahr.Length)
				throw new ArgumentException("TurnoverDailyPerSzenario.ClusterShare.Length != MindestPreisVorjahr.Length");

			this.year = year;
			m_WindIndex = WindIndex;
			m_CapacityIndex = CapacityIndex;
			m_PreisIndex = PreisIndex;
			m_ClusterShare = ClusterShare;
			m_MindestPreis = MindestPreis;
			m_MindestPreisVorjahr = MindestPreisVorjahr;

			m_preis = new RFPreis();
		}



		/// <summary>
		/// Average of max(FestPreis, linear price) over [aFrom, bTo). For example, RFPreis0 40
		/// rising by 20 with FestPreis 50 on [0,1) crosses at 0.5: the first half yields 50 and the
		/// second averages 55, so the result is 52.5. Without a crossing inside the interval it
		/// compares only with the price at t=0.
		/// </summary>
		internal static double IntervalPreis(double FestPreis, double aFrom, double bTo, RFPreis rf)
		{
			// RFPreis: Preis linear mit Steigung rf.RFPreisanstieg steigend
			// FestPreis: konstanter Preis wird immer angesetzt.
			// liefert den mittleren Preis mit aFrom <= at < bTo für den Zeitpunkt at.

			if (rf.RFPreisanstieg == 0)
			{
				return Math.Max(FestPreis, rf.RFPreis0);
			}

			double zardt = (FestPreis - rf.RFPreis0) / rf.RFPreisanstieg; // der Zeitpunkt wo sie gleich sind

			if (zardt > aFrom && zardt < bTo )
			{
				double rf1, fest1;
				if (rf.RFPreisanstieg > 0)
				{
					rf1 = FestPreis;
					fest1 = rf.PreisAt((zardt + bTo) / 2);
				}
				else
				{
					rf1 = rf.PreisAt((aFrom + zardt)/2);
					fest1 = FestPreis;
				}

				return ((zardt - aFrom) * rf1 + (bTo - zardt) * fest1) / (bTo - aFrom);
			}

			double sum = (aFrom + bTo) / 2;   // mitten im Intervall

			if (FestPreis > rf.RFPreis0)
				return FestPreis;
			else
				return rf.PreisAt(sum);
		}


		/// <summary>
		/// Used by Compute for the part of the year before the cluster's anniversary.
		/// </summary>
		internal static double IntervalPreisAIs0(double FestPreis,  double bTo, RFPreis rf)
		{
			// wie oben, nur dass aFrom = 0 fest ist. FestPreis wird immer angesetzt.
			if (rf.RFPreisanstieg == 0)
			{
				return Math.Max(FestPreis, rf.RFPreis0);
			}

			double zardt = (FestPreis - rf.RFPreis0) / rf.RFPreisanstieg; // der Zeitpunkt wo sie gleich sind

			if (zardt > 0 && zardt < bTo )
			{
				if (rf.RFPreisanstieg > 0)
				{
					return ((zardt) * FestPreis + (bTo - zardt) * rf.PreisAt((zardt + bTo) / 2)) / (bTo);
				}
				else
				{
					return ((zardt)  * rf.PreisAt(zardt / 2) + (bTo - zardt) * FestPreis) / (bTo);
				}
			}

			double sum = (bTo) / 2;

			if (FestPreis > rf.RFPreis0)
				return FestPreis;
			else
				return rf.PreisAt(sum);
		}

		/// <summary>
		/// Unlike the others, without a crossing it compares FestPreis with the price at the
		/// interval midpoint.
		/// </summary>
		internal static double IntervalPreisBis1(double FestPreis, double aFrom, RFPreis rf)
		{
			// wie oben, nur dass bTo = 1 fest ist.  FestPreis wird immer angesetzt
			if (rf.RFPreisanstieg == 0)
			{
				return Math.Max(FestPreis, rf.RFPreis0);
			}

			double zardt = (FestPreis - rf.RFPreis0) / rf.RFPreisanstieg; // der Zeitpunkt wo sie gleich sind

			if (zardt > aFrom && zardt < 1)
			{
				if (rf.RFPreisanstieg > 0)
				{
					return ((zardt - aFrom) * FestPreis + (1 - zardt) * rf.PreisAt((zardt + 1) / 2)) / (1 - aFrom);
				}
				else
				{
					return ((zardt - aFrom) * rf.PreisAt((aFrom + zardt) / 2) + (1 - zardt) * FestPreis) / (1 - aFrom);
				}
			}
			double sum = (aFrom + 1) / 2;   // mitten im Intervall

			if (FestPreis > rf.PreisAt(sum))
				return FestPreis;
			else
				return rf.PreisAt(sum);
		}

		/// <summary>
		/// Full-year case [0,1), used for clusters whose share is exactly 1.
		/// </summary>
		internal static double IntervalPreisSynchron(double FestPreis, RFPreis rf)
		{
			// vereinfachte Version für den Fall 0/1: wir klemmen mit Festpreis ab!
			if (rf.RFPreisanstieg == 0)
			{
				return Math.Max(FestPreis, rf.RFPreis0);
			}
			double zardt = (FestPreis - rf.RFPreis0) / rf.RFPreisanstieg; // der Zeitpunkt wo sie gleich sind

			if ( zardt > 0 && zardt < 1 )
			{
				// wir haben einen Schnittpunkt im Intervall
				if (rf.RFPreisanstieg > 0)
				{
					// RF steigend, Festpreis vor Schnittpunkt, RFPreis dannach
					return (zardt) * FestPreis + (1 - zardt) * rf.PreisAt((zardt + 1) / 2);
				}
				else
				{
					// RF fallend, Festpreis hinter Schnittpunkt, RFPreis davor
					return (zardt) * rf.PreisAt((zardt) / 2) + (1 - zardt) * FestPreis;
				}
			}

			if (FestPreis > rf.RFPreis0)
				return FestPreis;		// kein Schnittpunkt im Intervall, also FestPreis ist größer
			else
				return rf.PreisAt(0.5);	// kein Schnittpunkt im Intervall, also RF hat den größeren Wert!
		}

		/// <summary>
		/// rp.Period must be at least 1 because period-1 samples are read. The price line runs from
		/// the previous period's price to the current one. For a share below 1 the year splits at
		/// 1-share: share 0.75 splits at 0.25. The first quarter uses the previous year's minimum
		/// price and capacity, the rest the current ones. The sum is scaled by the wind sample.
		/// </summary>
		public double Compute(Evdavik.Destiny.RandomParameter rp)
		{
			var capclust = ((SchadensverteilungCluster.ClusterBuffer)rp.RandomSample.RandomSample[m_CapacityIndex]); // aktuell
			var capclust_1 = ((SchadensverteilungCluster.ClusterBuffer)rp.PeriodicPolls[rp.Period - 1].RandomSample[m_CapacityIndex]); // aktuell -1 oder jahr0

			m_preis.Update(
				rp.PeriodicPolls[rp.Period - 1][m_PreisIndex],
				rp.RandomSample[m_PreisIndex]);

			double sum = 0.0;
			for (int i = 0; i < m_ClusterShare.Length; i++)
			{
				// Exact equality holds when SpotInTime is a whole number, as ClusterShare then
				// returns exactly 1.
				if (m_ClusterShare[i] == 1)
				{
					sum += m_ClusterShare[i] *
							capclust.PerCluster[i] *
							IntervalPreisSynchron(
								m_MindestPreis[i],
								m_preis);
				}
				else
				{
					var p_nachher = IntervalPreisBis1(
									m_MindestPreis[i],
									1 - m_ClusterShare[i],
									m_preis);
					var p_vorher = IntervalPreisAIs0(
									m_MindestPreisVorjahr[i],
									1 - m_ClusterShare[i],
									m_preis);

					var p_vorher2 = (1 - m_ClusterShare[i]) * capclust_1.PerCluster[i] * p_vorher;
					var p_nachher2 = m_ClusterShare[i] * capclust.PerCluster[i] * p_nachher;

					sum += p_vorher2 + p_nachher2;
				}
			}

			return sum * rp.RandomSample[m_WindIndex];
		}
	}
}
