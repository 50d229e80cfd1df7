/*
 * Builds the filter lists of the risk matrix from the risk legends: categories, fields,
 * relevances, owners and monitors, each headed by an "(alle)" entry. The field list depends on the
 * chosen categories. Each category change rebuilds it, selects all of its fields and raises
 * PropertyChanged so views fetch the new lists. Relevances, owners and monitors are sorted;
 * categories and fields are not.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using teldarel.data;

namespace norlebex.Risiken.RisikoMatrix
{
    /// <summary>One relevance value (the risk's relevance class) in the filter list.</summary>
    public class RisikoRelevanzViewModel
    {
        public RisikoRelevanzViewModel(string label, bool isAll) { Label = label; IsAll = isAll; }
        public string Label { get; }
        public bool IsAll { get; }
        public bool IsSelected { get; set; }
        public override string ToString() => Label;
    }

    /// <summary>One employee (risk owner or monitor) in the filter list.</summary>
    public class RisikoMitarbeiterViewModel
    {
        public RisikoMitarbeiterViewModel(string label, bool isAll) { Label = label; IsAll = isAll; }
        public string Label { get; }
        public bool IsAll { get; }
        public bool IsSelected { get; set; }
        public override string ToString() => Label;
    }

    internal static class EnumerableForEach
    {
        public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
        {
            // The source is copied with ToList first, so the action may change the source
            // collection without breaking the enumeration.
            foreach (var x in source.ToList()) action(x);
        }
    }

    /// <summary>
    /// The filter of the risk matrix: categories, the fields of the selected categories,
    /// relevances, owners and monitors, each with an "all" entry first (selected at start).
    /// </summary>
    public class RisikoMatrixFilterViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// The label of the "all" entry that heads every filter list.
        /// </summary>
        public const string Alle = "(alle)";
        private readonly Risikokategorien m_katalog;
        private RisikoFeldViewModel[] m_felder;

        public RisikoMatrixFilterViewModel(IEnumerable<RisikoLegende> legende, Risikokategorien katalog)
        {
            // A null catalogue falls back to Risikokategorien.Instance. A null legend counts as no
            // risks, so every list then holds only the "all" entry.
            m_katalog = katalog ?? Risikokategorien.Instance;
            var risks = (legende ?? Enumerable.Empty<RisikoLegende>()).ToList();
            int order = 0;
            // Order numbers run from 0 for the "all" entry, then 1, 2, ... over the distinct
            // category names. Null and empty names are dropped.
            Kategorien = new[] { new RisikoKategorieViewModel(Alle, order++, true) }
                .Concat(risks.Select(r => r.kategorie?.bezeichnung).Where(s => !string.IsNullOrEmpty(s)).Distinct().Select(s => new RisikoKategorieViewModel(s, order++, false))).ToArray();
            // Every category, the "all" entry included, starts selected. SelectedKategorien must
            // be set before CreateFelder, which reads it to pick the fields.
            foreach (var k in Kategorien) k.IsSelected = true;
            SelectedKategorien = Kategorien;
            m_felder = CreateFelder(risks);
            SelectedFelder = m_felder;
            Relevanzen = Multi(risks.Select(r => r.risk.Relevanz.ToString()), (s, all) => new RisikoRelevanzViewModel(s, all), x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b);
            Beauftragte = Multi(risks.Select(r => r.risk.owner), (s, all) => new RisikoMitarbeiterViewModel(s, all), x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b);
            Überwachung = Multi(risks.Select(r => r.risk.bewertung), (s, all) => new RisikoMitarbeiterViewModel(s, all), x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b);
            // m_risks is set last, so the constructor passes risks to CreateFelder directly;
            // m_risks is still null at that point.
            m_risks = risks;
        }

        private readonly List<RisikoLegende> m_risks;

        private static MultiSelectionViewModel<T> Multi<T>(IEnumerable<string> labels, Func<string, bool, T> create, Func<T, bool> isAll, Func<T, bool> isSelected, Action<T, bool> setSelected)
        {
            // "All" comes first, then the distinct non-empty labels sorted with the default string
            // comparer. For example, owners "B", "A", "" and "A" give "(alle)", "A", "B".
            var values = new[] { create(Alle, true) }.Concat(labels.Where(s => !string.IsNullOrEmpty(s)).Distinct().OrderBy(s => s).Select(s => create(s, false))).ToArray();
            var vm = new MultiSelectionViewModel<T>(values, isAll, isSelected, setSelected);
            // Only the "all" entry is selected at start.
            vm.Select(values[0]);
            return vm;
        }

        /// <summary>The fields of the risks in the selected categories.</summary>
        private RisikoFeldViewModel[] CreateFelder(IEnumerable<RisikoLegende> risks)
        {
            // These are the labels of the chosen categories other than "all". A risk without a
            // category maps to "", which never matches because empty names never become
            // categories. If only "all" is chosen, the set is empty and the result is just the
            // "all" entry.
            var kat = new HashSet<string>(SelectedKategorien.Where(k => !k.IsAll).Select(k => k.Label));
            int order = 0;
            var felder = new[] { new RisikoFeldViewModel(Alle, order++, true) }
                .Concat(risks.Where(r => kat.Contains(r.kategorie?.bezeichnung ?? "")).Select(r => m_katalog.Feld(r.risk.feld)).Where(s => !string.IsNullOrEmpty(s)).Distinct().Select(s => new RisikoFeldViewModel(s, order++, false))).ToArray();
            // The fields are rebuilt with all of them selected, so any earlier choice of fields is
            // lost.
            foreach (var f in felder) f.IsSelected = true;
            return felder;
        }

        public RisikoKategorieViewModel[] Kategorien { get; }
        public RisikoFeldViewModel[] Felder => m_felder;
        public RisikoKategorieViewModel[] SelectedKategorien { get; private set; }
        public RisikoFeldViewModel[] SelectedFelder { get; private set; }
        public MultiSelectionViewModel<RisikoRelevanzViewModel> Relevanzen { get; }
        public MultiSelectionViewModel<RisikoMitarbeiterViewModel> Beauftragte { get; }
        public MultiSelectionViewModel<RisikoMitarbeiterViewModel> Überwachung { get; }

        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

        /// <summary>
        /// The selection array that MultiSelectionViewModel returns becomes SelectedKategorien, and
        /// the fields are rebuilt from it.
        /// </summary>
        public void Select(RisikoKategorieViewModel k) => SetKategorien(MultiSelectionViewModel<RisikoKategorieViewModel>.Select(Kategorien, k, x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b));
        public void Deselect(RisikoKategorieViewModel k) => SetKategorien(MultiSelectionViewModel<RisikoKategorieViewModel>.Deselect(Kategorien, k, x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b));
        public void Select(RisikoFeldViewModel f) => SetFelder(MultiSelectionViewModel<RisikoFeldViewModel>.Select(m_felder, f, x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b));
        public void Deselect(RisikoFeldViewModel f) => SetFelder(MultiSelectionViewModel<RisikoFeldViewModel>.Deselect(m_felder, f, x => x.IsAll, x => x.IsSelected, (x, b) => x.IsSelected = b));

        private void SetKategorien(RisikoKategorieViewModel[] selected)
        {
            SelectedKategorien = selected;
            // m_risks, not a new list, is the source here, so the fields always come from the
            // legends given to the constructor.
            m_felder = CreateFelder(m_risks);
            SelectedFelder = m_felder;
            OnPropertyChanged(nameof(Felder));
            OnPropertyChanged(nameof(SelectedKategorien));
        }

        private void SetFelder(RisikoFeldViewModel[] selected)
        {
            // Only the field selection changes here; the categories and the field list stay as
            // they are.
            SelectedFelder = selected;
            OnPropertyChanged(nameof(SelectedFelder));
        }
    }
}
