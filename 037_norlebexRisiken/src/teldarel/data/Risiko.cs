using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Evdavik.Attachments;
using norlebex.Risiken;

namespace teldarel.data
{
    /// <summary>
    /// One risk of the inventory: identification, relevance, assessment, loss scenarios
    /// (schaeden), measures, loss history and the positions it acts on.
    /// </summary>
    [Serializable]
    public class Risiko : INotifyPropertyChanged, ICloneable
    {
        public enum SzenarioHandling { Aktiv, MaximumOnly }

        private string m_titel = "";
        private relevanz m_relevanz = new relevanz(1);

        public string id;
        public string cat = "";
        public string catnr;
        // properties, as the identification page (RisikoGeneralNeu) binds them
        public string feld { get; set; }
        public string owner { get; set; }
        public DateTime erfassungsdatum { get; set; } = DateTime.Today;
        public DateTime last;
        public string Risikobeschreibung { get; set; }
        public string RisikoEinflussfaktoren { get; set; }
        public string RisikoIndividuelleBeschreibung { get; set; }
        public string RisikoWechselwirkungen { get; set; }
        public string bewertung, pruefung, messgroesse, dokumentation;
        /// <summary>Monitoring cycle in days as MonitoringCycle writes it (720, 360, 180, 90, 30, 7, 1; -1 as needed); 0 means none picked.</summary>
        public int zyklus;
        public bool DoNotUse;
        /// <summary>Dravonix import (055): process/risk ids, responsible department, occurrence probability, measure.</summary>
        public string DravonixProcessID, DravonixProcess, DravonixID, DravonixAbteilung;
        public double SimultanWkt;
        public DravonixMassnahme DravonixMassnahme;
        public bool Predefined;
        public SzenarioHandling Handling = SzenarioHandling.Aktiv;
        /// <summary>Acts on the extraordinary result (the risk position) rather than on WirkungAuf.</summary>
        public bool HasAOWirkung = true;
        public RisikoWirkung[] WirkungAuf = new RisikoWirkung[0];
        /// <summary>Set when the risk is driven by a planning uncertainty.</summary>
        public string Referer;
        public AttList attId = new AttList();
        /// <summary>Cuts the link to the risk catalogue (imported risks no longer count as catalogue risks).</summary>
        public void ClearKatalog() { catnr = null; Predefined = false; }
        public RangeSelection ValidRange;
        [System.Xml.Serialization.XmlIgnore] public List<Schaden> schaeden = NeueSchaeden();
        /// <summary>schaeden for XML: an array is replaced on reading, where a list would get the read scenarios appended to the three defaults.</summary>
        [System.Xml.Serialization.XmlArray("schaeden")]
        public Schaden[] SchaedenXml { get => schaeden?.ToArray(); set => schaeden = value?.ToList() ?? NeueSchaeden(); }
        public PraeventiveMassnahmen praeventiv = new PraeventiveMassnahmen();
        public ReaktiveMassnahmen reaktiv = new ReaktiveMassnahmen();
        public BindingList<RisikoHistorie> histories;
        public List<RisikoLink> Links;

        [field: NonSerialized] public event PropertyChangedEventHandler PropertyChanged;
        [field: NonSerialized] public event Action Rename;
        [field: NonSerialized] public event Action<int> Activate;

        /// <summary>Three loss scenarios (best case, typical, worst case).</summary>
        static List<Schaden> NeueSchaeden() => new List<Schaden> { new Schaden(), new Schaden(), new Schaden() };

        public string titel
        {
            get => m_titel;
            set { if (m_titel == value) return; m_titel = value ?? ""; Changed(nameof(titel)); Rename?.Invoke(); }
        }

        public relevanz Relevanz
        {
            get => m_relevanz;
            set { if (m_relevanz == value) return; m_relevanz = value; Changed(nameof(Relevanz)); }
        }

        public bool HasReferer => !string.IsNullOrEmpty(Referer);

        /// <summary>Display name: the title, or the id when it has none.</summary>
        public string bezeichnung() => string.IsNullOrEmpty(titel) ? id : titel;

        /// <summary>True when a scenario has a frequency and a loss.</summary>
        public bool HatSchaeden() => schaeden != null && schaeden.Any(s => s.HatSchaden);

