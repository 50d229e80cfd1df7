using System;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;

namespace teldarel.data
{
    /// <summary>
    /// The risk catalogue of the program catalogue: categories with their fields and catalogue
    /// risks, and the relevance bases with their default class limits and labels.
    /// </summary>
    [Serializable, XmlRoot("Risikokategorien")]
    public class Risikokategorien
    {
        public static readonly Key<Cat, Risikokategorien> katalogkey = new Key<Cat, Risikokategorien>("Risikokategorien");
        /// <summary>Used when the catalogue has none.</summary>
        public static Risikokategorien Instance { get; set; } = new Risikokategorien();

        public Risikokategorie[] katalog = new Risikokategorie[0];
        public RisikoRelevanzKatalog[] relevanz = new RisikoRelevanzKatalog[0];
        /// <summary>Divisions grouping the categories (for the risk-field report).</summary>
        public RisikoSparte[] RisikoSparte = new RisikoSparte[0];
        /// <summary>Default weights of the credit line calculator (051).</summary>
        public KreditrahmenKatalog KreditrahmenKatalog = new KreditrahmenKatalog();

        /// <summary>The category with this sign (ignoring case), or null.</summary>
        public Risikokategorie RKategorie(string sign) => katalog?.FirstOrDefault(k => string.Equals(k.sign, sign, StringComparison.OrdinalIgnoreCase));

        /// <summary>Display name of a category; the sign itself when the catalogue lacks it.</summary>
        public string d_Kategorie(string sign) => RKategorie(sign)?.bezeichnung ?? sign ?? "";

        /// <summary>Display name of a field id in any category; the id itself when unknown.</summary>
        public string Feld(string feldid) => katalog?.SelectMany(k => k.risikofelder ?? new Risikofeld[0]).FirstOrDefault(f => f.id == feldid)?.bezeichnung ?? feldid;

        /// <summary>The catalogue risk a risk was taken from (by its catalogue number), or null.</summary>
        public Katalogrisiko FromKatalog(Risiko r)
        {
            if (r == null || string.IsNullOrEmpty(r.catnr)) return null;
            return katalog?.SelectMany(k => k.risikofelder ?? new Risikofeld[0]).SelectMany(f => f.katalog ?? new Katalogrisiko[0])
                .FirstOrDefault(k => string.Equals(k.catnr, r.catnr, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The relevance catalogue entry for a base; the first one when none matches.</summary>
        public IRisikoRelevanzKatalog FindRelevanz(string basis) =>
            relevanz?.FirstOrDefault(r => string.Equals(r.basis, basis, StringComparison.OrdinalIgnoreCase)) ?? relevanz?.FirstOrDefault() ?? new RisikoRelevanzKatalog();
    }

    [Serializable]
    public class Risikokategorie
    {
        public string sign = "";
        public string bezeichnung = "";
        /// <summary>Key of the tree image of the category.</summary>
        public string image;
        public Risikofeld[] risikofelder = new Risikofeld[0];
        [field: NonSerialized] public event Action Activate;
        /// <summary>Asks the views of this category to show it.</summary>
        public void OnActivate() => Activate?.Invoke();
        public override string ToString() => bezeichnung;
    }

    [Serializable]
    public class RisikoSparte
    {
        public string bezeichnung = "";
        public Risikokategorie[] risikokategorie = new Risikokategorie[0];
    }

    [Serializable]
    public class Risikofeld
    {
        public string id = "";
        public string bezeichnung = "";
        public Katalogrisiko[] katalog = new Katalogrisiko[0];
        public override string ToString() => bezeichnung;
    }

    /// <summary>A risk of the catalogue with the check question and suggested measures.</summary>
    [Serializable]
    public class Katalogrisiko
    {
        public string catnr = "";
        public string titel_ = "";
        public string frage = "";
        public KatalogMassnahme[] massnahmen = new KatalogMassnahme[0];
        public override string ToString() => titel_;
    }

    [Serializable]
    public class KatalogMassnahme
    {
        public bool praeventiv = true;
        public string bezeichnung_x = "";
        public string zielsetzung, wechselwirkungen;
    }

    /// <summary>Default class limits (fractions of the base value) and labels for one base.</summary>
    [Serializable]
    public class RisikoRelevanzKatalog : IRisikoRelevanzKatalog
    {
        public string basis { get; set; } = "";
        public float limit12 { get; set; } = 0.01f;
        public float limit23 { get; set; } = 0.05f;
        public float limit34 { get; set; } = 0.1f;
        public float limit45 { get; set; } = 0.2f;
        public float limit56 { get; set; } = float.PositiveInfinity;
        public string option1 { get; set; } = "gering";
        public string option2 { get; set; } = "mittel";
        public string option3 { get; set; } = "bedeutend";
        public string option4 { get; set; } = "schwerwiegend";
        public string option5 { get; set; } = "bestandsgefährdend";
        public double risikopraemie { get; set; }

        public string Option(relevanz r)
        {
            switch (r.Value)
            {
                case 1: return option1;
                case 2: return option2;
                case 3: return option3;
                case 4: return option4;
                case 5: return option5;
                default: return "";
            }
        }
    }
}
