/*
 * Builds the option lists for histogram settings from the shared sample document: months come from
 * the environment, years are the periods that have results for 12-month alternatives, result names
 * are those carrying a histogram, and histogram kinds are two fixed entries. Selections live in
 * observable collections whose change handlers reassign the same instance to re-raise
 * PropertyChanged. The constructor must store sampleDoc before building the lists, and must attach
 * the handlers before seeding the initial selections so that seeding notifies the view. The
 * showHideAlternatives override shows or hides the month and year pickers based on the selected
 * period keys.
 */
using Evdavik.DropZone;
using Evdavik.Formatting;
using Evdavik.Sim;
using SimBuisnessLayer;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using Telerik.Windows.Controls;

namespace ControlsApp.ViewModel
{
    public class HistogramSettingsViewModel : RangeSettingsViewModel
    {
        private bool _showMonths;

        private bool _showYears;
        private Document sampleDoc;

        private ObservableCollection<KeyValuePair<string, int>> _monthsList =
            new ObservableCollection<KeyValuePair<string, int>>();

        private ObservableCollection<KeyValuePair<string, int>> _yearsList =
            new ObservableCollection<KeyValuePair<string, int>>();

        private ObservableCollection<KeyValuePair<string, int>> _selectedMonths =
            new ObservableCollection<KeyValuePair<string, int>>();

        private ObservableCollection<KeyValuePair<string, int>> _selectedYears =
            new ObservableCollection<KeyValuePair<string, int>>();

        private ObservableCollection<KeyValuePair<string, string>> _histogramsList =
            new ObservableCollection<KeyValuePair<string, string>>();

        private ObservableCollection<KeyValuePair<string, string>> _selectedhistograms =
            new ObservableCollection<KeyValuePair<string, string>>();

        public HistogramSettingsViewModel(DocEnvironment doc) : base(doc)
        {
            // Must come first, because GetYearsList and GetErgebnisList both read sampleDoc.
            sampleDoc = doc.sampleDoc;
            monthsList = doc.monthsList;
            // GetYearsList appends to and returns the existing _yearsList, so this stores the same
            // instance back and only raises the yearsList notification.
            yearsList = GetYearsList();
            // Pairs each result name that has a histogram with its position label.
            ergebnisList = GetErgebnisList();
            histogramsList = GetHistogramList();
            // Handlers are attached before the Add calls below so that the initial selections
            // raise property notifications.
            selectedMonths.CollectionChanged += SelectedMonths_CollectionChanged;
            selectedYears.CollectionChanged += SelectedYears_CollectionChanged;
            selectedhistograms.CollectionChanged += Selectedhistograms_CollectionChanged;

            // On an empty monthsList, FirstOrDefault yields default(KeyValuePair), which is a null
            // key and 0, and that entry is still added; the same applies to years.
            selectedMonths.Add(monthsList.FirstOrDefault());
            selectedYears.Add(yearsList.FirstOrDefault());
            // Both histogram kinds start out selected.
            selectedhistograms.AddRange(histogramsList);
        }

        public bool showYears
        {
            get => _showYears;
            set
            {
                _showYears = value;
                OnPropertyChanged("showYears");
            }
        }

        public bool showMonths
        {
            get => _showMonths;
            set
            {
                _showMonths = value;
                OnPropertyChanged("showMonths");
            }
        }

        public ObservableCollection<KeyValuePair<string, int>> monthsList
        {
            get => _monthsList;
            set
            {
                _monthsList = value;
                OnPropertyChanged("monthsList");
            }
        }

        public ObservableCollection<KeyValuePair<string, int>> yearsList
        {
            get => _yearsList;
            set
            {
                _yearsList = value;
                OnPropertyChanged("yearsList");
            }
        }

        public ObservableCollection<KeyValuePair<string, int>> selectedMonths
        {
            get => _selectedMonths;
            set
            {
                _selectedMonths = value;
                OnPropertyChanged("selectedMonths");
            }
        }

        public ObservableCollection<KeyValuePair<string, int>> selectedYears
        {
            get => _selectedYears;
            set
            {
                _selectedYears = value;
                OnPropertyChanged("selectedYears");
            }
        }


        public ObservableCollection<KeyValuePair<string, string>> histogramsList
        {
            get => _histogramsList;
            set
            {
                _histogramsList = value;
                OnPropertyChanged("histogramsList");
            }
        }


        public ObservableCollection<KeyValuePair<string, string>> selectedhistograms
        {
            get => _selectedhistograms;
            set
            {
                _selectedhistograms = value;
                OnPropertyChanged("selectedhistograms");
            }
        }

