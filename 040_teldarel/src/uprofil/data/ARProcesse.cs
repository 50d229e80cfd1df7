using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Properties;

namespace norlebex.Jitter
{
    /// <summary>The standard fluctuations of the plan (names of the JA configuration).</summary>
    public static class Schwankung
    {
        public static readonly StringID<Fluct> menge = StringID<Fluct>.Create("menge");
        public static readonly StringID<Fluct> preis = StringID<Fluct>.Create("preis");
        public static readonly StringID<Fluct> material = StringID<Fluct>.Create("material");
        public static readonly StringID<Fluct> personal = StringID<Fluct>.Create("personal");
        public static readonly StringID<Fluct> sonstiges = StringID<Fluct>.Create("sonstiges");
        public static readonly StringID<Fluct> zins = StringID<Fluct>.Create("zins");
        // receivables, inventories and payables (the old plan-adjustment lines of 076 map onto them)
        public static readonly StringID<Fluct> debitoren = StringID<Fluct>.Create("debitoren");
        public static readonly StringID<Fluct> vorraete = StringID<Fluct>.Create("vorraete");
        public static readonly StringID<Fluct> kreditoren = StringID<Fluct>.Create("kreditoren");
    }

    /// <summary>Parameters of the intertemporal (AR(1)) process of one fluctuation: A1 is the weight of the previous year's deviation.</summary>
    public class ARParameter
    {
        [XmlIgnore] public StringID<Fluct> name { get; set; }
        [XmlAttribute("name")] public string NameText { get { return name?.Name; } set { name = value == null ? null : StringID<Fluct>.Create(value); } }
        [XmlAttribute] public double A1 { get; set; }
    }

    /// <summary>The AR processes of the plan parameters, by fluctuation.</summary>
    public class ARProcesse
    {
        [XmlElement("Prozess")] public List<ARParameter> Items { get; set; } = new List<ARParameter>();

        public bool ContainsKey(StringID<Fluct> schwankung) => Items.Any(p => p.name == schwankung);

        public ARParameter this[StringID<Fluct> schwankung]
        {
            get => Items.FirstOrDefault(p => p.name == schwankung) ?? throw new KeyNotFoundException(schwankung?.Name);
            set { Items.RemoveAll(p => p.name == schwankung); Items.Add(value); }
        }
    }
}