        /// <summary>
        /// Index of the only loss scenario when it has a fixed amount (an exact binomial process:
        /// the loss occurs with probability haeufigkeit); -1 otherwise.
        /// </summary>
        public int PureBinomial()
        {
            var used = Enumerable.Range(0, schaeden?.Count ?? 0).Where(i => schaeden[i].HatSchaden).ToList();
            return used.Count == 1 && schaeden[used[0]].Damage.IsFix ? used[0] : -1;
        }

        public bool HatSchaedenText() => schaeden != null && schaeden.Any(s => !string.IsNullOrWhiteSpace(s.beschreibung));

        public void ResetSchaeden() { schaeden = NeueSchaeden(); Changed(nameof(schaeden)); }

        /// <summary>True when one of the preventive measures is the insurance with this id.</summary>
        public bool HasVersicherung(Versicherung v) => v != null && praeventiv.Any(m => m.Art == Massnahme.ArtVersicherung && m.versicherung == v.vid);

        public string HandhabungsText() => string.Join(", ", praeventiv.Select(m => m.bezeichnung).Concat(reaktiv.Select(m => m.bezeichnung)).Where(s => !string.IsNullOrEmpty(s)));

        /// <summary>The cycle as MonitoringCycle's button names it (string table "Risiko.Zyklus" and the days, -1 "Risiko.Zyklus0"); other values have no text.</summary>
        public string ZyklusText() => zyklus == -1 || new[] { 720, 360, 180, 90, 30, 7, 1 }.Contains(zyklus) ? Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["Risiko.Zyklus" + Math.Max(zyklus, 0)] : "";

        /// <summary>Asks the views of this risk to show the given page.</summary>
        public void OnActivate(int page) => Activate?.Invoke(page);

        public void OnPropertyChanged(string name) => Changed(name);
        protected void Changed(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

        /// <summary>A deep copy (scenarios, measures, history); events are not copied.</summary>
        public object Clone()
        {
            var c = (Risiko)MemberwiseClone();
            c.PropertyChanged = null; c.Rename = null; c.Activate = null;
            c.schaeden = schaeden?.Select(s => s.Clone()).ToList();
            c.praeventiv = praeventiv == null ? null : new PraeventiveMassnahmen();
            c.praeventiv?.AddRange(praeventiv.Select(m => (PraeventiveMassnahme)m.Clone()));
            c.reaktiv = reaktiv == null ? null : new ReaktiveMassnahmen();
            c.reaktiv?.AddRange(reaktiv.Select(m => (ReaktiveMassnahme)m.Clone()));
            c.WirkungAuf = (RisikoWirkung[])WirkungAuf?.Clone();
            c.attId = attId == null ? null : new AttList();
            c.attId?.AddRange(attId);
            c.histories = histories == null ? null : new BindingList<RisikoHistorie>(histories.Select(h => new RisikoHistorie { Datum = h.Datum, Comment = h.Comment }).ToList());
            c.Links = Links?.ToList();
            return c;
        }

        public override string ToString() => bezeichnung();
    }

    /// <summary>
    /// A loss scenario: haeufigkeit is the yearly probability (0.25 means once in four years),
    /// Damage the loss amount distribution.
    /// </summary>
    [Serializable]
    public class Schaden : INotifyPropertyChanged, IComparable<Schaden>
    {
        private string m_beschreibung;
        private double m_haeufigkeit;
        /// <summary>haeufigkeit is taken as given (Dravonix import), occurrence is governed by the risk's SimultanWkt.</summary>
        public bool hfgDirect;
        [field: NonSerialized] public event PropertyChangedEventHandler PropertyChanged;
        public Evdavik.Distribution.Cabinet Damage = new Evdavik.Distribution.Cabinet();

