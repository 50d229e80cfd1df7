using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Evdavik.Attachments;

namespace teldarel.data
{
    /// <summary>An insurance contract; the *Sng values are amounts, the others texts.</summary>
    [Serializable]
    public class Versicherung : Evdavik.Aggr.IMixMember, Evdavik.Aggr.IMixable
    {
        Mix Evdavik.Aggr.IMixable.Mixe { get => (Mix)mix; set => mix = (int)value; }
        public int vid;
        /// <summary>Index of the insurance category.</summary>
        public int kategorie;
        // Properties, not fields: the policy's page binds them (LineVersicherung).
        public string police { get; set; }
        public string scheinnr { get; set; }
        public string gesellschaft { get; set; }
        public string besonderheiten { get; set; }
        /// <summary>Premium as entered (text); praemieSng is the amount.</summary>
        public string praemie;
        public double praemieSng { get; set; }
        public double DeckungssummeSng { get; set; }
        public double SelbstbehaltSng { get; set; }
        public double HoechstentschaedigungSng { get; set; }
        public DateTime beginn { get; set; }
        public DateTime ende { get; set; }
        public AttList att = new AttList();
        /// <summary>Bit i set: the insurance belongs to insurance mix (alternative) i.</summary>
        public int mix = -1;
        public VersicherungIst Ist = VersicherungIst.leer;
        public VersicherungSoll Soll = VersicherungSoll.leer;

        public bool IsIndexInMix(int index) => index >= 0 && index < 32 && (mix & (1 << index)) != 0;
        public bool IsInMix(Mix m) => (mix & (int)m) != 0;
        /// <summary>Name of the insurance within a mix: policy, else company, else its id.</summary>
        public string MixMemberName => !string.IsNullOrEmpty(police) ? police : !string.IsNullOrEmpty(gesellschaft) ? gesellschaft : "V" + vid;
        public override string ToString() => MixMemberName;
    }

    /// <summary>The document's insurances, the insurance-mix style and the positions premiums go to.</summary>
    [Serializable, System.Xml.Serialization.XmlRoot("Versicherungen")]
    public class Versicherungen : IEnumerable<Versicherung>
    {
        public Versicherung[] items = new Versicherung[0];
        public VWBStyle VWB = VWBStyle.None;
        public string[] Zielpositionen;

        public int length => items.Length;

        /// <summary>Adds the attachment lists of all insurances.</summary>
        public void GetAllAttachments(Evdavik.Attachments.LinkCollection links)
        {
            foreach (var v in items) links.Add(v.att);
        }

        /// <summary>Adds the insurance, giving it a new vid when 0 or taken.</summary>
        public void Add(Versicherung v)
        {
            if (v.vid <= 0 || items.Any(x => x.vid == v.vid)) v.vid = items.Length == 0 ? 1 : items.Max(x => x.vid) + 1;
            items = items.Concat(new[] { v }).ToArray();
        }

        public void Remove(Versicherung v) => items = items.Where(x => x != v).ToArray();
        public void Clear() => items = new Versicherung[0];
        public Versicherung ByID(int vid) => items.FirstOrDefault(x => x.vid == vid);

        /// <summary>The insurances of one category.</summary>
        public List<Versicherung> kategorie(int index) => items.Where(x => x.kategorie == index).ToList();

        public IEnumerator<Versicherung> GetEnumerator() => ((IEnumerable<Versicherung>)items).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>An insurance category (line of business) with its known policy types.</summary>
    [Serializable]
    public class Versicherungskategorie
    {
        public int index;
        public string name = "";
        public string[] policen = new string[0];
        public override string ToString() => name;
    }

    /// <summary>The insurance categories of the catalogue.</summary>
    [Serializable, System.Xml.Serialization.XmlRoot("Versicherungskategorien")]
    public class versicherungskategorien
    {
        public Versicherungskategorie[] items = new Versicherungskategorie[0];
        /// <summary>The category with this index, or an empty one.</summary>
        public Versicherungskategorie Kategorie(int index) => items.FirstOrDefault(k => k.index == index) ?? new Versicherungskategorie { index = index };
    }

