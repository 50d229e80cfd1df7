/*
 * Builds the data for a Telerik pivot grid of simulation findings, filtered by five selections:
 * positions, result arts, periodicities, alternatives and periods. The constructor reads source
 * lists from the DocEnvironment, drops alternatives and periodicities that have no data, attaches
 * CollectionChanged handlers to each selection collection and binds findingSeries to the pivot
 * data provider's ItemsSource. Any selection change reassigns that selection through its setter,
 * which calls setPivotGridData. A full rebuild walks every combination of position, art,
 * periodicity and alternative, collects FindingsDataDto rows from snapshots or simulation results,
 * caches them in findingsAllData and regroups the pivot through updateFieldList, while a
 * period-only change just filters the cache. View commands select or clear all items of a combo
 * box, filter lists by text, and add or remove positions through a tree that is shown once there
 * are more than 20 positions.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using ControlsApp.Commands;
using ControlsApp.Models;
using Evdavik.DropZone;
using Telerik.Pivot.Core;
using Telerik.Windows.Controls;
using SimBuisnessLayer;
using SimBuisnessLayer.RangeCompare;
using SimBuisnessLayer.RangeCompare.Dto;
using System.Collections.Specialized;
using Evdavik.Framework.Simulation;
using Evdavik.Sim;
using Evdavik.Framework.Snapshot;
using Evdavik.Formatting;
using PropertyGroupDescription = Telerik.Pivot.Core.PropertyGroupDescription;

namespace ControlsApp.ViewModel
{
    /// <summary>
    /// Exposes the lists and selections as bindable properties. Every selection setter except
    /// selectedPeriod triggers a full rebuild of findingSeries; selectedPeriod only filters the
    /// cached rows.
    /// </summary>
    public class FindingsDataViewModel : BaseViewModel, INotifyPropertyChanged
    {
        /// <summary>
        /// Each source list below pairs with a selection collection. In setPivotGridData an empty
        /// selection stands for its whole source list, so when nothing is selected, everything is
        /// shown.
        /// </summary>
        private ObservableCollection<FindingsDataDto> _findingSeries;
        private ObservableCollection<KeyValuePair<string, string>> _ergebnisList;
        private ObservableCollection<KeyValuePair<string, string>> _selectedErgebnis;
        private ObservableCollection<Alternatives> _alternativeList;
        private ObservableCollection<Alternatives> _selectedAlternatives;
        private ObservableCollection<ResultArtListDto> _artList;
        private ObservableCollection<ResultArtListDto> _selectedResultArt;
        private ObservableCollection<KeyValuePair<string, string>> _periodicityList;
        private ObservableCollection<KeyValuePair<string, string>> _selectedPeriodicity;
        private ObservableCollection<KeyValuePair<string, string>> _periodList;
        private ObservableCollection<KeyValuePair<string, string>> _selectedPeriod;
        /// <summary>
        /// Filled in the constructor only when there are more than 20 positions. searchPositionTree
        /// sets the tree control's ItemsSource directly and leaves this field unchanged.
        /// </summary>
        private IList<IDisplayPosition> _positionsTree;
        private string _filteredLabel;
        private LocalDataSourceProvider _findingLocalDataProviderl;
        private ICommand _checkallCommand;
        private ICommand _uncheckallCommand;
        private ICommand _searchCommand;
        private ICommand _checkPositionCommand;
        private ICommand _unCheckPositionCommand;
        private ICommand _positionSearch;
        public ObservableCollection<FindingsDataDto> findingSeries
        {
            get => _findingSeries;
            set
            {
                _findingSeries = value;
                OnPropertyChanged("findingSeries");
            }
        }
        /// <summary>
        /// Also raises both visibility properties, because they are computed from this list's count
        /// and have no setters of their own.
        /// </summary>
        public ObservableCollection<KeyValuePair<string, string>> ergebnisList
        {
            get => _ergebnisList;
            set
            {
                _ergebnisList = value;
                OnPropertyChanged("ergebnisList");
                OnPropertyChanged("positionsVisibility");
                OnPropertyChanged("positionsTreeVisibility");
            }
        }

        public ObservableCollection<ResultArtListDto> artList
        {
            get => _artList;
            set
            {
                _artList = value;
                OnPropertyChanged("artList");
            }
        }

        public ObservableCollection<KeyValuePair<string, string>> periodicityList
        {
            get => _periodicityList;
            set
            {
                _periodicityList = value;
                OnPropertyChanged("periodicityList");
            }
        }

        /// <summary>
        /// Assigning a selection raises its change and rebuilds the pivot at once. The
        /// CollectionChanged handlers rely on this by assigning the same instance back.
        /// </summary>
        public ObservableCollection<ResultArtListDto> selectedResultArt
        {
            get => _selectedResultArt;
            set
            {
                _selectedResultArt = value;
                OnPropertyChanged("selectedResultArt");
                setPivotGridData();
            }
        }

        public ObservableCollection<Alternatives> alternativeList
        {
            get => _alternativeList;
            set
            {
                _alternativeList = value;
                OnPropertyChanged("alternativeList");
            }
        }

        public ObservableCollection<KeyValuePair<string, string>> selectedErgebnis
        {
            get => _selectedErgebnis;
            set
            {
                _selectedErgebnis = value;
                OnPropertyChanged("selectedErgebnis");
                setPivotGridData();
            }
        }

        public string filteredLabel
        {
            get => _filteredLabel;
            set
            {
                _filteredLabel = value;
                OnPropertyChanged("filteredLabel");
            }
        }

        public ObservableCollection<Alternatives> selectedAlternatives
        {
            get => _selectedAlternatives;
            set
            {
                _selectedAlternatives = value;
                OnPropertyChanged("selectedAlternatives");
                setPivotGridData();
            }
        }
        public ObservableCollection<KeyValuePair<string, string>> selectedPeriodicity
        {
            get => _selectedPeriodicity;
            set
            {
                _selectedPeriodicity = value;
                OnPropertyChanged("selectedPeriodicity");
                setPivotGridData();
            }
        }

        /// <summary>
        /// Holds the distinct period strings found in the last full rebuild, not values from the
        /// document, and is replaced on every full rebuild.
        /// </summary>
        public ObservableCollection<KeyValuePair<string, string>> PeriodList
        {
            get => _periodList;
            set
            {
                _periodList = value;
                OnPropertyChanged("PeriodList");
            }
        }

        /// <summary>
        /// Unlike the other selections, this passes updateAll false, so a period change filters
        /// findingsAllData instead of recomputing rows.
        /// </summary>
        public ObservableCollection<KeyValuePair<string, string>> selectedPeriod
        {
            get => _selectedPeriod;
            set
            {
                _selectedPeriod = value;
                OnPropertyChanged("selectedPeriod");
                setPivotGridData(updateAll: false);
            }
        }

        /// <summary>
        /// Created once in the constructor. Its ItemsSource is bound to findingSeries, and
        /// updateFieldList rewrites its group descriptions.
        /// </summary>
        public LocalDataSourceProvider findingLocalDataProvider
        {
            get => _findingLocalDataProviderl;
            set
            {
                _findingLocalDataProviderl = value;
                OnPropertyChanged("findingSeries");
            }
        }

        public IList<IDisplayPosition> positionsTree
        {
            get => _positionsTree;
            set
            {
                _positionsTree = value;
                OnPropertyChanged("positionsTree");
            }
        }

        /// <summary>
        /// More than 20 positions hide the flat list and show positionsTree instead; 20 or fewer do
        /// the reverse. This matches the threshold the constructor uses to build the tree, so 21
        /// positions give Collapsed here and Visible in positionsTreeVisibility.
        /// </summary>
        public Visibility positionsVisibility
        {
            get
            {
                if (ergebnisList.Count > 20){ return Visibility.Collapsed;}
                return Visibility.Visible;
            }
        }

        public Visibility positionsTreeVisibility
        {
            get
            {
                if (ergebnisList.Count <= 20){return Visibility.Collapsed;}
                return Visibility.Visible;
            }
        }

        /// <summary>
        /// Each command is created on first read and reused afterwards. Each handler receives the
        /// object passed to Execute and casts it to the view element it expects.
        /// </summary>
        public ICommand checkallCommand => _checkallCommand ?? (_checkallCommand = new RelayCommand(checkAllQuantiles));
        public ICommand uncheckallCommand => _uncheckallCommand ?? (_uncheckallCommand = new RelayCommand(uncheckAllQuantiles));
        public ICommand searchCommand => _searchCommand ?? (_searchCommand = new RelayCommand(filterQuantiles));
        public ICommand checkPositionCommand => _checkPositionCommand ?? (_checkPositionCommand = new RelayCommand(checkPosition));
        public ICommand unCheckPositionCommand => _unCheckPositionCommand ?? (_unCheckPositionCommand = new RelayCommand(unCheckPosition));
        public ICommand positionSearch => _positionSearch ?? (_positionSearch = new RelayCommand(searchPositionTree));

        private readonly DocEnvironment _document;
        /// <summary>
        /// Shared by all five CollectionChanged handlers. While it is true, a handler reassigns its
        /// selection only once the selection holds as many items as its source list, so a
        /// select-all does not rebuild the pivot for every partial count.
        /// </summary>
        private bool isAllArtsSelected = false;
        //called when Select all/Unselect all or multi select is used
        private void selectedErgebnis_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Handlers rebuild on adds, removals and resets. Reassigning
            // the same instance goes through the setter, which raises PropertyChanged and rebuilds
            // the pivot.
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
            {
                // Example with 5 positions during a select-all that adds items one at a time:
                // counts 1 to 4 are skipped and the fifth item triggers the single rebuild.
                // Outside select-all, every change rebuilds.
                if (!isAllArtsSelected || (isAllArtsSelected && selectedErgebnis.Count == ergebnisList.Count()))
                {
                    selectedErgebnis = (sender as ObservableCollection<KeyValuePair<string, string>>);
                }
            }
        }
        /// <summary>
        /// Same pattern as the handler above, comparing selected result arts against artList.
        /// </summary>
        private void selectedResultArt_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
            {
                if (!isAllArtsSelected || (isAllArtsSelected && selectedResultArt.Count == artList.Count()))
                {
                    selectedResultArt = (sender as ObservableCollection<ResultArtListDto>);
                }
            }
        }
        private void selectedAlternative_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
            {
                if (!isAllArtsSelected || (isAllArtsSelected && selectedAlternatives.Count == alternativeList.Count()))
                {
                    selectedAlternatives = (sender as ObservableCollection<Alternatives>);
                }
            }
        }
        private void selectedPeriodicity_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
            {
                if (!isAllArtsSelected || (isAllArtsSelected && selectedPeriodicity.Count == periodicityList.Count()))
                {
                    selectedPeriodicity = (sender as ObservableCollection<KeyValuePair<string, string>>);
                }
            }
        }
        /// <summary>
        /// Reassigning here goes through the selectedPeriod setter, so a period change only filters
        /// cached rows.
        /// </summary>
        private void selectedPeriod_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (e.NewItems != null || e.OldItems != null || e.Action == NotifyCollectionChangedAction.Reset)
            {
                if (!isAllArtsSelected || (isAllArtsSelected && selectedPeriod.Count == PeriodList.Count()))
                {
                    selectedPeriod = (sender as ObservableCollection<KeyValuePair<string, string>>);
                }
            }
        }
        /// <summary>
        /// Used in the constructor to load the alternatives.
        /// </summary>
        private RangeCompare _rangeComapre;

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises through the event declared on this class; with no subscribers nothing happens.
        /// </summary>
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// The order of steps matters. Source lists are filled first, and each selection is
        /// assigned before its handler is attached. setPivotGridData returns without work until all
        /// five selections exist, so the early setter calls during construction skip the rebuild.
        /// </summary>
        public FindingsDataViewModel(DocEnvironment doc)
        {
            _document = doc;
            _rangeComapre = new RangeCompare(doc);
            alternativeList = new ObservableCollection<Alternatives>(_rangeComapre.getAlternatives());
            artList = new ObservableCollection<ResultArtListDto>();

            // Every art starts disabled; setPivotGridData enables an art once it finds a numeric
            // row for it.
            foreach (var item in _document.resultArtList.ToList())
            {
                artList.Add(new ResultArtListDto { Key = item.Key, Value = item.Value, IsEnabled = false });
            }
            periodicityList = new ObservableCollection<KeyValuePair<string, string>>(_document.periodicityList);
            // Drops alternatives and periodicities without data before the single-item checks
            // below look at their counts.
            filterPeriodicityAlternativesItems();
            ergebnisList = new ObservableCollection<KeyValuePair<string, string>>(_document.ergebnisList.ToList());
            // Uses the same 20-position threshold as the visibility properties. The tree is built
            // from the document's supported positions and keeps only those found in ergebnisList.
            if (ergebnisList.Count > 20)
            {
                positionsTree = this.GetPositionsTree(doc.sampleDoc.SupportedPositions);
            }
            
            selectedErgebnis = new ObservableCollection<KeyValuePair<string, string>>();
            
            selectedErgebnis.CollectionChanged += selectedErgebnis_CollectionChanged;
            selectedResultArt = new ObservableCollection<ResultArtListDto>();
            
            selectedResultArt.CollectionChanged += selectedResultArt_CollectionChanged;
            selectedPeriodicity = new ObservableCollection<KeyValuePair<string, string>>();
            selectedPeriodicity.CollectionChanged += selectedPeriodicity_CollectionChanged;
            selectedAlternatives = new ObservableCollection<Alternatives>();
            selectedAlternatives.CollectionChanged += selectedAlternative_CollectionChanged;
            // With all five selections now set, this setter's call passes the guard in
            // setPivotGridData. Because findingsAllData is still null, it only leaves
            // findingSeries as an empty collection.
            selectedPeriod = new ObservableCollection<KeyValuePair<string, string>>();
            selectedPeriod.CollectionChanged += selectedPeriod_CollectionChanged;
            filteredLabel = "";
            // A lone periodicity or alternative is preselected. The Add goes through the attached
            // handler and setter, so each such Add runs a full rebuild.
            if (periodicityList.Count == 1)
            {
                selectedPeriodicity.Add(periodicityList.First());
            }
            if (alternativeList.Count == 1)
            {
                selectedAlternatives.Add(alternativeList.First());
            }
            // TwoWay binding from findingSeries to the provider's ItemsSource. Each time
            // setPivotGridData assigns a new collection through the setter, the pivot picks up the
            // new instance.
            Binding itemsSourceBinding = new Binding();
            itemsSourceBinding.Source = this;
            itemsSourceBinding.Path = new PropertyPath("findingSeries");
            itemsSourceBinding.Mode = BindingMode.TwoWay;
            itemsSourceBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
            findingLocalDataProvider = new LocalDataSourceProvider()
            {
                AggregatesPosition = PivotAxis.Rows,
            };
            BindingOperations.SetBinding(findingLocalDataProvider,
                LocalDataSourceProvider.ItemsSourceProperty,
                itemsSourceBinding);

            // Every cell aggregates the FindingsDataDto Value with the format "#,##0.##", so in an
            // en-US culture 12345.678 shows as 12,345.68.
            findingLocalDataProvider.AggregateDescriptions.Add(new PropertyAggregateDescription()
            {
                PropertyName = "Value",
                StringFormat = "#,##0.##"
            });
            // Builds the first full pivot; every selection exists by now, so the guard passes.
            setPivotGridData();
        }

        /// <summary>
        /// Removes alternatives with no matching simulation result and periodicities with no
        /// matching snapshot. Both loops iterate over copies so the live collections can be changed
        /// inside them.
        /// </summary>
        private void filterPeriodicityAlternativesItems()
        {
            IReadonlySnapshots istjahre = _document.istjahre;
            IReadonlySnapshots[] planungen = _document.planungen;
            // The first planning set, planungen[0], is the one combined with istjahre below.
            int num = 0;
            if (num < 0 || num >= planungen.Length)
                num = 0;
            var result = _document.sampleDoc.Findings.Result;

            foreach (Alternatives item in alternativeList.ToList())
            {
                // An alternative stays if any of its definitions has an Nr equal to the
                // Alternative of some result's name.
                if (!item.alternatives.Any(x=>result.Any(y=> y.Name.Alternative == x.Nr)))
                {
                    alternativeList.Remove(item);
                }
            }
            var periods = istjahre.Items.Union(planungen[num].Items);
            // With no snapshots at all, the periodicity list is left untouched. Otherwise a
            // periodicity is removed when its Value does not parse to a month count found in the
            // snapshots; an unparsable Value counts as 0.
            if (periods.Any())
            {
                foreach (var item in periodicityList.ToList())
                {
                    int periodVal = 0;
                    int.TryParse(item.Value, out periodVal);

                    if (!periods.Any(x=> x.Periodicity.Months == periodVal))
                    {
                        periodicityList.Remove(item);
                    }
                }
            }
        }

        /// <summary>
        /// The sender is expected to be a RadToggleSwitchButton inside a RadComboBox. The flag is
        /// cleared on both the normal and the error path, so later selection changes rebuild again.
        /// </summary>
        private void checkAllQuantiles(object sender)
        {
            try
            {
                isAllArtsSelected = true;
                (sender as RadToggleSwitchButton).ParentOfType<RadComboBox>().SelectAll();
                isAllArtsSelected = false;
            }
            catch (Exception ex)
            {
                isAllArtsSelected = false;
                // Errors, including a sender that is not inside a combo box, are reported to the
                // document's error handler instead of being thrown.
                _document.sampleDoc.ErrorHandler.ReportError(ex);
            }
        }
        /// <summary>
        /// Read by uncheckAllQuantiles and filterQuantiles, which do nothing while it is true.
        /// </summary>
        bool artToggleFromCode = false;
        /// <summary>
        /// Clears every selected item of the enclosing combo box; the selection handler then
        /// rebuilds the pivot.
        /// </summary>
        private void uncheckAllQuantiles(object sender)
        {
            if (!artToggleFromCode)
            {
                (sender as RadToggleSwitchButton).ParentOfType<RadComboBox>().UnselectAll();
            }
        }

        /// <summary>
        /// Filters the items of the combo box that holds the sending TextBox. Only the combo named
        /// "position" gets a filter: a case-insensitive substring match on the pair's Key, where
        /// empty text shows everything. Other combos are refreshed with their current filter.
        /// Example: the text "rev" keeps the key "Revenue".
        /// </summary>
        private void filterQuantiles(object sender)
        {
            if (!artToggleFromCode)
            {
                var textbox = sender as TextBox;
                var combobox = textbox.ParentOfType<RadComboBox>();
                if (combobox.Name == "position")
                {
                    combobox.Items.Filter = o => string.IsNullOrEmpty(textbox.Text)
                        ? true
                        : (((KeyValuePair<string, string>)o).Key.ToLower()).Contains(textbox.Text.ToLower())
                            ? true
                            : false;
                }
                combobox.Items.Refresh();
            }
        }

        #region positionTreeMethods

        /// <summary>
        /// Adds the ergebnisList pair whose Key equals the tree item's Name, and the
        /// CollectionChanged handler then rebuilds the pivot. Senders that are not tree items
        /// holding an IDisplayPosition are ignored. If no pair has that Key, First throws.
        /// </summary>
        private void checkPosition(object sender)
        {
            if (sender is RadTreeViewItem tree)
            {
                if (tree.Item is IDisplayPosition displayPosition)
                {
                    var positionName = displayPosition.Name;
                    selectedErgebnis.Add(ergebnisList.Where(item => item.Key == positionName).First());
                }
            }
        }

        private void unCheckPosition(object sender)
        {
            if (sender is RadTreeViewItem tree)
            {
                if (tree.Item is IDisplayPosition displayPosition)
                {
                    var positionName = displayPosition.Name;
                    // The pivot is rebuilt here after the removal.
                    selectedErgebnis.Remove(ergebnisList.Where(item => item.Key == positionName).First());
                    setPivotGridData();
                }
            }
        }

        /// <summary>
        /// Expects a Grid whose first child is a Grid with the search TextBox at index 1, and whose
        /// second child is the RadTreeView. Non-empty text replaces the tree with a flat list of
        /// matching positions, each marked Ignore = true like listed positions in GetPositionsTree.
        /// Empty text restores the full tree.
        /// </summary>
        private void searchPositionTree(object sender)
        {
            if (sender is Grid grid)
            {
                var textbox = ((grid.Children[0] as Grid).Children[1] as TextBox);
                var tree = (((grid as Grid).Children[1] as RadTreeView));
                var filtertext = textbox.Text.ToLower();
                if (!string.IsNullOrEmpty(filtertext))
                {
                    IList<IDisplayPosition> Itemsource = new List<IDisplayPosition>();
                    var items = ergebnisList.Where(x => x.Key.ToLower().Contains(filtertext)).ToList();
                    foreach (var item in items)
                    {
                        var displayPosition = new DisplayPosition(item.Key, item.Value);
                        displayPosition.Ignore = true;
                        Itemsource.Add(displayPosition);
                    }
                    tree.ItemsSource = Itemsource;
                }
                else
                    tree.ItemsSource = GetPositionsTree(_document.sampleDoc.SupportedPositions);
            }
        }

        #endregion

        /// <summary>
        /// Does nothing until all five selections exist. A full rebuild visits every art in
        /// artList, not only the selected ones, so IsEnabled is recomputed for every art.
        /// setPlanItems and setArtItems still add rows only for selected arts, or for all arts when
        /// none is selected.
        /// </summary>
        private void setPivotGridData(bool updateAll = true)
        {
            if (selectedAlternatives != null && selectedErgebnis != null && selectedPeriodicity != null && selectedResultArt != null && selectedPeriod != null)
            {
                findingSeries = new ObservableCollection<FindingsDataDto>();
                var positions = selectedErgebnis.Count() > 0 ? selectedErgebnis : ergebnisList;
                var resultArts = selectedResultArt.Count() > 0 ? selectedResultArt : artList;
                var Periodicity = selectedPeriodicity.Count() > 0 ? selectedPeriodicity : periodicityList;
                var alternatives = selectedAlternatives.Count() > 0 ? selectedAlternatives : alternativeList;
                // IsEnabled is reset first. On a full rebuild the row builders enable the arts
                // that have data; on a period-only update the loop further down does.
                foreach (var art in artList)
                {
                    art.IsEnabled = false;
                }
                if (updateAll)
                {
                    foreach (var position in positions)
                    {
                        foreach (ResultArtListDto resultArt in artList)
                        {
                            foreach (var Period in Periodicity)
                            {
                                foreach (Alternatives alternative in alternatives)
                                {
                                    addPivotItem(position, resultArt, Period, alternative);
                                }
                            }
                        }
                    }
                    // Assigning a new collection through the setter raises findingSeries once the
                    // rows are complete, and the binding passes the new instance to the pivot.
                    findingSeries = new ObservableCollection<FindingsDataDto>(findingSeries.ToList());

                    // Produces one pair per distinct period string, with Key and Value both
                    // holding the period text formatted as d-M-yyyy.
                    IEnumerable<string> periodNames = findingSeries.Select(item => item.Period).ToList().Distinct();
                    PeriodList = new ObservableCollection<KeyValuePair<string, string>>(periodNames.Zip(periodNames, (x, y) => new KeyValuePair<string, string>(x, y)).ToList());
                    // The handler is detached while clearing, so Clear does not go through the
                    // selectedPeriod setter and filter the data in the middle of a rebuild. After
                    // a full rebuild, no period is selected.
                    if (selectedPeriod.Count() > 0)
                    {
                        selectedPeriod.CollectionChanged -= selectedPeriod_CollectionChanged;
                        selectedPeriod.Clear();
                        selectedPeriod.CollectionChanged += selectedPeriod_CollectionChanged;
                    }
                    updateFieldList(positions, resultArts, Periodicity, alternatives, PeriodList);

                    // Caches the complete rows so a later period change can filter them without
                    // rebuilding.
                    findingsAllData = findingSeries.ToList();    
                }
                else
                {
                    // Period-only path: filters the cached rows by the selected periods, or keeps
                    // all of them when none is selected. It then regroups the pivot and enables
                    // only the arts that still have rows.
                    var period = selectedPeriod.Count() > 0 ? selectedPeriod : PeriodList;
                    
                    if (findingsAllData != null)
                    {
                        findingSeries = new ObservableCollection<FindingsDataDto>(findingsAllData.Where(item => period.Any(x => x.Key == item.Period)).ToList());
                        
                        updateFieldList(positions, resultArts, Periodicity, alternatives, period);
                        foreach (ResultArtListDto art in artList)
                        {
                            if (findingSeries.Any(item => item.ResultArt == art.Key))
                            {
                                art.IsEnabled = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Complete rows of the last full rebuild. It stays null until the first one, so a
        /// period-only update before then has nothing to filter.
        /// </summary>
        List<FindingsDataDto> findingsAllData;

        /// <summary>
        /// Turns each dimension with more than one value into a pivot grouping: ResultArt and
        /// Position on rows, Periodicity, Alternative and Period on columns. Each single value goes
        /// into filteredLabel instead. If any collection is empty or there is no provider, the
        /// previous groupings and label stay.
        /// </summary>
        private void updateFieldList(ObservableCollection<KeyValuePair<string, string>> positions, ObservableCollection<ResultArtListDto> resultArts, ObservableCollection<KeyValuePair<string, string>> Periodicity, ObservableCollection<Alternatives> alternatives,ObservableCollection<KeyValuePair<string, string>> period)
        {
            if (findingLocalDataProvider != null && resultArts.Any() && positions.Any() && Periodicity.Any() && alternatives.Any() && period.Any())
            {
                filteredLabel = "";
                findingLocalDataProvider.RowGroupDescriptions.Clear();
                findingLocalDataProvider.ColumnGroupDescriptions.Clear();
                if (resultArts.Count() > 1)
                    findingLocalDataProvider.RowGroupDescriptions.Add(new PropertyGroupDescription() { PropertyName = "ResultArt" });
                else
                    filteredLabel += resultArts.First().Key + ", ";
                // The position is prepended, so the label reads position first. Example with one
                // position P, one art A, one periodicity Y and several alternatives and periods:
                // the label grows from "A, " to "P, A, " and then to "P, A, Y, ".
                if (positions.Count() > 1)
                    findingLocalDataProvider.RowGroupDescriptions.Add(new PropertyGroupDescription() { PropertyName = "Position" });
                else
                    filteredLabel = positions.First().Key + ", " + filteredLabel;
                if (Periodicity.Count() > 1)
                    findingLocalDataProvider.ColumnGroupDescriptions.Add(new PropertyGroupDescription() { PropertyName = "Periodicity" });
                else
                    filteredLabel += Periodicity.First().Key + ", ";
                if (alternatives.Count() > 1)
                    findingLocalDataProvider.ColumnGroupDescriptions.Add(new PropertyGroupDescription() { PropertyName = "Alternative" });
                else
                    filteredLabel += alternatives.First().Key + ", ";
                if (period.Count() > 1)
                    findingLocalDataProvider.ColumnGroupDescriptions.Add(new PropertyGroupDescription() { PropertyName = "Period", SortOrder = SortOrder.None });
                else
                    filteredLabel += period.First().Key + ", ";
                // Drops the trailing comma and space, so "P, A, Y, " becomes "P, A, Y".
                if (filteredLabel != "")
                    filteredLabel = filteredLabel.Substring(0, filteredLabel.Length - 2);

            }
        }
        /// <summary>
        /// Arts of type "planw" read plain snapshots; every other type reads historical snapshots
        /// and simulation results.
        /// </summary>
        private void addPivotItem(KeyValuePair<string, string> position, ResultArtListDto resultArt, KeyValuePair<string, string> Periodicity, Alternatives alternative)
        {
            if (resultArt.Value.type == "planw")
            {
                setPlanItems(position, resultArt, Periodicity, alternative);
            }
            else
            {
                setArtItems(position, resultArt, Periodicity, alternative);
            }
        }
        /// <summary>
        /// Adds one row per snapshot, taken from istjahre and the first planning set, whose
        /// periodicity matches the parsed month count. A Periodicity.Value that does not parse
        /// gives 0 months, and any value other than 1 is labelled Year.
        /// </summary>
        private void setPlanItems(KeyValuePair<string, string> position, ResultArtListDto resultArt, KeyValuePair<string, string> Periodicity, Alternatives alternative)
        {
            var resultArts = selectedResultArt.Count() > 0 ? selectedResultArt : artList;
            int periodVal = 0;
            int.TryParse(Periodicity.Value, out periodVal);
            var ansatzItem = alternative.alternatives.Where(f => f.Periodicity.Months == periodVal).FirstOrDefault<AlternativeDefinition>();
            bool periodIsYear = periodVal != 1;
            IReadonlySnapshots istjahre = _document.istjahre;
            IReadonlySnapshots[] IReadonlySnapshots = _document.planungen;
            int num = 0;
            if (num < 0 || num >= IReadonlySnapshots.Length)
                num = 0;
            IEnumerable<IReadonlySnapshot> items = istjahre.Items.Union(IReadonlySnapshots[num].Items);
            if (items != null && items.Any())
            {
                // A key of exactly two space-separated words shows only its first word as
                // Position; other keys show in full. Example: "X 1" becomes "X", while "X Y Z"
                // stays whole.
                string[] strArray = position.Key.Split(new char[1] { ' ' });
                items = items.Where(x => x.Periodicity.Months == periodVal);
                foreach (var planung in items)
                {
                    var item = new FindingsDataDto() { ResultArt = resultArt.Key, Alternative = alternative.Key, 
                        Periodicity = periodIsYear ? "Year" : "Month",
                        Position = (strArray != null && strArray.Length == 2) ? strArray[0] : position.Key,
                        Period = planung.TimeStamp.ToString("d-M-yyyy"),
                        Value = planung.HasMember<double>(position.Key) ? planung[position.Key] : double.NaN
                    };
                    // Entries whose value is NaN are dropped, and they do not mark the
                    // art as having data.
                    if (!double.IsNaN(item.Value))
                    {
                        resultArt.IsEnabled = true;
                        // IsEnabled is set for any art that has data, but rows are added only for
                        // arts in the current selection, or for all arts when none is selected.
                        if (resultArts.Contains(resultArt))
                            findingSeries.Add(item);
                    }
                }
            }
        }

        /// <summary>
        /// Adds rows only when istjahre has at least one snapshot and its first snapshot has a
        /// member named by the position key; otherwise nothing is added. Historical rows come
        /// first, then one row per simulated period from the findings.
        /// </summary>
        private void setArtItems(KeyValuePair<string, string> position, ResultArtListDto resultArt, KeyValuePair<string, string> period, Alternatives alternative)
        {
            var resultArts = selectedResultArt.Count() > 0 ? selectedResultArt : artList;
            int periodVal = 0;
            int.TryParse(period.Value, out periodVal);
            // An alternative without a definition whose Periodicity.Months equals the parsed
            // value yields no items.
            AlternativeDefinition ansatzItem = alternative.alternatives.Where(f => f.Periodicity.Months == periodVal).FirstOrDefault<AlternativeDefinition>();
            if (ansatzItem == null)
                return;
            if (ansatzItem.Nr == 1)
            {
                ansatzItem.Nr = 1;
            }
            bool periodIsYear = periodVal != 1;
            IROFindings findings = _document.sampleDoc.Findings;

            IReadonlySnapshots readonlyIstjahre = _document.istjahre;
            IPeriodLabel period1 = _document.sampleDoc.RPL.Period;
            if (readonlyIstjahre != null && readonlyIstjahre.Length != 0 && readonlyIstjahre[0].GetMemberType(position.Key) != (Type)null)
            {
                string[] strArray = position.Key.Split(new char[1] { ' ' });
                // Historical snapshots are dated before the reference period. With 3 snapshots,
                // indexes 0, 1 and 2 use Date(-3), Date(-2) and Date(-1).
                for (int index = 0; index < readonlyIstjahre.Length; ++index)
                {
                    var item = new FindingsDataDto()
                    {
                        ResultArt = resultArt.Key,
                        Alternative = alternative.Key,
                        Periodicity = periodIsYear ? "Year" : "Month",
                        Position = (strArray != null && strArray.Length == 2) ? strArray[0] : position.Key,
                        Period = period1.Date(index - readonlyIstjahre.Length).ToString("d-M-yyyy"),
                        Value = Helper.InfToNan(readonlyIstjahre[index][position.Key])
                    };
                    if (!double.IsNaN(item.Value))
                    {
                        resultArt.IsEnabled = true;
                        if (resultArts.Contains(resultArt))
                            findingSeries.Add(item);
                    }
                }
                // Simulated periods run from Date(0) to Date(MaxPeriods - 1). A period with no
                // result for this position and alternative definition adds nothing.
                for (int index = 0; index < findings.MaxPeriods; ++index)
                {
                    DateTime timeStamp = period1.Date(index);
                    Evdavik.Sim.Result result = findings.Result[position.Key, index | 0x40000000, ansatzItem.Nr | 0x40000000];
                    if (result != null)
                    {
                        // For "range" arts the row takes the smaller of the quantile values at
                        // lowValue and highValue, so quantiles of 10 and 25 give 10. Other arts
                        // get their value from pivotItemValue.
                        double num = resultArt.Value.type == "range" ? Helper.InfToNan(Math.Min(result.Quantilwert(resultArt.Value.lowValue), result.Quantilwert(resultArt.Value.highValue))) : double.NaN;
                        var item = new FindingsDataDto()
                        {
                            ResultArt = resultArt.Key,
                            Alternative = alternative.Key,
                            Periodicity = periodIsYear ? "Year" : "Month",
                            Position = (strArray != null && strArray.Length == 2) ? strArray[0] : position.Key,
                            Period = timeStamp.ToString("d-M-yyyy"),
                            Value = resultArt.Value.type == "range" ? num : pivotItemValue(resultArt, result)
                        };
                        if (!double.IsNaN(item.Value))
                        {
                            resultArt.IsEnabled = true;
                            if (resultArts.Contains(resultArt))
                                findingSeries.Add(item);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// "wert" takes the quantile at the art's value and "cvar" the CVar at it. "range" gives
        /// NaN here because the caller computes it. Any other type names a public field of Result,
        /// read by reflection and unboxed as double. A type that names no field makes GetField
        /// return null and the call throw, and a field that is not a double makes the cast throw.
        /// </summary>
        private double pivotItemValue(ResultArtListDto art, Result result)
        {
            switch (art.Value.type)
            {
                case "wert": if (result == null) return double.NaN; return Helper.InfToNan(result.Quantilwert(art.Value.value));
                case "cvar": if (result == null) return double.NaN; return Helper.InfToNan(result.CVar(art.Value.value));
                case "range": return double.NaN;
                default: if (result == null) return double.NaN; return Helper.InfToNan((double)result.GetType().GetField(art.Value.type).GetValue(result));
            }
        }
        /// <summary>
        /// Rescales histogram frequencies so each result's middle cluster, at index Length / 2, is
        /// scaled toward the narrowest middle cluster among the results. Only results with a
        /// non-empty histogram are returned, each as a clone.
        /// </summary>
        protected IEnumerable<Evdavik.Sim.Result> UpdateResults(
          IEnumerable<Evdavik.Sim.Result> original)
        {
            List<Evdavik.Sim.Result> resultList = new List<Evdavik.Sim.Result>();
            double narrowestWidth = double.MaxValue;
            Evdavik.Sim.Result narrowest = null;
            foreach (Evdavik.Sim.Result current in original.Where<Evdavik.Sim.Result>(x => x.Histogram != null && x.Histogram.cluster.Any<histogramcluster>()))
            {
                histogramcluster histogramcluster = current.Histogram.cluster[current.Histogram.cluster.Length / 2];
                float middleWidth = histogramcluster.upperlimit - histogramcluster.lowerlimit;
                if (middleWidth < narrowestWidth)
                {
                    narrowestWidth = middleWidth;
                    narrowest = current;
                }
            }
            // A narrowest width of zero or less returns the input unchanged. When no result has a
            // histogram, narrowestWidth stays MaxValue and the returned list is empty.
            if (narrowestWidth <= 0.0)
                return original;
            foreach (Evdavik.Sim.Result current in original.Where<Evdavik.Sim.Result>(x => x.Histogram != null && x.Histogram.cluster.Any<histogramcluster>()))
            {
                Evdavik.Sim.Result clone = current.Clone(current.Name);
                resultList.Add(clone);
                if (current != narrowest)
                {
                    histogramcluster middleCluster = clone.Histogram.cluster[current.Histogram.cluster.Length / 2];
                    // Example: a narrowest middle width of 2 and a middle width of 4 here give a
                    // factor of 0.5, halving each cluster's frequence. The narrowest result's
                    // clone is left unscaled.
                    float factor = (float)(narrowestWidth / (middleCluster.upperlimit - middleCluster.lowerlimit));
                    foreach (histogramcluster cluster in clone.Histogram.cluster)
                        cluster.frequence *= factor;
                }
            }
            return resultList;
        }
        /// <summary>
        /// Copies the position hierarchy, keeping only the branches that lead to a position in
        /// ergebnisList. Children are processed before their parent decides whether to keep itself,
        /// so pruning works bottom-up. Cast throws if any item is not a DisplayPosition.
        /// </summary>
        public IList<IDisplayPosition> GetPositionsTree(IList<IDisplayPosition> oldPositions)
        {
            IList<IDisplayPosition> newPositions = new List<IDisplayPosition>();
            foreach (DisplayPosition item in oldPositions.Cast<DisplayPosition>().ToList())
            {
                DisplayPosition tree = new DisplayPosition(item.Name, item.Label);
                tree.Ignore = false;
                if (item.Children.Count() > 0)
                {
                    tree.AddChildren(GetPositionsTree(item.Children.ToList()));
                }
                // A node stays when it is itself a listed position or keeps more than one child,
                // and listed positions are marked Ignore = true. An unlisted node with exactly one
                // kept child is replaced by that child, and one with no kept children is dropped.
                // Example: a group G with one listed child C yields C in G's place.
                if ((ergebnisList.Any(x=> x.Key == item.Name) || tree.Children.Count() > 1))
                {
                    
                    newPositions.Add(tree);
                    if (ergebnisList.Any(x => x.Key == item.Name))
                    {
                        tree.Ignore = true;

                    }
                }
                else if (tree.Children.Count() == 1)
                {
                    newPositions.Add(tree.Children.First());
                }
            }
            return newPositions;
        }
    }
}
