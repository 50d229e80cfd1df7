using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

// Namespaces named by the part's using lines that nothing in the repository declares.
namespace Evdavik.Controls.Forms { internal static class NamespaceMarker { } }
namespace Evdavik.Controls.Components { internal static class NamespaceMarker { } }
namespace Evdavik.Utility { internal static class NamespaceMarker { } }
namespace Evdavik.Table { internal static class NamespaceMarker { } }
namespace Evdavik.Framework.Swarm { internal static class NamespaceMarker { } }
namespace Evdavik.Persistence { internal static class NamespaceMarker { } }
namespace Evdavik.Parameter { internal static class NamespaceMarker { } }
namespace Evdavik.Alg { internal static class NamespaceMarker { } }
namespace Evdavik.Destiny.xml { internal static class NamespaceMarker { } }
namespace Evdavik.Destiny.options { internal static class NamespaceMarker { } }
namespace Evdavik.Destiny.controls
{
	/// <summary>Pair shown in a combo box: ID as value, label as text (049 KostenDefPage RF column).</summary>
	public class b<T1, T2>
	{
		public b(T1 id, T2 label) { ID = id; this.label = label; }
		public T1 ID { get; set; }
		public T2 label { get; set; }
	}
}

namespace norlebex.Wind
{
	/// <summary>Where a cost or efficiency item applies: to the whole park, a scenario or each cluster.</summary>
	public enum Scope { undefined, park, szenario, cluster }

	/// <summary>How a cost item is paid (049/088 Zahlungsweise column).</summary>
	public enum PaymentMethod { permanent, yearlybefore, yearlyafter_oldprice, yearlyafter_newprice }

	/// <summary>Definition of a cost position of the park's cost structure.</summary>
	public partial class KostenDef : ICloneable
	{
		/// <summary>Joins the position with its cost values; a position added on the options page gets a new one.</summary>
		[XmlAttribute] public string id { get; set; } = System.Guid.NewGuid().ToString("N");
		[XmlAttribute] public string label { get; set; }
		/// <summary>Id of the risk factor driving the price of this cost; empty for none.</summary>
		[XmlAttribute] public string RF { get; set; }
		[XmlAttribute] public Scope scope { get; set; }
		[XmlAttribute] public int DefaultValidFrom { get; set; }
		[XmlAttribute] public int DefaultValidTo { get; set; }
		[XmlAttribute] public PaymentMethod Payment { get; set; }
		public object Clone() => MemberwiseClone();
	}

	/// <summary>Definition of an efficiency position (e.g. the start-up performance).</summary>
	public partial class WirkungsgradDef : ICloneable
	{
		/// <summary>Joins the position with its efficiency values; a position added on the options page gets a new one.</summary>
		[XmlAttribute] public string id { get; set; } = System.Guid.NewGuid().ToString("N");
		[XmlAttribute] public string label { get; set; }
		[XmlIgnore] public string Label { get => label; set => label = value; }
		[XmlAttribute] public Scope scope { get; set; }
		[XmlAttribute] public int DefaultValidFrom { get; set; }
		[XmlAttribute] public int DefaultValidTo { get; set; }
		public object Clone() => MemberwiseClone();
	}

	/// <summary>The cost values entered for one KostenDef at a park, scenario or cluster.</summary>
	public partial class Kosten
	{
		[XmlAttribute] public string id { get; set; }
		[XmlAttribute] public double fix { get; set; }
		[XmlAttribute] public double fixmin { get; set; }
		[XmlAttribute] public double fixmax { get; set; }
		[XmlAttribute] public double variable { get; set; }
		[XmlAttribute] public double varmin { get; set; }
		[XmlAttribute] public double varmax { get; set; }
		/// <summary>Probability of the cost in a year.</summary>
		[XmlAttribute] public double wkt { get; set; } = 1;
		[XmlAttribute] public int validfrom { get; set; }
		[XmlAttribute] public int validto { get; set; }
	}

	/// <summary>An ordered list of definitions (costs or efficiencies) with a scope each.</summary>
	public partial class FittingStructure<T>
	{
		public BindingList<T> positionen { get; set; } = new BindingList<T>();
		public void Add(T item) => positionen.Add(item);
	}

	/// <summary>Base of scenarios and clusters: raises PropertyChanged with the property name.</summary>
	public abstract partial class WindItem : INotifyPropertyChanged
	{
		public event PropertyChangedEventHandler PropertyChanged;
		protected void Set<T>(ref T field, T value, string name)
		{
			if (Equals(field, value)) return;
			field = value;
			PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
		}
		/// <summary>Cost values entered for this item (scope szenario or cluster).</summary>
		[Browsable(false)] public List<Kosten> __Costs { get; set; } = new List<Kosten>();
	}