    /// <summary>
    /// Parameters of the risk part of the overall rating: the probability of default (PoD) per
    /// relevance class and the weights of the rating formulas.
    /// </summary>
    public interface IRisikoOptions
    {
        double p1 { get; }
        double p2 { get; }
        double podmax { get; }
        double ekqmean { get; }
        double epsilon { get; }
        double rpotenz { get; }
        double rfaktor { get; }
        double PoDRelevanz3 { get; }
        double PoDRelevanz4 { get; }
        double PoDRelevanz5 { get; }
        double Beta { get; }
        double BadInfluence { get; }
        double BadInfluenceWeight { get; }
        double hswniveau { get; }
        bool rtf { get; }
        bool HSWSchaetzung { get; }
        bool methode2003 { get; }
        bool ShowPoD { get; }
        bool RFPOD { get; }
        bool MaßnahmeIstZustandTextZeigen { get; }
        /// <summary>Show the risk positions (effects) in the risk folder.</summary>
        bool VR { get; }
        string scalename { get; }
        /// <summary>PoD contributed by a risk of this relevance class (classes below 3 add none).</summary>
        double PodRelevanz(relevanz r);
    }

    [Serializable]
    public class RisikoOptions : IRisikoOptions
    {
        /// <summary>The options in use; Setup creates them.</summary>
        public static RisikoOptions Current { get; private set; } = new RisikoOptions();

        [Category("Gesamtrating"), DisplayName("Potenz Höchstschadenadjustierung")] public double p1 { get; set; } = 1.0;
        [Category("Gesamtrating"), DisplayName("Potenz Relevanzadjustierung")] public double p2 { get; set; } = 1.0;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD max eines Risikos")] public double podmax { get; set; } = 0.2;
        [Category("Gesamtrating"), DisplayName("Mittlere Eigenkapitalquote")] public double ekqmean { get; set; } = 0.3;
        [Category("Gesamtrating"), DisplayName("Epsilon für Risikobewertung")] public double epsilon { get; set; } = 0.01;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD-Berechnung: Potenz")]
        public double rpotenz { get; set; } = 3.693;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD-Berechnung: Faktor")]
        public double rfaktor { get; set; } = 0.0004258;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD für Relevanz 3")] public double PoDRelevanz3 { get; set; } = 0.001;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD für Relevanz 4")] public double PoDRelevanz4 { get; set; } = 0.01;
        [Category("Ausfallwahrscheinlichkeit (PD)"), DisplayName("PD für Relevanz 5")] public double PoDRelevanz5 { get; set; } = 0.05;
        [Category("Gesamtrating"), DisplayName("Gewicht des Simulationsergebnisses")] public double Beta { get; set; } = 1.0;
        [Category("Gesamtrating"), DisplayName("Grenze für schlechte Teilratings (1-5, 5 = aus)")] public double BadInfluence { get; set; }
        [Category("Gesamtrating"), DisplayName("Höhergewichtung Überhang (0 = aus)")] public double BadInfluenceWeight { get; set; }
        [Category("Höchstschaden"), DisplayName("Höchstschaden-Niveau")] public double hswniveau { get; set; } = 0.95;
        [Category("Gesamtrating"), DisplayName("Schäden an der Bilanzsumme messen")] public bool rtf { get; set; }
        [Category("Höchstschaden"), DisplayName("Höchstschaden schätzen")] public bool HSWSchaetzung { get; set; } = true;
        [Category("Gesamtrating"), DisplayName("Rating nach Methode 2003")] public bool methode2003 { get; set; }
        [Category("Anzeige"), DisplayName("PD beim Rating anzeigen")] public bool ShowPoD { get; set; }
        [Category("Anzeige"), DisplayName("PD bei den wichtigen Ratingfaktoren")] public bool RFPOD { get; set; }
        [Category("Anzeige"), DisplayName("Leeren Ist-/Soll-Zustand benennen")] public bool MaßnahmeIstZustandTextZeigen { get; set; }
        [Category("Anzeige"), DisplayName("Risikopositionen in der Risikomappe")] public bool VR { get; set; }
        /// <summary>Show the correlation matrix on the planning-uncertainty page.</summary>
        [Category("Anzeige"), DisplayName("Korrelationen bei Planungsunsicherheiten")] public bool ShowKorrelation { get; set; } = true;
        [Category("Gesamtrating"), DisplayName("Ratingskala")] public string scalename { get; set; } = "";

        public double PodRelevanz(relevanz r)
        {
            switch (r.Value)
            {
                case 3: return PoDRelevanz3;
                case 4: return PoDRelevanz4;
                case 5: return PoDRelevanz5;
                default: return 0.0;
            }
        }

        /// <summary>Called once at program start: creates the options used by the rating.</summary>
        public static void Setup(Evdavik.Central central)
        {
            Current = new RisikoOptions();
        }
    }
}
