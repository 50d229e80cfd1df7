// The business layer the WPF views of 011 read: the document
// data handed over by 089's DocEnvironmentService, the lists the pickers offer, and view-model
// helpers. Only the members the views and 089 use.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows.Media;
using Evdavik;
using Evdavik.Formatting;
using Evdavik.Framework.Infrastructure;
using Evdavik.Framework.Simulation;
using Evdavik.Framework.Snapshot;
using Evdavik.Sim;
using SimBuisnessLayer.RangeCompare.Dto;

namespace SimBuisnessLayer
{
    /// <summary>Everything the views need of one planning document.</summary>
    public class Document
    {
        public Findings Findings { get; set; }
        public ResultLabel RPL { get; set; }
        public IUserSettings UserSettings { get; set; }
        public object Niveaus { get; set; }
        /// <summary>Plan snapshots per alternative (IReadonlySnapshots[] or one IReadonlySnapshots).</summary>
        public object Plan { get; set; }
        /// <summary>Actual-year snapshots (IReadonlySnapshots).</summary>
        public object Ist { get; set; }
        public IErrorHandler ErrorHandler { get; set; }
        public AlternativeDefinitions Alternatives { get; set; }
        public IList<IDisplayPosition> SupportedPositions { get; set; }
        public ICompositePositions CompositePositions { get; set; }
        public object SensitivityService { get; set; }
    }

    /// <summary>The document plus the choice lists (result kinds, periodicities, results, months) of the pickers.</summary>
    public class DocEnvironment
    {
        public DocEnvironment(Document doc)
        {
            sampleDoc = doc;
            istjahre = doc.Ist as IReadonlySnapshots ?? EmptySnapshots.Instance;
            planungen = doc.Plan as IReadonlySnapshots[] ?? (doc.Plan is IReadonlySnapshots p ? new[] { p } : new IReadonlySnapshots[] { EmptySnapshots.Instance });
            var results = doc.Findings?.Result?.Where(r => r.Histogram != null).Select(r => r.Name.Name).Distinct(StringComparer.InvariantCultureIgnoreCase) ?? Enumerable.Empty<string>();
            ergebnisList = new ObservableCollection<KeyValuePair<string, string>>(results.Select(x => new KeyValuePair<string, string>(x, doc.RPL?.ResultPosition?.PositionLabel(x) ?? x)));
            for (int m = 1; m <= 12; m++)
                monthsList.Add(new KeyValuePair<string, int>(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(m), m - 1));
        }
        public Document sampleDoc { get; }
        public IReadonlySnapshots istjahre { get; }
        public IReadonlySnapshots[] planungen { get; }
        public ObservableCollection<KeyValuePair<string, ResultArtItem>> resultArtList { get; } = new ObservableCollection<KeyValuePair<string, ResultArtItem>>
        {
            new KeyValuePair<string, ResultArtItem>("Erwartungswert", new ResultArtItem { type = "mw" }),
            new KeyValuePair<string, ResultArtItem>("Median", new ResultArtItem { type = "wert", value = 0.5 }),
            new KeyValuePair<string, ResultArtItem>("Quantil 5%", new ResultArtItem { type = "wert", value = 0.05 }),
            new KeyValuePair<string, ResultArtItem>("Quantil 95%", new ResultArtItem { type = "wert", value = 0.95 }),
            new KeyValuePair<string, ResultArtItem>("CVaR 5%", new ResultArtItem { type = "cvar", value = 0.05 }),
            new KeyValuePair<string, ResultArtItem>("Bereich 5%-95%", new ResultArtItem { type = "range", lowValue = 0.05, highValue = 0.95 }),
            new KeyValuePair<string, ResultArtItem>("Planwert", new ResultArtItem { type = "planw" }),
        };
        public ObservableCollection<KeyValuePair<string, string>> periodicityList { get; } = new ObservableCollection<KeyValuePair<string, string>>
        {
            new KeyValuePair<string, string>("Monthly", "1"), new KeyValuePair<string, string>("Yearly", "12")
        };
        public ObservableCollection<KeyValuePair<string, string>> ergebnisList { get; }
        public ObservableCollection<KeyValuePair<string, int>> monthsList { get; } = new ObservableCollection<KeyValuePair<string, int>>();

        class EmptySnapshots : IReadonlySnapshots
        {
            public static readonly EmptySnapshots Instance = new EmptySnapshots();
            public DateTime TimeStampStart => DateTime.MinValue;
            public MonthlyTimeSpan Periodicity => MonthlyTimeSpan.Year;
            public int Length => 0;
            public IReadonlySnapshot this[int index] => throw new IndexOutOfRangeException();
            public IReadOnlyCollection<IReadonlySnapshot> Items { get; } = new IReadonlySnapshot[0];
        }
    }

