using System;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using teldarel.data;

namespace norlebex.Massnahmen
{
	/// <summary>
	/// A measure: change quotas (factors, 1 = unchanged) of plan positions, a change of equity and
	/// remaining introduction costs; it applies in the mixes whose flags are set.
	/// </summary>
	public class Massnahme : IMixable, IMixMember
	{
		public string _bezeichnung = string.Empty;
		public bool active = true;
		public double umsatzquote = 1, materialkostenquote = 1, personalkostenquote = 1, sonstigekostenquote = 1,
			sachanlagenquote = 1, vorratsvermoegenquote = 1, forderungenlulquote = 1, verbindlichkeitenlulquote = 1;
		public double eigenkapitalaenderung;
		public double Restkosten;

		[XmlIgnore]
		public string bezeichnung { get => _bezeichnung; set => _bezeichnung = value ?? string.Empty; }

		[XmlElement("Mix")]
		public int __Mix { get => (int)Mixe; set => Mixe = (Mix)value; }

		[XmlIgnore]
		public Mix Mixe { get; set; } = Mix.Mix31;

		public bool IsInMix(Mix mix) => (Mixe & mix) != 0;

		/// <summary>Name of the measure as a member of the instrument bundles (084 InstrumentBuendelManager).</summary>
		[XmlIgnore]
		public string MixMemberName => bezeichnung;

		/// <summary>The measure's quotas and amounts as a property provider (fields by name; 084 Massnahmensumme).</summary>
		public PropertyProvider ToParameterObject()
		{
			// CreateAdapter wants a PropertyProvider type; the measure's number fields and properties are copied instead
			var t = GetType();
			var values = t.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance).Where(f => f.FieldType == typeof(double)).Select(f => (f.Name, (double)f.GetValue(this)))
				.Concat(t.GetProperties(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance).Where(x => x.PropertyType == typeof(double) && x.CanRead && x.GetIndexParameters().Length == 0).Select(x => (x.Name, (double)x.GetValue(this, null))))
				.ToList();
			var template = new PropertyTemplate((Type)null, values.Select(v => PropertyDataTemplate.Create(v.Item1, typeof(double))));
			template.Initialize();
			var p = new PropertyProvider { Template = template };
			foreach (var v in values) p[v.Item1] = v.Item2;
			return p;
		}

		/// <summary>True when the measure changes nothing.</summary>
		[XmlIgnore]
		public bool IsEmpty => Quoten.All(q => q == 1.0) && eigenkapitalaenderung == 0.0 && Restkosten == 0.0;

		private double[] Quoten => new[] { umsatzquote, materialkostenquote, personalkostenquote, sonstigekostenquote, sachanlagenquote, vorratsvermoegenquote, forderungenlulquote, verbindlichkeitenlulquote };

		/// <summary>Combines another measure into this one: quotas multiply, amounts add.</summary>
		public void Add(Massnahme m)
		{
			umsatzquote *= m.umsatzquote; materialkostenquote *= m.materialkostenquote;
			personalkostenquote *= m.personalkostenquote; sonstigekostenquote *= m.sonstigekostenquote;
			sachanlagenquote *= m.sachanlagenquote; vorratsvermoegenquote *= m.vorratsvermoegenquote;
			forderungenlulquote *= m.forderungenlulquote; verbindlichkeitenlulquote *= m.verbindlichkeitenlulquote;
			eigenkapitalaenderung += m.eigenkapitalaenderung;
			Restkosten += m.Restkosten;
		}
	}

	/// <summary>The measures of a document: a standard measure and the single measures.</summary>
	public class Massnahmeinventar
	{
		public Massnahme Standard { get; set; } = new Massnahme() { bezeichnung = "Standard" };
		public Massnahme[] Massnahmen { get; set; } = new Massnahme[0];

		/// <summary>
		/// The sum of the standard and all active measures that belong to the mix, as one measure
		/// of that mix. The year is the plan year the sum is asked for; the measures hold no
		/// yearly values, so it is the same for every year.
		/// </summary>
		public Massnahme QuotenSumme(int year, Mix mix)
		{
			var sum = new Massnahme() { bezeichnung = "Summe", Mixe = mix };
			foreach (var m in new[] { Standard }.Concat(Massnahmen))
				if (m != null && m.active && m.IsInMix(mix)) sum.Add(m);
			return sum;
		}
	}

	/// <summary>Base of the period modifications built from the measures inventory.</summary>
	public abstract class MassnahmenModification : IPeriodModification
	{
		protected readonly Massnahmeinventar m_inventar;
		protected MassnahmenModification(Massnahmeinventar mi) { m_inventar = mi; }
		public abstract void Apply(PropertyProvider year, ModificationContext context);
		public abstract bool IsEmpty();
	}

	/// <summary>Document member keys of the measures module.</summary>
	public static class MN
	{
		public static readonly DocMbr<Massnahmeinventar> MASSNAHMEN = "NORLEBEX.MASSNAHMEN";
		public static readonly DocMbr<PropertyProvider> MASSNAHMENSUMME = "NORLEBEX.MASSNAHMENSUMME";
		public static readonly DocMbr<IPeriodModification> MASSNAHMENMODIFIKATION = "NORLEBEX.MASSNAHMENMODIFIKATION";
		public static readonly DocMbr<IPeriodModification> MASSNAHMENRESTKOSTEN = "NORLEBEX.MASSNAHMENRESTKOSTEN";
		public static readonly DocMbr<IPeriodModification> MASSNAHMENNORMALIZER = "NORLEBEX.MASSNAHMENNORMALIZER";
		public static readonly DocMbr<IPeriodModification> MASSNAHMENZINSSATZ = "NORLEBEX.MASSNAHMENZINSSATZ";
		/// <summary>name of the list of all measure modifications</summary>
		public const string AlleMassnahmen = "AlleMassnahmen";
	}

	/// <summary>Keys of the modification context.</summary>
	public static class ML
	{
		public static readonly Key<ModificationContext, Mix> Mix = new Key<ModificationContext, Mix>("Mix");
	}
}