	/// <summary>A group of identical turbines commissioned at one date.</summary>
	public class Cluster : WindItem
	{
		string m_name; DateTime m_inbetrieb; int m_dauer, m_anzahl, m_foerder = 20;
		[Category("Cluster"), DisplayName("Name")]
		public string name { get => m_name; set => Set(ref m_name, value, "name"); }
		[Category("Cluster"), DisplayName("Inbetriebnahme")]
		public DateTime Inbetriebnahme { get => m_inbetrieb; set => Set(ref m_inbetrieb, value, "Inbetriebnahme"); }
		[Category("Cluster"), DisplayName("Betriebsdauer (Jahre)")]
		public int Betriebsdauer { get => m_dauer; set => Set(ref m_dauer, value, "Betriebsdauer"); }
		[Category("Cluster"), DisplayName("Anzahl Anlagen")]
		public int NumberOfDevices { get => m_anzahl; set => Set(ref m_anzahl, value, "NumberOfDevices"); }
		[Category("Cluster"), DisplayName("Förderdauer (Jahre)")]
		public int FoerderDauer { get => m_foerder; set => Set(ref m_foerder, value, "FoerderDauer"); }
		public override string ToString() => name;
	}

	/// <summary>One scenario of the park: its weight, investment spread and clusters.</summary>
	public class Szenario : WindItem
	{
		string m_name; double m_wkt;
		[Category("Szenario"), DisplayName("Name")]
		public string name { get => m_name; set => Set(ref m_name, value, "name"); }
		[Browsable(false)] public string label => name;
		[Category("Szenario"), DisplayName("Wahrscheinlichkeit")]
		public double wkt { get => m_wkt; set => Set(ref m_wkt, value, "wkt"); }
		/// <summary>Share of the total investment per quarter, quarter 0 = first quarter of the first plan year.</summary>
		[Browsable(false)] public double[] InvSpread { get; set; }
		[Browsable(false)] public BindingList<Cluster> cluster { get; set; } = new BindingList<Cluster>();

		/// <summary>The clusters that produce something: devices present and a device power above 0.</summary>
		public IEnumerable<Cluster> NonEmptyCluster(double powerOfDevices)
			=> cluster.Where(c => c.NumberOfDevices > 0 && powerOfDevices > 0);
		public override string ToString() => name;
	}

	/// <summary>The wind park document member ("NORLEBEX.Wind"; also the "NORLEBEX.Kosten" template).</summary>
	public partial class Windpark
	{
		// edited on the options pages "Kostenstruktur" and "Wirkungsgrade" and in the page's list of scenarios
		[Browsable(false)] public FittingStructure<KostenDef> kostenstruktur { get; set; } = new FittingStructure<KostenDef>();
		[Browsable(false)] public FittingStructure<WirkungsgradDef> wirkungsgradstruktur { get; set; } = new FittingStructure<WirkungsgradDef>();
		[Browsable(false)] public BindingList<Szenario> Szenarien { get; set; } = new BindingList<Szenario>();

		[Category("Park"), DisplayName("Leistung je Anlage (MW)")] public double PowerOfDevices { get; set; } = 1;
		[Category("Park"), DisplayName("Beginn der Planung")] public DateTime StartPoint { get; set; } = new DateTime(DateTime.Today.Year, 1, 1);
		[Category("Park"), DisplayName("Planungsjahre")] public int MaxYears { get; set; } = 30;
		[Category("Park"), DisplayName("Max. simulierte Cluster")] public int MaxSimCluster { get; set; } = 10;
		[Category("Park"), DisplayName("Abschreibungsdauer (Jahre)")] public int Abschreibungsdauer { get; set; } = 16;
		[Category("Park"), DisplayName("Geförderter Strompreis")] public double Foerderpreis { get; set; }
		/// <summary>Total investment, paid in the quarters of the scenarios' investment shares (the run's "Investitionssumme").</summary>
		[Category("Park"), DisplayName("Investitionssumme")] public double Investitionssumme { get; set; }
		[Category("Park"), DisplayName("Diskontierungszins")] public double Diskontfaktor { get; set; } = 0.05;
		/// <summary>Cost values entered at park level.</summary>
		[Browsable(false)] public List<Kosten> __Costs { get; set; } = new List<Kosten>();

		/// <summary>Time of a date in plan years from StartPoint (e.g. 2.25 = a quarter into the third year).</summary>
		public double SpotInTime(DateTime d)
			=> (d.Date - StartPoint.Date).TotalDays / 365.25;

		/// <summary>Plan year (0 = first) a date falls in.</summary>
		public int SpotInYear(DateTime d)
		{
			int y = d.Year - StartPoint.Year;
			return d.DayOfYear < StartPoint.DayOfYear ? y - 1 : y;
		}

		/// <summary>Guaranteed feed-in price of a cluster commissioned at the given date.</summary>
		public double GefoerderterStrompreis(DateTime inbetriebnahme) => Foerderpreis;
	}
}