        private void SelectedYears_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Additions, removals and Reset re-raise selectedYears. Assigning the same instance
            // exists only to raise the change notification.
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
                selectedYears = sender as ObservableCollection<KeyValuePair<string, int>>;
        }

        private void SelectedMonths_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Replace and Move carry both NewItems and OldItems, so they also re-raise, the same
            // as the years handler.
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
                selectedMonths = sender as ObservableCollection<KeyValuePair<string, int>>;
        }


        private void Selectedhistograms_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
                selectedhistograms = sender as ObservableCollection<KeyValuePair<string, string>>;
        }


        public ObservableCollection<KeyValuePair<string, int>> GetYearsList()
        {
            // A yearly alternative is one whose Periodicity spans 12 months; only their Nr values
            // are kept.
            var yearAlternatives = sampleDoc.Alternatives?.Definitions?.Where(x => x.Periodicity.Months == 12)?.Select(x => x.Nr)?.ToArray();
            if (yearAlternatives != null && yearAlternatives.Any())
            {
                // Periods of all results that belong to a yearly alternative; a period can appear
                // more than once.
                var periodsWithResults = sampleDoc.Findings?.Result?.Where(x => yearAlternatives.Contains(x.Name.Alternative))?.Select(x => x.Name.Period)?.ToList();
                if (periodsWithResults != null && periodsWithResults.Any())
                {
                    // Math.Max(1, …) guarantees that period 0 is checked. For example, with
                    // MaxPeriods 0 the loop still runs once, for period 0, and with MaxPeriods 3
                    // it checks 0, 1 and 2.
                    for (int period = 0; period < Math.Max(1, sampleDoc.Findings.MaxPeriods); period++)
                    {
                        if (periodsWithResults.Contains(period))
                        {
                            // The display text is the short period name and the value is the
                            // period index. Each index is visited once, so entries are unique and
                            // in ascending order.
                            yearsList.Add(new KeyValuePair<string, int>(sampleDoc.RPL.Period.NumberToName(period, FormatGrading.Short), period));
                        }
                    }
                }
            }
            // Returns the field's own collection, which was filled in place. When there are no
            // yearly alternatives or no matching results, it is returned unchanged.
            return yearsList;
        }

        public ObservableCollection<KeyValuePair<string, string>> GetErgebnisList()
        {
            var ergebnisList = new ObservableCollection<KeyValuePair<string, string>>();
            if (sampleDoc != null && sampleDoc.Findings != null)
            {
                // The comparison ignores case, so names that differ only in letter case collapse
                // into one entry, and the first casing seen is kept.
                HashSet<string> results = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
                if (sampleDoc.Findings != null)
                    foreach (Result res in sampleDoc.Findings.Result)
                        if (res.Histogram != null)
                            results.Add(res.Name.Name);

                // The order follows the set's enumeration rather than the order of the results.
                // The label for each name comes from the document's result positions.
                return ergebnisList = new ObservableCollection<KeyValuePair<string, string>>(results
                    .Select(x => new KeyValuePair<string, string>(x, sampleDoc.RPL.ResultPosition.PositionLabel(x)))
                    .ToList());
            }

            // Empty when there is no sample document or no findings.
            return ergebnisList;
        }

        public ObservableCollection<KeyValuePair<string, string>> GetHistogramList()
        {
            // Key and value are the same text for each histogram kind.
            return new ObservableCollection<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>("Dichte-Histogramm", "Dichte-Histogramm"),
                new KeyValuePair<string, string>("Verteilungs-Histogramm", "Verteilungs-Histogramm")
            };
        }

        protected override void showHideAlternatives()
        {
            // selectedPeriods and showAlternatives come from the base class. Any selected period
            // shows the alternatives.
            if (selectedPeriods != null && selectedPeriods.Any())
            {
                showAlternatives = true;
                // Keys are lowercased before they are compared, so "Monthly" or "MONTHLY" also
                // match. Months and years can both be shown at once.
                if (selectedPeriods.Any(x => x.Key.ToLower() == "monthly")) showMonths = true;
                else showMonths = false;
                if (selectedPeriods.Any(x => x.Key.ToLower() == "yearly")) showYears = true;
                else showYears = false;
            }
            else
            {
                // With no periods selected, the month picker, the year picker and the alternatives
                // are all hidden.
                showMonths = false;
                showYears = false;
                showAlternatives = false;
            }
        }
    }
}
