using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Properties;
using norlebex.Risiken;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>
    /// Parts of a planning uncertainty that can be entered: the distribution kinds, the
    /// coincidence column, and whether the line belongs to a risk category.
    /// </summary>
    [Flags]
    public enum PUParts
    {
        None = 0,
        Normal = 1 << 0,
        Dreieck = 1 << 1,
        Prozess = 1 << 2,
        /// <summary>The process part by the name of its parameter (AR(1) coefficient A1).</summary>
        A1 = Prozess,
        Begrenzung = 1 << 3,
        Koinzidenz = 1 << 4,
        IsRisikoKategorie = 1 << 5,
    }

    /// <summary>The risk matrix legend of a document: one RisikoLegende per used risk, numbered from 1.</summary>
    public class Legende
    {
        public readonly IReadOnlyList<RisikoLegende> legende;

        public Legende(RDoc unt)
        {
            var ri = unt.doc.Get(RI.Risikoinventar);
            var kat = Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Central.Instance));
            var niveau = RisikoOptions.Current.hswniveau;
            var vs = unt.doc.Get(RI.Versicherungen);
            int nr = 0;
            legende = (ri?.Risiken ?? new teldarel.data.Risiko[0]).Where(r => !r.DoNotUse)
                .Select(r => new RisikoLegende(++nr, r, kat.RKategorie(r.cat), niveau) { versicherungen = vs }).ToList();
        }

        /// <summary>Result of a matrix expression (DynamicRiskExpression): the value at the quantile and the expected value.</summary>
        public class AOResult
        {
            public double wert;
            public double ew = double.NaN;
            public AOResult() { }
            public AOResult(double wert, double ew = double.NaN) { this.wert = wert; this.ew = ew; }
        }

        /// <summary>
        /// Planning uncertainty of a position as an AO result: expected value with the triangle's
        /// mean deviation; value at the 5% quantile of the normal part (95% when reverseNiveau).
        /// </summary>
        public static AOResult AOPlanungsunsicherheit(double position, double? normalSigma, Evdavik.Aggr.SaniAnpassung dreieck, bool reverseNiveau)
        {
            double ew = position * (1 + (dreieck == null ? 0 : (dreieck.minimum + dreieck.normal + dreieck.maximum) / 3));
            double dev = 1.6448536269514722 * System.Math.Abs(position) * (normalSigma ?? 0);
            return new AOResult(reverseNiveau ? ew + dev : ew - dev, ew);
        }
    }
}

namespace teldarel.data
{
    /// <summary>
    /// One point of the risk matrix and the expert report: a risk with its number, category,
    /// expected yearly loss (ew) and high-loss value (hsw, the largest loss quantile at the
    /// RisikoOptions.hswniveau over its scenarios).
    /// </summary>
    public class RisikoLegende
    {
        public int nr;
        public Risiko risk;
        public Risikokategorie kategorie;
        public double ew;
        public double hsw;
        /// <summary>The document's insurances (set by Legende); the insurance measures of the risk name them.</summary>
        public Versicherungen versicherungen;
        // Soll/Ist of one insurance measure of the risk (see CloneWithMassnahmen); NichtBeurteilt when none.
        public VersicherungSoll VersicherungSoll = VersicherungSoll.leer;
        public VersicherungIst VersicherungIst = VersicherungIst.leer;
        public VersicherungSollIstVergleich VersicherungSollIstVergleich = VersicherungSollIstVergleich.NichtBeurteilt;
        /// <summary>The rated relevance 1..5 of the risk.</summary>
        public int relevanz => risk?.Relevanz ?? 0;
        /// <summary>Footnote mark behind the relevance, e.g. "(*)" when it differs from the relevance scale; empty if none.</summary>
        public string hint = string.Empty;

        public RisikoLegende() { }

        /// <summary>
        /// One copy per insurance measure of the risk (Art = insurance, naming an existing insurance), carrying
        /// that insurance's Soll, Ist and their comparison; a risk without one gives a single
        /// NichtBeurteilt copy when ohneMassnahmen is set, else nothing.
        /// </summary>
        public IEnumerable<RisikoLegende> CloneWithMassnahmen(bool ohneMassnahmen)
        {
            var vs = (risk.praeventiv ?? new PraeventiveMassnahmen()).Where(m => m.Art == Massnahme.ArtVersicherung)
                .Select(m => versicherungen?.ByID(m.versicherung)).Where(v => v != null).ToList();
            if (vs.Count == 0 && ohneMassnahmen) yield return (RisikoLegende)MemberwiseClone();
            foreach (var v in vs)
            {
                var c = (RisikoLegende)MemberwiseClone();
                c.VersicherungSoll = v.Soll; c.VersicherungIst = v.Ist;
                c.VersicherungSollIstVergleich = RenderRisikoBericht.Vergleich(v.Soll, v.Ist);
                yield return c;
            }
        }