    /// <summary>Alternatives sharing one label (Key), e.g. the monthly and the yearly run of "Ohne Massnahmen".</summary>
    public class Alternatives
    {
        public string Key { get; set; }
        public List<AlternativeDefinition> alternatives { get; set; } = new List<AlternativeDefinition>();
        public override string ToString() => Key;
    }

    /// <summary>A node of the position tree the pickers show (Evdavik.Framework.Simulation.IDisplayPosition).</summary>
    public class DisplayPosition : IDisplayPosition
    {
        readonly List<IDisplayPosition> m_children = new List<IDisplayPosition>();
        public DisplayPosition(string name, string label) { Name = name; Label = label; }
        public string Name { get; }
        public string Label { get; }
        public bool Ignore { get; set; }
        public IEnumerable<IDisplayPosition> Children => m_children;
        public void AddChildren(IEnumerable<IDisplayPosition> children) => m_children.AddRange(children);
        public override string ToString() => Label;
    }

    /// <summary>A sum position with the names of its summed parts.</summary>
    public class CompositePosition
    {
        public string Name { get; set; }
        public string[] Components { get; set; }
    }
    public interface ICompositePositions { CompositePosition GetComposites(string name); }

    public class NavigatorItem { public string Item { get; set; } }

    /// <summary>Base of all view models: holds the environment and raises PropertyChanged.</summary>
    public class BaseViewModel : INotifyPropertyChanged
    {
        public BaseViewModel() { }
        public BaseViewModel(DocEnvironment doc) { DocEnvironment = doc; }
        protected DocEnvironment DocEnvironment { get; }
        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
    }

    public static class Helper
    {
        const int AnyFlag = 1 << 30;

        public static ObservableCollection<NavigatorItem> GetNavigatorData() => new ObservableCollection<NavigatorItem> { new NavigatorItem { Item = "Range Compare" } };
        public static bool IsObservableCollection<T>(ObservableCollection<T> collection) => collection != null && collection.Count > 0;
        public static Color getColor(int index)
        {
            Color[] palette = { Colors.SteelBlue, Colors.DarkOrange, Colors.ForestGreen, Colors.Firebrick, Colors.MediumPurple, Colors.SaddleBrown, Colors.HotPink, Colors.Gray, Colors.Olive, Colors.DarkCyan };
            return palette[Math.Abs(index) % palette.Length];
        }
        /// <summary>Period/alternative numbers are equal, ignoring the "exact" flag bit 30 the findings keys carry.</summary>
        public static bool Compare(int a, int b) => (a & ~AnyFlag) == (b & ~AnyFlag);
        public static double InfToNan(double value) => double.IsInfinity(value) ? double.NaN : value;
        /// <summary>
        /// The ascending values up to the first outlier, i.e. a value more than twice its predecessor
        /// (1, 2, 3, 40 gives 1, 2, 3); empty when there is no such jump, so no scale break is needed.
        /// </summary>
        public static IEnumerable<double> IncreasingMontonicallyList(IEnumerable<double> values)
        {
            var sorted = values.Where(v => v > 0 && !double.IsNaN(v)).OrderBy(v => v).ToList();
            for (int i = 1; i < sorted.Count; i++)
                if (sorted[i] > 2 * sorted[i - 1])
                    return sorted.Take(i).ToList();
            return new double[0];
        }
    }
}

namespace SimBuisnessLayer.RangeCompare.Dto
{
    /// <summary>One result kind: type "mw" (or another Result field), "wert" (quantile at value), "cvar", "range" (lowValue..highValue), "planw".</summary>
    public class ResultArtItem
    {
        public string type { get; set; }
        public double value { get; set; }
        public double lowValue { get; set; }
        public double highValue { get; set; }
    }
}

namespace SimBuisnessLayer.RangeCompare
{
    /// <summary>Range compare data: the document's alternatives grouped by label.</summary>
    public class RangeCompare
    {
        readonly DocEnvironment m_doc;
        public RangeCompare(DocEnvironment doc) { m_doc = doc; }
        public IEnumerable<Alternatives> getAlternatives() =>
            (m_doc.sampleDoc.Alternatives?.Definitions ?? new AlternativeDefinition[0])
                .GroupBy(a => a.Label).Select(g => new Alternatives { Key = g.Key, alternatives = g.ToList() }).ToList();
    }
}