        public string beschreibung { get => m_beschreibung; set { m_beschreibung = value; Changed(nameof(beschreibung)); } }
        public double haeufigkeit { get => m_haeufigkeit; set { m_haeufigkeit = value; Changed(nameof(haeufigkeit)); } }
        /// <summary>Probability that an occurring loss is positive.</summary>
        public double WktPositive { get; set; } = 1.0;
        /// <summary>Yearly probability of the scenario, haeufigkeit limited to 0..1.</summary>
        public double Wahrscheinlichkeit => Math.Max(0.0, Math.Min(1.0, haeufigkeit));
        /// <summary>Mean loss amount: the fixed value, else the mean of the 1%, 3%, ..., 99% quantiles.</summary>
        public double erwartungswert
        {
            get
            {
                if (Evdavik.Distribution.CabinetExtension.IsNullOrEmpty(Damage)) return 0.0;
                if (Damage.IsFix) return Damage.FixedValue;
                var d = Damage.CreateDistribution();
                return Enumerable.Range(0, 50).Average(i => d.Draw((2 * i + 1) / 100.0));
            }
        }
        /// <summary>Loss amount at the given quantile (the fixed value for a fixed loss).</summary>
        public double Quantil(double niveau) => Evdavik.Distribution.CabinetExtension.IsNullOrEmpty(Damage) ? 0.0 : Damage.IsFix ? Damage.FixedValue : Damage.CreateDistribution().Draw(niveau);
        public bool HatSchaden => haeufigkeit > 0 && !Evdavik.Distribution.CabinetExtension.IsNullOrEmpty(Damage);
        public VerteilungsParameter VerteilungsParameter => new VerteilungsParameter(Damage);

        protected void Changed(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        public Schaden Clone() { var c = (Schaden)MemberwiseClone(); c.PropertyChanged = null; return c; }
        /// <summary>Scenarios order by their median loss, as Schaeden.SortSchaeden sorts them.</summary>
        public int CompareTo(Schaden other) => other == null ? 1 : Quantil(0.5).CompareTo(other.Quantil(0.5));
    }

    /// <summary>View of a scenario's loss distribution for reports.</summary>
    public class VerteilungsParameter
    {
        private readonly Evdavik.Distribution.Cabinet m_cabinet;
        public VerteilungsParameter(Evdavik.Distribution.Cabinet cabinet) { m_cabinet = cabinet; }
        public bool IsEmpty() => Evdavik.Distribution.CabinetExtension.IsNullOrEmpty(m_cabinet);
        /// <summary>Mean of the loss distribution (0 when empty), as Schaden.erwartungswert.</summary>
        public double Erwartungswert() { if (IsEmpty()) return 0.0; if (m_cabinet.IsFix) return m_cabinet.FixedValue; var d = m_cabinet.CreateDistribution(); return Enumerable.Range(0, 50).Average(i => d.Draw((2 * i + 1) / 100.0)); }
        public string Description(Evdavik.Formatting.INumberConvertible<double> currency) => m_cabinet?.PickedIllustration.Description(currency) ?? "";
    }

    /// <summary>A list of measures; count is the number of entries.</summary>
    [Serializable]
    public class Massnahmen<T> : List<T> where T : Massnahme
    {
        public int count => Count;
        public List<T> list => this;
    }

    [Serializable]
    public class PraeventiveMassnahmen : Massnahmen<PraeventiveMassnahme> { }

    [Serializable]
    public class ReaktiveMassnahmen : Massnahmen<ReaktiveMassnahme> { }

    /// <summary>A risk measure: what, why, cost, approval, execution and check of effectiveness.</summary>
    [Serializable]
    public abstract class Massnahme : INotifyPropertyChanged, ICloneable
    {
        public const int ArtVersicherung = 3;
        private string m_bezeichnung = "";
        [field: NonSerialized] public event PropertyChangedEventHandler PropertyChanged;

        public string bezeichnung { get => m_bezeichnung; set { if (m_bezeichnung == value) return; m_bezeichnung = value; Changed(nameof(bezeichnung)); } }
        [System.Xml.Serialization.XmlIgnore] public string bezeichnung_x { get => bezeichnung; set => bezeichnung = value; }
        public string zielsetzung { get; set; }
        public string wechselwirkungen { get; set; }
        public string Einfuehrungskosten { get; set; } = "";
        public string Freigegeben_durch { get; set; }
        public DateTime Freigegeben_am { get; set; }
        public DateTime Durchfuehrung_Begin { get; set; }
        public DateTime Durchfuehrung_Ende { get; set; }
        public string Durchfuehrung_Durch { get; set; }
        public string Feststellung_durch { get; set; }
        public DateTime Feststellung_am { get; set; }
        /// <summary>0 none, 1 avoid, 2 reduce, 3 transfer by insurance, 4 transfer otherwise.</summary>
        public int Art { get; set; }
        /// <summary>0 none, 1 planned, 2 in progress, 3 in place.</summary>
        public int Status { get; set; }
        /// <summary>0 none, 1 on frequency, 2 on loss amount, 3 on both.</summary>
        public int Wirkungsweise { get; set; }
        /// <summary>The ways the measure works, ticked in its editor (vermeiden, reduzieren, begrenzen, überwälzen, nicht absicherbar).</summary>
        public bool vermeiden { get; set; }
        public bool reduzieren { get; set; }
        public bool begrenzen { get; set; }
        public bool ueberwaelzen { get; set; }
        public bool nichtabsicherbar { get; set; }
        /// <summary>Id (vid) of the insurance when Art is insurance.</summary>
        public int versicherung { get; set; }
        public AttList Attachments { get; set; } = new AttList();

