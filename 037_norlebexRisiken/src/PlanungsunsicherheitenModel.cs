// Data model behind the planning-uncertainty editor (Planungsunsicherheiten, the Schwankungen
// lines, ARProcessSimulation, FormPlanungsunsicherheiten): the uncertainty of one fluctuation in
// one plan year (normal / triangular part, limit, AR(1) process), stored in the plan parameters.
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Services;
using teldarel.data;
using ARParameter = norlebex.Jitter.ARParameter;

namespace norlebex.Risiken
{
    /// <summary>Triangular part of an uncertainty (relative deviations around the plan value).</summary>
    public class DreieckParameter
    {
        [XmlAttribute] public double minimum;
        [XmlAttribute] public double normal;
        [XmlAttribute] public double maximum;
        [XmlIgnore] public bool IsValid => minimum <= normal && normal <= maximum && minimum < maximum;
    }

    /// <summary>The uncertainty of one fluctuation in one period.</summary>
    public interface IPlanungsunsicherheit
    {
        /// <summary>Standard deviation of the normal part (relative), null: none.</summary>
        double? Normal { get; set; }
        DreieckParameter Dreieck { get; }
        /// <summary>Upper limit of the relative deviation, null: none.</summary>
        double? Begrenzung { get; set; }
        /// <summary>AR(1) process over the periods, null: periods independent.</summary>
        ARParameter ARParameter { get; }
        /// <summary>ARParameter, created when missing.</summary>
        ARParameter EnsureAR { get; }
        /// <summary>Expected value of the multiplicative draw (normal around 1 times triangle around 1).</summary>
        double ErwartungswertSchwankungAnalytisch { get; }
    }

    /// <summary>The uncertainties of one fluctuation over the periods, positioned on the period being edited.</summary>
    public interface IPlanungsunsicherheitenPerNameAndPeriod
    {
        IPlanungsunsicherheit this[int period] { get; }
        int Length { get; }
        int CurrentPeriod { get; }
        IPlanungsunsicherheit Current { get; }
    }

    /// <summary>Stored uncertainty of a fluctuation (name) in a plan year (period).</summary>
    public class Planungsunsicherheit : IPlanungsunsicherheit
    {
        [XmlAttribute] public string name;
        [XmlAttribute] public int period;
        public double? Normal { get; set; }
        public DreieckParameter Dreieck { get; set; }
        public double? Begrenzung { get; set; }
        public ARParameter ARParameter { get; set; }
        [XmlIgnore] public ARParameter EnsureAR => ARParameter ?? (ARParameter = new ARParameter { NameText = name });
        [XmlIgnore] public double ErwartungswertSchwankungAnalytisch => Erwartungswert(this);

        internal static double Erwartungswert(IPlanungsunsicherheit pu)
        {
            var d = pu.Dreieck;
            return d != null && d.IsValid ? 1 + (d.minimum + d.normal + d.maximum) / 3 : 1;
        }

        public Planungsunsicherheit Copy(int toPeriod)
        {
            return new Planungsunsicherheit
            {
                name = name, period = toPeriod, Normal = Normal, Begrenzung = Begrenzung,
                Dreieck = Dreieck == null ? null : new DreieckParameter { minimum = Dreieck.minimum, normal = Dreieck.normal, maximum = Dreieck.maximum },
                ARParameter = ARParameter == null ? null : new ARParameter { NameText = ARParameter.NameText, A1 = ARParameter.A1 }
            };
        }
    }

    /// <summary>
    /// Uncertainty of a foreign-currency balance (PlanParameter.Saldo1/2): the balance is the base
    /// value, its standard deviation the normal part, its ARParam the process; edits go straight
    /// into the balance.
    /// </summary>
    public class FWPlanungsunsicherheit : IPlanungsunsicherheit
    {
        readonly WertMitStdAbw m_saldo;
        readonly ARParameter m_ar;
        public FWPlanungsunsicherheit(WertMitStdAbw saldo)
        {
            m_saldo = saldo ?? new WertMitStdAbw();
            m_ar = new ARParameter { A1 = m_saldo.ARParam };
        }
        public double BaseValue { get => m_saldo.wert; set => m_saldo.wert = value; }
        public string Currency { get => m_saldo.waehrung; set => m_saldo.waehrung = value; }
        public double? Normal { get => m_saldo.StdAbw; set => m_saldo.StdAbw = value ?? 0; }
        public DreieckParameter Dreieck => null;
        public double? Begrenzung { get => null; set { } }
        public ARParameter ARParameter { get { m_saldo.ARParam = m_ar.A1; return m_ar; } }
        public ARParameter EnsureAR => ARParameter;
        public double ErwartungswertSchwankungAnalytisch => 1;
    }

