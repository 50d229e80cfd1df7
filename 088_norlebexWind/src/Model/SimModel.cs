using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Destiny;

// Evdavik.Sim.Forms.PercentFormatter is built in the framework (074_EvdavikSim/src/Forms/PercentFormatter.cs).
namespace norlebex.Wind
{
	/// <summary>An entered value set (cost or efficiency) that refers to a definition by id.</summary>
	public interface IFittable
	{
		string id { get; }
	}

	/// <summary>A definition of the park's structure (cost or efficiency position).</summary>
	public interface IFittingDef
	{
		string id { get; }
		Scope scope { get; }
	}

	public partial class KostenDef : IFittingDef { }
	public partial class WirkungsgradDef : IFittingDef { }
	public partial class Kosten : IFittable
	{
		/// <summary>validfrom and validto as the cost page (KostenControl) shows them: operating years counted from 1.</summary>
		[XmlIgnore] public int validfrom1 { get => validfrom + 1; set => validfrom = value - 1; }
		[XmlIgnore] public int validto1 { get => validto + 1; set => validto = value - 1; }
	}

	/// <summary>Efficiency entered for a definition: triangular (min, plan, max) in the years validfrom..validto of a cluster.</summary>
	public class Wirkungsgrad : IFittable
	{
		[XmlAttribute] public string id { get; set; }
		[XmlAttribute] public double min { get; set; } = 1;
		[XmlAttribute] public double plan { get; set; } = 1;
		[XmlAttribute] public double max { get; set; } = 1;
		[XmlAttribute] public int validfrom { get; set; }
		[XmlAttribute] public int validto { get; set; }
		/// <summary>validfrom and validto as the item's page shows them: operating years counted from 1 (as Kosten's).</summary>
		[XmlIgnore] public int validfrom1 { get => validfrom + 1; set => validfrom = value - 1; }
		[XmlIgnore] public int validto1 { get => validto + 1; set => validto = value - 1; }
	}

	public partial class FittingStructure<T> where T : IFittingDef
	{
		/// <summary>The entered values whose definition has the given scope.</summary>
		public IEnumerable<IFittable> FilterByScope<V>(Scope scope, IEnumerable<V> values) where V : IFittable
			=> FilterByScope(positionen, scope, values);

		public static IEnumerable<IFittable> FilterByScope<V>(IEnumerable<T> defs, Scope scope, IEnumerable<V> values) where V : IFittable
		{
			var ids = new HashSet<string>(defs.Where(d => d.scope == scope).Select(d => d.id));
			return (values ?? Enumerable.Empty<V>()).Where(v => ids.Contains(v.id)).Cast<IFittable>();
		}
	}

	public partial class WindItem
	{
		[System.ComponentModel.Browsable(false)] public List<Wirkungsgrad> __Efficiencies { get; set; } = new List<Wirkungsgrad>();
	}

	public partial class Windpark
	{
		[System.ComponentModel.Browsable(false)] public List<Wirkungsgrad> __Efficiencies { get; set; } = new List<Wirkungsgrad>();

		/// <summary>The cost positions drawn together: same price risk factor and payment method.</summary>
		public class GroupCost
		{
			public string RF;
			public PaymentMethod Payment;
			public List<KostenDef> list;
		}

		public IEnumerable<GroupCost> GroupedKosten()
			=> kostenstruktur.positionen.GroupBy(k => new { RF = k.RF ?? string.Empty, k.Payment })
				.Select(g => new GroupCost { RF = g.Key.RF, Payment = g.Key.Payment, list = g.ToList() });

		/// <summary>The cost groups per price risk factor (key: RF id, empty = no price factor).</summary>
		public IEnumerable<IGrouping<string, GroupCost>> GroupedKosten2()
			=> GroupedKosten().GroupBy(g => g.RF);
	}

	/// <summary>Names of the destiny dispensers of the cost groups.</summary>
	internal static class MyClass
	{
		public static string CostName(Windpark.GroupCost g) => "Kosten_" + g.RF + "_" + g.Payment;
	}

	/// <summary>Random quantities of a cluster in one of its operating years.</summary>
	public static class Fabric
	{
		/// <summary>Capacity: installed power times the product of the efficiencies valid in that year (each triangular).</summary>
		public static IDistribution KumulierterWirkungsgradRandom(Wirkungsgrad[] eff, int yearAtCluster, double leistung)
		{
			var valid = eff.Where(e => e != null && e.validfrom <= yearAtCluster && yearAtCluster <= e.validto)
				.Select(e => TriangularDistribution.Create(e.min, e.plan, e.max, 0)).ToArray();
			return new ProduktDistribution(valid, leistung);
		}

		/// <summary>Costs of a cluster: the cost values valid in that year, for its number of devices.</summary>
		public static SCKosten KumulierteKostenRandom(Kosten[] kosten, int yearAtCluster, int devices)
			=> new SCKosten(kosten.Where(k => k != null && k.validfrom <= yearAtCluster && yearAtCluster <= k.validto).ToArray(), devices);

		class ProduktDistribution : IDistribution
		{
			readonly IDistribution[] m_f; readonly double m_start;
			public ProduktDistribution(IDistribution[] f, double start) { m_f = f; m_start = start; }
			public Generator Generator { get; set; }
			public double Draw() { double p = m_start; foreach (var f in m_f) p *= f.Draw(); return p; }
			public double Draw(double niveau) { double p = m_start; foreach (var f in m_f) p *= f.Draw(niveau); return p; }
			public double DrawLocked() { double p = m_start; foreach (var f in m_f) p *= f.DrawLocked(); return p; }
		}
	}

	/// <summary>The simulation inputs of one scenario year.</summary>
	public class SimSzenarioYear
	{
		public readonly double AfaShare;
		public readonly double[] InvShare;
		public readonly AllCostsPerSzenario Kosten;
		public readonly TurnoverDailyPerSzenario Umsatz;

		public SimSzenarioYear(double afaShare, double[] invShare, AllCostsPerSzenario kosten, TurnoverDailyPerSzenario umsatz)
		{
			AfaShare = afaShare; InvShare = invShare; Kosten = kosten; Umsatz = umsatz;
		}
	}

	/// <summary>The simulation inputs of all scenarios of a park (index = scenario number drawn under "Szenario").</summary>
	public class SimSzenarioHolder
	{
		public readonly Windpark Park;
		/// <summary>Built by Register, before the effects create their actions.</summary>
		public SimSzenario[] szenarien { get; private set; }

		public SimSzenarioHolder(Windpark park)
		{
			Park = park;
		}

		/// <summary>
		/// Registers the park's cost groups and capacity with the run's destiny and builds the scenarios; needs the scenario
		/// index and the risk factors' Wind_X, Strompreis_X and price factors (the run's destiny step, 088 WindparkEffect).
		/// </summary>
		public void Register(Int<Dispenser> szenarioIndex, DestinyComposer composer)
		{
			SimSzenario.RegisterKosten(szenarioIndex, Park, composer);
			szenarien = Park.Szenarien.Select(sz => new SimSzenario(Park, sz, Park.MaxYears, szenarioIndex, composer)).ToArray();
		}
	}
}