        static readonly string[] ArtTexte = { "", "Vermeiden", "Vermindern", "Versichern", "Überwälzen" };
        static readonly string[] StatusTexte = { "", "geplant", "in Umsetzung", "umgesetzt" };
        static readonly string[] WirkungTexte = { "", "Häufigkeit", "Schadenshöhe", "Häufigkeit und Schadenshöhe" };
        static string Text(string[] t, int i) => i >= 0 && i < t.Length ? t[i] : "";

        public string arttext() => Text(ArtTexte, Art);
        /// <summary>With kurz the text is abbreviated to its first word.</summary>
        public string statustext(bool kurz) { var s = Text(StatusTexte, Status); return kurz ? s.Split(' ')[0] : s; }
        public string wirkungsweisetext(bool kurz) { var s = Text(WirkungTexte, Wirkungsweise); return kurz ? s.Split(' ')[0] : s; }

        protected void Changed(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        public object Clone() { var c = (Massnahme)MemberwiseClone(); c.PropertyChanged = null; c.Attachments = new AttList(); c.Attachments.AddRange(Attachments ?? new AttList()); return c; }
        public override string ToString() => bezeichnung;
    }

    [Serializable]
    public class PraeventiveMassnahme : Massnahme { }

    [Serializable]
    public class ReaktiveMassnahme : Massnahme
    {
        /// <summary>The event the reaction is triggered by.</summary>
        public string ReaktionAuf { get; set; } = "";
        public string ReaktionAuftext() => ReaktionAuf ?? "";
    }

    /// <summary>One entry of a risk's history (date and event).</summary>
    [Serializable]
    public class RisikoHistorie
    {
        public DateTime Datum { get; set; } = DateTime.Today;
        public string Comment { get; set; }
    }

    /// <summary>Link to another risk by catalogue number.</summary>
    [Serializable]
    public class RisikoLink
    {
        public string Nr { get; set; }
    }

    /// <summary>
    /// Years a risk applies to, entered as text such as "2024-2026" or "2024;2026"; empty means
    /// every year.
    /// </summary>
    [Serializable]
    public class RangeSelection
    {
        public List<int> Jahre = new List<int>();
        public string Text = "";

        public bool TryParse(string text)
        {
            var years = new List<int>();
            foreach (var part in (text ?? "").Split(new[] { ';', ',', ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var ab = part.Split('-');
                if (ab.Length == 1 && int.TryParse(ab[0], out int y)) years.Add(y);
                else if (ab.Length == 2 && int.TryParse(ab[0], out int a) && int.TryParse(ab[1], out int b) && a <= b)
                    for (int i = a; i <= b; i++) years.Add(i);
                else return false;
            }
            Jahre = years; Text = text ?? "";
            return true;
        }

        public bool Contains(int year) => Jahre.Count == 0 || Jahre.Contains(year);
        public override string ToString() => Text;
    }
}

namespace norlebex.Risiken
{
    /// <summary>Effect of a risk on a plan position with a weight.</summary>
    [Serializable]
    public class RisikoWirkung
    {
        public string position;
        public double weight = 1.0;
        public ImpactType type = ImpactType.add;
        public RisikoWirkung() { }
        public RisikoWirkung(string position, double weight, ImpactType type) { this.position = position; this.weight = weight; this.type = type; }
    }

    /// <summary>Measure of a Dravonix risk (055 import): costs and the deltas added to the risk's own values.</summary>
    public class DravonixMassnahme
    {
        public string id, bezeichnung;
        public bool enabled = true;
        public double praeventiveKosten, reaktiveKosten;
        public double DeltaEintritt, DeltaFinanzMin, DeltaFinanzPlan, DeltaFinanzMax, DeltaReputation, DeltaC1, DeltaC2, DeltaC3;
    }
}