    /// <summary>One uncertainty for every period (shown for the given period).</summary>
    public class Stationary : IPlanungsunsicherheitenPerNameAndPeriod
    {
        readonly IPlanungsunsicherheit m_pu;
        public Stationary(IPlanungsunsicherheit pu, int period) { m_pu = pu; CurrentPeriod = period; }
        public IPlanungsunsicherheit this[int period] => m_pu;
        public int Length => 1;
        public int CurrentPeriod { get; }
        public IPlanungsunsicherheit Current => m_pu;
    }

    /// <summary>The stored uncertainties of one fluctuation, one per period.</summary>
    public class PlanungsunsicherheitenPerNameAndPeriod : IPlanungsunsicherheitenPerNameAndPeriod
    {
        readonly Planungsunsicherheit[] m_items;
        public PlanungsunsicherheitenPerNameAndPeriod(Planungsunsicherheit[] items, int current) { m_items = items; CurrentPeriod = current; }
        public IPlanungsunsicherheit this[int period] => m_items[period];
        public int Length => m_items.Length;
        public int CurrentPeriod { get; }
        public IPlanungsunsicherheit Current => m_items[System.Math.Min(CurrentPeriod, m_items.Length - 1)];
    }
}

namespace teldarel.data
{
    public partial class PlanParameter
    {
        /// <summary>Planning uncertainties per fluctuation and plan year (period 0 applies to all years unless YearlyDifferent).</summary>
        [XmlArray("Planungsunsicherheiten"), XmlArrayItem("PU")]
        public List<norlebex.Risiken.Planungsunsicherheit> Planungsunsicherheiten { get; set; } = new List<norlebex.Risiken.Planungsunsicherheit>();
        /// <summary>Uncertainties entered per plan year.</summary>
        public bool YearlyDifferent { get; set; }
    }
}

namespace Evdavik.Aggr
{
    using norlebex.Risiken;

    /// <summary>
    /// View of a document for the uncertainty editor: plan statements, currency, plan
    /// parameters and the uncertainties stored in them.
    /// </summary>
    public partial class SchwankungenDocument
    {
        public IDocument Document { get; }
        public SchwankungenDocument(IDocument doc) { Document = doc; }

        public PlanParameter PlanParameter => Document.PlanParameter();
        public Evdavik.Formatting.INumberConvertible<double> Currency => Document.Currency();
        public Jahresabschluesse Planungen => Document.PlanJahresabschluesse();
        public IEnumerable<SchwankungsDefinition> Schwankungen => Evdavik.Central.Instance.Catalog().JAConfig().Wirkungsdefinition.schwankungen;

        public bool YearlyDifferent
        {
            get => PlanParameter.YearlyDifferent;
            set => PlanParameter.YearlyDifferent = value;
        }

        /// <summary>
        /// The uncertainties of a fluctuation for periods 0..length-1, on period `period`; without
        /// per-year values every period shows period 0. create: missing entries are made (and stored).
        /// </summary>
        public IPlanungsunsicherheitenPerNameAndPeriod PlanungsunsicherheitenI(StringID<norlebex.Jitter.Fluct> name, int period, int length, bool create)
        {
            var list = PlanParameter.Planungsunsicherheiten;
            var items = new Planungsunsicherheit[System.Math.Max(1, length)];
            for (int i = 0; i < items.Length; i++)
            {
                int p = YearlyDifferent ? i : 0;
                var pu = list.FirstOrDefault(x => x.name == name.Name && x.period == p)
                         ?? (p > 0 ? list.FirstOrDefault(x => x.name == name.Name && x.period == 0)?.Copy(p) : null);
                if (pu == null)
                {
                    pu = new Planungsunsicherheit { name = name.Name, period = p, Dreieck = new DreieckParameter() };
                    if (create) list.Add(pu);
                }
                else if (pu.period != p && create) list.Add(pu);
                items[i] = pu;
            }
            return new PlanungsunsicherheitenPerNameAndPeriod(items, YearlyDifferent ? period : 0);
        }