        public RisikoLegende(int nr, Risiko risk, Risikokategorie kategorie, double hswniveau)
        {
            this.nr = nr; this.risk = risk; this.kategorie = kategorie;
            foreach (var s in risk.schaeden ?? new List<Schaden>())
            {
                if (!s.HatSchaden) continue;
                ew += s.Wahrscheinlichkeit * s.erwartungswert;
                hsw = Math.Max(hsw, s.Quantil(hswniveau));
            }
        }
    }

    /// <summary>Variable shares of the plan positions (by name), as fractions.</summary>
    [Serializable]
    public class VarAnteile
    {
        [System.Xml.Serialization.XmlIgnore]
        public Dictionary<string, double> Werte = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Stored form of the shares (XmlSerializer cannot write the dictionary; the plan parameters could not be saved).</summary>
        [System.Xml.Serialization.XmlElement("Anteil")]
        public Anteil[] Anteile
        {
            get => Werte.Select(x => new Anteil { name = x.Key, wert = x.Value }).ToArray();
            set { Werte.Clear(); foreach (var a in value ?? new Anteil[0]) Werte[a.name] = a.wert; }
        }

        public class Anteil
        {
            [System.Xml.Serialization.XmlAttribute] public string name;
            [System.Xml.Serialization.XmlAttribute] public double wert;
        }

        /// <summary>The share of a position; 0 when none is set.</summary>
        public double this[StringID<VarAnteil> name]
        {
            get => name != null && Werte.TryGetValue(name.Name, out var v) ? v : 0.0;
            set { if (name != null) Werte[name.Name] = value; }
        }
    }
}

namespace Evdavik.Services
{
    /// <summary>Typed access to the risk module's document members and catalogue entry.</summary>
    public static class _RIServicesExtension
    {
        public static Risikoinventar Risikoinventar(this IReadonlyDoc doc) => doc.Get(RI.Risikoinventar);
        public static Versicherungen Versicherungen(this IReadonlyDoc doc) => doc.Get(RI.Versicherungen);
        public static RisikoRelevanz Risikorelevanz(this IReadonlyDoc doc) => doc.Get(RI.Risikorelevanz);

        /// <summary>
        /// The expected yearly loss of the document's extraordinary risks (in use, acting on the
        /// risk position) as a plan modification: it books that amount onto the risk position of
        /// a year. null when the document has no such risk.
        /// </summary>
        public static IPeriodModification AoRisikenErwartungswert(this IReadonlyDoc doc)
        {
            if (!doc.Member.ContainsKey(RI.Risikoinventar.ID)) return null;
            var risks = (doc.Get(RI.Risikoinventar)?.Risiken ?? new Risiko[0]).Where(r => !r.DoNotUse && r.HasAOWirkung).ToArray();
            if (risks.Length == 0) return null;
            return new AoRisikenModification(teldarel.data.Risikoinventar.Risikoposition, risks.Sum(ErwarteterJahresschaden));
        }

        /// <summary>Expected yearly loss of a risk: probability times mean loss, summed over its scenarios (the largest one for MaximumOnly).</summary>
        public static double ErwarteterJahresschaden(Risiko r)
        {
            var ew = r.schaeden.Where(s => s.HatSchaden).Select(s => s.Wahrscheinlichkeit * s.VerteilungsParameter.Erwartungswert()).DefaultIfEmpty(0.0);
            return r.Handling == Risiko.SzenarioHandling.MaximumOnly ? ew.Max() : ew.Sum();
        }

        private sealed class AoRisikenModification : IPeriodModification
        {
            readonly string m_position;
            readonly double m_ew;
            public AoRisikenModification(string position, double ew) { m_position = position; m_ew = ew; }
            public bool IsEmpty() => m_ew == 0;
            public void Apply(PropertyProvider year, ModificationContext context)
            {
                if (year.Template.HasTemplate(m_position)) year[m_position] = year[m_position] + m_ew;
            }
        }

        /// <summary>The risk catalogue of the program catalogue, or the built-in empty one.</summary>
        public static Risikokategorien RisikoKategorien(this IReadOnlyCatalog catalog)
        {
            Risikokategorien k = null;
            try { k = catalog?.Get(teldarel.data.Risikokategorien.katalogkey); } catch (Exception) { }
            return k ?? teldarel.data.Risikokategorien.Instance;
        }
    }
}