        /// <summary>Stores the uncertainty for the period (replacing the one there).</summary>
        public void SafePlanungsunsicherheitenPerPeriod(int period, IPlanungsunsicherheit current)
        {
            if (!(current is Planungsunsicherheit pu)) return;
            int p = YearlyDifferent ? period : 0;
            var list = PlanParameter.Planungsunsicherheiten;
            list.RemoveAll(x => x.name == pu.name && x.period == p && !ReferenceEquals(x, pu));
            pu.period = p;
            if (!list.Contains(pu)) list.Add(pu);
        }
    }

    /// <summary>Document members of the basic planning.</summary>
    public static class Basics
    {
        /// <summary>Per-year uncertainties are kept in the plan parameters, so the year choice needs that member.</summary>
        public static DocMbr<PlanParameter> JPU => JA.PLANPARAMETER;
        /// <summary>Triangular plan adjustments by fluctuation (restructuring plan adjustment, 076).</summary>
        public static DocMbr<SaniAnpassungen> DREIECK = "VC.DREIECK";
    }

    /// <summary>Growth rates of the years after the plan (phase 1, then phase 2).</summary>
    public class WachstumsGenerator
    {
        readonly WachstumsParameter m_w;
        readonly teldarel.data.Jahresabschluss m_last;
        int m_year;
        public WachstumsGenerator(WachstumsParameter w, teldarel.data.Jahresabschluss last) { m_w = w; m_last = last; }
        /// <summary>Positions the generator on the given year after the last plan year (0 = first).</summary>
        public void NextYear(int year) { m_year = year; }
        public void Reset() { m_year = 0; }
        public double UmsatzWachstumsrate => m_year < m_w.LaengePhase1 ? m_w.WachstumsrateUmsatz1 : m_w.WachstumsrateUmsatz2;
        /// <summary>Costs grow with the sales.</summary>
        public double KostenWachstumsrate => UmsatzWachstumsrate;
    }

    /// <summary>Growth parameters of the two phases after the plan years (doc member VC.WACHSTUM).</summary>
    [System.Serializable]
    public class WachstumsParameter : System.ComponentModel.INotifyPropertyChanged
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        protected void Changed(string name) => PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        public int LaengePhase1 { get; set; } = 5;
        public double WachstumsrateUmsatz1 { get; set; } = 0.02;
        public double WachstumsrateUmsatz2 { get; set; } = 0.01;
        public double Abschreibungsquote1 { get; set; }
        public double Abschreibungsquote2 { get; set; }
        public double Ausschuettungsquote1 { get; set; }
        public double Ausschuettungsquote2 { get; set; }
        public double Investitionsquote1 { get; set; }
        public double Investitionszeitpunkt1 { get; set; }
        public double VerzinslicheVerbindlichkeiten { get; set; }
        public double CE { get; set; }
    }

    /// <summary>Credit line of the plan: the maximum line and cash threshold (plan parameters) and the part still available in the base year.</summary>
    public class KreditrahmenData
    {
        readonly PlanParameter m_pu;
        readonly PropertyProvider m_jahr;
        public KreditrahmenData(PlanParameter pu, PropertyProvider jahr) { m_pu = pu; m_jahr = jahr; }
        public double maxkreditrahmen { get => m_pu.maxkreditrahmen; set => m_pu.maxkreditrahmen = value; }
        public double maxlimi { get => m_pu.maxlimi; set => m_pu.maxlimi = value; }
        /// <summary>Available credit line: maximum minus the bank liabilities of the base year.</summary>
        public double Kreditrahmen => maxkreditrahmen - m_jahr["verbindlichkeitenBankenGesamt"];
    }

    /// <summary>Labels simulation periods by the year, starting at the given date.</summary>
    public class PeriodLabel : Evdavik.Formatting.IPeriodLabel
    {
        readonly System.DateTime m_start;
        public PeriodLabel(System.DateTime start) { m_start = start; }
        public System.DateTime Date(int simulationPeriod) => m_start.AddYears(simulationPeriod);
        public string NumberToName(int simulationPeriod, Evdavik.Formatting.FormatGrading grading) => Date(simulationPeriod).Year.ToString();
    }
}

