/*
 * Builds a histogram comparison chart from the document's findings and keeps named setting sets
 * for it in the document's user settings. Each HistogramSettingsViewModel panel in settingControls
 * picks a result, periods, alternatives, months or years and histogram kinds. setChartParams turns
 * those picks into series, legend items and annotations. setPivotGridData then turns the series it
 * just built into table rows, and savePropertyChanges writes the panels back into the current set,
 * in that order. While updatePropertyChanges is false, as during a reset or while a set is loaded,
 * panel events do nothing and saves are skipped.
 */
using Evdavik.Formatting;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.ChartView;
using ControlsApp.Commands;
using ControlsApp.Models;
using Evdavik.Framework.Infrastructure;
using Evdavik.Framework.Snapshot;
using Evdavik.Sim;
using SimBuisnessLayer;
using Evdavik.Numerics;
using ControlsApp.Extensions;
using Telerik.Windows.Controls.Legend;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Telerik.Windows.Documents.Spreadsheet.Model;
using ControlsApp.UserControls;
using SimBuisnessLayer.RangeCompare.Dto;

namespace ControlsApp.ViewModel
{
    /// <summary>
    /// Raises change notifications through its own PropertyChanged event via OnPropertyChanged.
    /// Most setters only store and notify, but the slider, selectedhistogramType and
    /// CurrentPropertySetValue setters also redraw or reload.
    /// </summary>
    public class HistogramCompareViewModel : BaseViewModel, INotifyPropertyChanged
    {
        private ObservableCollection<HistogramSettingsViewModel> _settingControls;
        private HistogramSettingsViewModel _selectedControl;
        private bool _isRemoveVisible;
        private double _slider;
        private ObservableCollection<HistogramSeriesDto> _histogramSeries;
        private INumberFormat<double> _xAxisLblFormat;
        /// <summary>
        /// Replaced with a new collection on every setChartParams call, then filled by
        /// setLegendItems with one entry per density or distribution series.
        /// </summary>
        LegendItemCollection _legendItems = new LegendItemCollection();
        /// <summary>
        /// Axis bounds recomputed by updateChartBeforeRender after each redraw. When no series
        /// exist they keep their previous values.
        /// </summary>
        double _minFrequency, _maxFrequency, _minCategory, _maxCategory;
        ObservableCollection<KeyValuePair<string, Type>> _histogramTypeList = new ObservableCollection<KeyValuePair<string, Type>>();
        private KeyValuePair<string, Type> _selectedhistogramType;
        /// <summary>
        /// Secondary vertical axis shared by every distribution series; density series leave
        /// VerticalAxis null. Its fixed range and percent labels are set once in setDefaultAxis.
        /// </summary>
        LinearAxis LinearAxis = new LinearAxis();
        double _scaleBreakValue;
        double _seriesMax;
        bool _isScaleBreak;
        /// <summary>
        /// Vertical offset given to the annotations of one month or year entry. setAnnotaionsItems
        /// resets it to 0 while no annotation has been added in the current redraw and raises it by
        /// 100 on each later call.
        /// </summary>
        int annotationOffset;

        private bool isScrollBarVisible = true;
        ObservableCollection<HistogramAnnotations> _histogramAnnotations = new ObservableCollection<HistogramAnnotations>();
        private bool isExportOptionVisible;
        /// <summary>
        /// Key under which the whole list of sets and the index of the current one are stored in
        /// the document's user settings.
        /// </summary>
        private static readonly UserSettingKey<PropertySet<HistogramSettings>> SettingsKey = "HistogramPropertySets";
        #region Properties
        private DocEnvironment _document;
        /// <summary>
        /// Backing store for histogramChartDataTable; that property raises no change notification
        /// when set.
        /// </summary>
        private DataTable _dataTable { get; set; }
        public ObservableCollection<HistogramPivotItem> HistogramPivotSeries
        {
            get
            {
                return _histogramPivotSeries;
            }
            set
            {
                _histogramPivotSeries = value;
                OnPropertyChanged("HistogramPivotSeries");
            }
        }

        public ObservableCollection<HistogramSettingsViewModel> settingControls
        {
            get
            {
                return _settingControls;
            }
            set
            {
                _settingControls = value;
                OnPropertyChanged("settingControls");
            }
        }

        public HistogramSettingsViewModel selectedControl
        {
            get
            {
                return _selectedControl;
            }
            set
            {
                _selectedControl = value;
                OnPropertyChanged("selectedControl");
            }
        }

        public bool isRemoveVisible
        {
            get
            {
                return _isRemoveVisible;
            }
            set
            {
                _isRemoveVisible = value;
                OnPropertyChanged("isRemoveVisible");
            }
        }
        /// <summary>
        /// Transparency value stored in each set as Transparenz. Every assignment redraws, rebuilds
        /// the pivot rows and saves. During construction no panel exists yet and PropertySetList is
        /// still null, so that first redraw builds no series and the save is skipped.
        /// </summary>
        public double slider
        {
            get
            {
                return _slider;
            }
            set
            {
                _slider = value;
                OnPropertyChanged("slider");
                setChartParams();
                setPivotGridData();
                savePropertyChanges();
            }
        }
        public ObservableCollection<HistogramSeriesDto> histogramSeries
        {
            get
            {
                return _histogramSeries;
            }
            set
            {
                _histogramSeries = value;
                OnPropertyChanged("histogramSeries");
            }
        }
        public INumberFormat<double> xAxisLblFormat
        {
            get
            {
                return _xAxisLblFormat;
            }
            set
            {
                _xAxisLblFormat = value;
                OnPropertyChanged("xAxisLblFormat");
            }
        }
        public double minFrequency
        {
            get
            {
                return _minFrequency;
            }
            set
            {
                _minFrequency = value;
                OnPropertyChanged(nameof(minFrequency));
            }
        }

        public double maxFrequency
        {
            get
            {
                return _maxFrequency;
            }
            set
            {
                _maxFrequency = value;
                OnPropertyChanged(nameof(maxFrequency));
            }
        }

        public double minCategory
        {
            get
            {
                return _minCategory;
            }
            set
            {
                _minCategory = value;
                OnPropertyChanged(nameof(minCategory));
            }
        }

        public double maxCategory
        {
            get
            {
                return _maxCategory;
            }
            set
            {
                _maxCategory = value;
                OnPropertyChanged(nameof(maxCategory));
            }
        }
        public LegendItemCollection legendItems
        {
            get => _legendItems;
            set
            {
                _legendItems = value;
                OnPropertyChanged(nameof(legendItems));
            }
        }

        public ObservableCollection<KeyValuePair<string, Type>> histogramTypeList
        {
            get => _histogramTypeList;
            set
            {
                _histogramTypeList = value;
                OnPropertyChanged(nameof(histogramTypeList));
            }
        }

        /// <summary>
        /// Key is the label shown for the chart style and Value the Telerik series type that
        /// density series are drawn with. Distribution series always use ScatterLineSeries. Like
        /// slider, every assignment redraws, rebuilds the pivot rows and saves.
        /// </summary>
        public KeyValuePair<string, Type> selectedhistogramType
        {
            get
            {
                return _selectedhistogramType;
            }
            set
            {
                _selectedhistogramType = value;
                OnPropertyChanged(nameof(selectedhistogramType));
                setChartParams();
                setPivotGridData();
                savePropertyChanges();
            }
        }

        public double scaleBreakValue
        {
            get
            {
                return _scaleBreakValue;
            }
            set
            {
                _scaleBreakValue = value;
                OnPropertyChanged(nameof(scaleBreakValue));
            }
        }
        /// <summary>
        /// Largest density frequency found by updateChartBeforeRender, kept apart from maxFrequency
        /// so the two can be compared when deciding on a scale break.
        /// </summary>
        public double seriesMax
        {
            get
            {
                return _seriesMax;
            }
            set
            {
                _seriesMax = value;
                OnPropertyChanged(nameof(seriesMax));
            }
        }

        public bool isScaleBreak
        {
            get
            {
                return _isScaleBreak;
            }
            set
            {
                _isScaleBreak = value;
                OnPropertyChanged(nameof(isScaleBreak));
            }
        }


        public ObservableCollection<HistogramAnnotations> histogramAnnotations
        {
            get => _histogramAnnotations;
            set
            {
                _histogramAnnotations = value;
                OnPropertyChanged(nameof(histogramAnnotations));
            }
        }

        public bool IsScrollBarVisible
        {
            get => isScrollBarVisible;
            set
            {
                isScrollBarVisible = value;
                OnPropertyChanged(nameof(IsScrollBarVisible));
            }
        }
        public bool IsExportOptionVisible
        {
            get => isExportOptionVisible;
            set
            {
                isExportOptionVisible = value;
                OnPropertyChanged(nameof(IsExportOptionVisible));
            }
        }

        public DataTable histogramChartDataTable
        {
            get => _dataTable;
            set => _dataTable = value;
        }

        private ObservableCollection<HistogramSettings> _propertySetList;

        public ObservableCollection<HistogramSettings> PropertySetList
        {
            get { return _propertySetList; }
            set
            {
                _propertySetList = value;
                OnPropertyChanged("PropertySetList");
            }
        }
        private HistogramSettings _currentpropertySetValue;
        /// <summary>
        /// A non-null value reloads every panel from that set through updateSettings. Callers
        /// assign null first and then the set, which raises a notification for null and skips
        /// updateSettings, before the real value is loaded.
        /// </summary>
        public HistogramSettings CurrentPropertySetValue
        {
            get { return _currentpropertySetValue; }
            set
            {
                _currentpropertySetValue = value;
                OnPropertyChanged("CurrentPropertySetValue");
                if (value != null)
                {
                    updateSettings();
                }
            }
        }
        #endregion
        // INotifyPropertyChanged-Implementation
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        /// <summary>
        /// Any property change on a panel, except IsSettingsVisible compared case-insensitively,
        /// redraws, rebuilds the pivot rows and saves. This happens only while
        /// updatePropertyChanges is true, so rebuilding panels in bulk does not redraw once per
        /// change.
        /// </summary>
        private void ItemPropertyChanged(object sender, PropertyChangedEventArgs propertyChangedEventArgs)
        {
            if (propertyChangedEventArgs != null && propertyChangedEventArgs.PropertyName.ToLower() != "issettingsvisible" && updatePropertyChanges)
            {
                setChartParams();
                setPivotGridData();
                savePropertyChanges();
            }
        }
        #region Commands
        private ICommand _addRangePanelCommand;
        private ICommand _removeRangePanelCommand;
        private ICommand _addPropertySetCommand;
        private ICommand _resetPropertySetCommand;
        private ICommand _deletePropertySetCommand;
        private ICommand _editPropertySetCommand;

        /// <summary>
        /// Each command is created on first access and cached in its field, so bindings always get
        /// the same instance.
        /// </summary>
        public ICommand addRangePanelCommand
        {
            get
            {
                return _addRangePanelCommand ?? (_addRangePanelCommand = new RelayCommand(addResultTypeControl));
            }
        }
        public ICommand removeRangePanelCommand
        {
            get
            {
                return _removeRangePanelCommand ?? (_removeRangePanelCommand = new RelayCommand(removeResultTypeControl));
            }
        }
        public ICommand addPropertySetCommand
        {
            get
            {
                return _addPropertySetCommand ?? (_addPropertySetCommand = new RelayCommand(addPropertySetControl));
            }
        }
        public ICommand resetPropertySetCommand
        {
            get
            {
                return _resetPropertySetCommand ?? (_resetPropertySetCommand = new RelayCommand(resetPropertySetControl));
            }
        }
        /// <summary>
        /// Bound under this spelling, which is the name the view has to use.
        /// </summary>
        public ICommand daletePropertySetCommand
        {
            get
            {
                return _deletePropertySetCommand ?? (_deletePropertySetCommand = new RelayCommand(deletePropertySetControl));
            }
        }
        public ICommand editPropertySetCommand
        {
            get
            {
                return _editPropertySetCommand ?? (_editPropertySetCommand = new RelayCommand(editPropertySetControl));
            }
        }
        #endregion

        #region Bertrieb
        ObservableCollection<HistogramPivotItem> _histogramPivotSeries = new ObservableCollection<HistogramPivotItem>();
        /// <summary>
        /// Cleared by resetPropertySetControl and updateSettings while they rebuild panels. It
        /// blocks ItemPropertyChanged and savePropertyChanges, but not the redraws the slider and
        /// type setters trigger.
        /// </summary>
        private bool updatePropertyChanges = true;
        /// <summary>
        /// The panel list must exist before slider is set, because that setter redraws by iterating
        /// settingControls. The type list must exist before "line" is looked up. The default panel
        /// is added before stored sets are read; loading a set through CurrentPropertySetValue then
        /// replaces it. If the stored definition list is empty, FirstOrDefault gives null and the
        /// default panel stays.
        /// </summary>
        public HistogramCompareViewModel(DocEnvironment doc)
        {
            _document = doc;
            settingControls = new ObservableCollection<HistogramSettingsViewModel>();
            isRemoveVisible = false;
            slider = 1;
            histogramTypeList = GetHistogramTypeList();
            // The ToLower comparison matches the "Line" entry of GetHistogramTypeList. First would
            // throw if that entry were removed.
            selectedhistogramType = histogramTypeList.Where(x => x.Key.ToLower() == "line").First();
            // With only one panel the remove button stays hidden and nothing is saved yet.
            addResultTypeControl(null);

            setDefaultAxis();

            // When sets are stored, the one whose index is stored as Current is loaded, or the
            // first one if that index is out of range.
            PropertySet<HistogramSettings> allPropertySets = _document.sampleDoc.UserSettings.GetValue(SettingsKey, (PropertySet<HistogramSettings>)null);
            if (allPropertySets != null)
            {
                PropertySetList = new ObservableCollection<HistogramSettings>(allPropertySets.Definitions);
                CurrentPropertySetValue = allPropertySets.Current >= 0 && allPropertySets.Current < PropertySetList.Count ? PropertySetList[allPropertySets.Current] : PropertySetList.FirstOrDefault();
            }
            else
            {
                PropertySetList = new ObservableCollection<HistogramSettings>();
            }
        }
        /// <summary>
        /// The new panel is subscribed to ItemPropertyChanged, so its later edits redraw and save.
        /// Adding it does not redraw. The save runs only from the second panel on, and it copies
        /// every panel's selections, including the new one, into the current set.
        /// </summary>
        private void addResultTypeControl(object args)
        {
            HistogramSettingsViewModel resultControl = new HistogramSettingsViewModel(_document);
            settingControls.Add(resultControl);
            resultControl.PropertyChanged += ItemPropertyChanged;
            if (settingControls != null && settingControls.Count > 1)
            {
                isRemoveVisible = true;
                savePropertyChanges();
            }
        }
        /// <summary>
        /// Removes only the last panel; on an empty list LastOrDefault gives null and Remove
        /// changes nothing. The remove button is hidden once a single panel is left. The chart and
        /// stored set are then rebuilt from the remaining panels.
        /// </summary>
        private void removeResultTypeControl(object args)
        {
            settingControls.Remove(settingControls.LastOrDefault());
            if (settingControls.Count() == 1)
            {
                isRemoveVisible = false;
            }
            setChartParams();
            setPivotGridData();
            savePropertyChanges();
        }
        /// <summary>
        /// Names the new set after the current one. Trailing digits are incremented, and a name
        /// without them gets " 2". Example: "Run12" collects "12", i stops at 2, v is 13 and the
        /// name becomes "Run 13". An all-digit name such as "42" gives an empty prefix and " 43".
        /// The first set ever is named "Setting 1".
        /// </summary>
        private void addPropertySetControl(object args)
        {
            string propertySetName = "";
            if (PropertySetList.Count() > 0)
            {
                // Relies on CurrentPropertySetValue being set whenever the list is not empty. The
                // name comes from the current set, not from the last one in the list.
                string input = CurrentPropertySetValue.Name;
                string suffixDigits = "";

                //Iterate backwards from last char to start of string
                //And accumulate trailing digits in suffixDigits
                int i = input.Length - 1;
                for (; i > -1; i--)
                {
                    //stop at the first char that is not a digit
                    if (input[i] > '9' || input[i] < '0')
                        break;

                    suffixDigits = input[i] + suffixDigits;
                }
                int v = suffixDigits != "" ? int.Parse(suffixDigits) + 1 : 2;
                propertySetName = input.Substring(0, i + 1).Trim() + " " + v;
            }
            else
            {
                propertySetName = "Setting 1";
            }
            // The new set records the current transparency and chart type and, per panel, its
            // selections copied into new lists by ToList. Later edits to the panels' collections
            // therefore do not change this snapshot directly.
            HistogramSettings tmpSettingProperty = new HistogramSettings()
            {
                Name = propertySetName,
                Transparenz = slider,
                HistogramType = selectedhistogramType
            };
            foreach (var item in settingControls)
            {
                tmpSettingProperty.Positions.Add(new HistogramPosition()
                {
                    Ergebnis = item.selectedErgebnis,
                    ResultArt = item.selectedResultArt.ToList(),
                    Months = item.selectedMonths.ToList(),
                    Years = item.selectedYears.ToList(),
                    Periodicity = item.selectedPeriods.ToList(),
                    Alternative = item.selectedAlternatives.ToList(),
                    Histograms = item.selectedhistograms.ToList()
                });
            }
            PropertySetList.Add(tmpSettingProperty);
            // Assigning null and then the new set makes it current and reloads the panels from the
            // snapshot just taken through updateSettings.
            CurrentPropertySetValue = null;
            CurrentPropertySetValue = PropertySetList.LastOrDefault();
            // Stored with Current pointing at the new last entry, so the added set is selected
            // when the document is opened again.
            _document.sampleDoc.UserSettings.SetValue(SettingsKey, new PropertySet<HistogramSettings>()
            {
                Current = PropertySetList.Count() - 1,
                Definitions = PropertySetList.ToList()
            });
        }
        /// <summary>
        /// args is the RadComboBoxItem whose Content is the set to delete. Nothing changes unless
        /// the user answers Yes.
        /// </summary>
        private void deletePropertySetControl(object args)
        {
            if (MessageBox.Show("Are you sure?", "Delete Confirmation", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
            {
                HistogramSettings selectedItem = ((RadComboBoxItem)args).Content as HistogramSettings;
                // The index of the current set is taken before removal, and the selection then
                // moves one position back, stopping at 0, when the removed set was at or before
                // it. Example: sets A, B and C with C current select B after C is deleted. After
                // the last set is removed, the panels keep their
                // state and an empty definition list is stored.
                var currentIndex = PropertySetList.IndexOf(CurrentPropertySetValue);
                var removedIndex = PropertySetList.IndexOf(selectedItem);
                PropertySetList.Remove(selectedItem);
                if (PropertySetList.Count() > 0)
                {
                    // Further cases: deleting the first set while it is current leaves
                    // currentIndex at 0, which selects the set that moved into that slot. Deleting
                    // a set after the current one leaves the index unchanged.
                    if (currentIndex > 0 && removedIndex <= currentIndex)
                    {
                        currentIndex--;
                    }
                    CurrentPropertySetValue = null;
                    CurrentPropertySetValue = PropertySetList[currentIndex];
                }
                // When the list became empty, the stored Current is the index the deleted set had
                // before removal.
                _document.sampleDoc.UserSettings.SetValue(SettingsKey, new PropertySet<HistogramSettings>()
                {
                    Current = currentIndex,
                    Definitions = PropertySetList.ToList()
                });
            }
        }
        /// <summary>
        /// Brings the view back to defaults: transparency 1, "Line" type and a single empty panel.
        /// The slider and type setters still redraw while the flag is false, but they do not save.
        /// The final save overwrites the current set with these defaults when sets exist; otherwise
        /// nothing is stored.
        /// </summary>
        private void resetPropertySetControl(object args)
        {
            updatePropertyChanges = false;
            slider = 1;
            selectedhistogramType = histogramTypeList.Where(x => x.Key.ToLower() == "line").First();
            settingControls.Clear();
            HistogramSettingsViewModel resultControl = new HistogramSettingsViewModel(_document);
            settingControls.Add(resultControl);
            resultControl.PropertyChanged += ItemPropertyChanged;
            updatePropertyChanges = true;
            isRemoveVisible = false;
            setChartParams();
            setPivotGridData();
            if (PropertySetList != null && PropertySetList.Count > 0)
            {
                savePropertyChanges();
            }
        }

        /// <summary>
        /// Opens the rename dialog with the set's name and list index. Dialog_Closed is subscribed
        /// before the handler that ends the nested frame, and handlers run in the order they were
        /// added. The rename is therefore applied before PushFrame returns.
        /// </summary>
        private void editPropertySetControl(object args)
        {
            HistogramSettings selectedItem = ((RadComboBoxItem)args).Content as HistogramSettings;
            var dialog = new PropertySetInputUserControl(selectedItem.Name, PropertySetList.IndexOf(selectedItem));
            var frame = new System.Windows.Threading.DispatcherFrame();
            dialog.Closed += Dialog_Closed;
            dialog.Closed += (s, e) => frame.Continue = false;
            dialog.Show();
            // PushFrame pushes a nested message loop on this thread that ends when the dialog
            // closes, so this handler does not return until then. The rename itself is applied in
            // Dialog_Closed.
            System.Windows.Threading.Dispatcher.PushFrame(frame);
        }

        #region setSeries
        /// <summary>
        /// Rebuilds everything the chart binds to. New collections are assigned through the
        /// notifying properties, and if the document has no findings the method stops with those
        /// collections empty. Matching results are rescaled by UpdateResults. Series are then built
        /// panel by panel in settingControls order, so colour indices continue across panels.
        /// Afterwards the axis bounds, label format and export visibility follow.
        /// </summary>
        private void setChartParams()
        {
            #region Reset
            histogramSeries = new ObservableCollection<HistogramSeriesDto>();
            legendItems = new LegendItemCollection();
            histogramAnnotations = new ObservableCollection<HistogramAnnotations>();
            #endregion
            var results = _document.sampleDoc.Findings;
            if (results == null)
                return;
            // A result passes if any panel has the same result key (compared character by
            // character), one of its selected alternatives lists the result's alternative number
            // under a periodicity whose month count as a string equals a selected period value,
            // and the result's period is one of the selected years or months whose show flag is
            // set. Example: a period value "12" matches alternatives with Periodicity.Months of
            // 12.
            var m_results = UpdateResults(results.Result.Where(x => settingControls.Any(f => x.Name.Name.SequenceEqual(f.selectedErgebnis.Key) && f.selectedPeriods.Any(y => f.selectedAlternatives.Any(alt => alt.alternatives.Where(z => (z.Periodicity.Months).ToString() == (y.Value)).Select(e => e.Nr).Contains(x.Name.Alternative))) && ((f.showYears && f.selectedYears != null && f.selectedYears.Any(years => x.Name.Period == years.Value)) || (f.showMonths && f.selectedMonths != null && f.selectedMonths.Any(month => x.Name.Period == month.Value)))))); ;
            foreach (HistogramSettingsViewModel item in settingControls)
            {
                histogramSeries.AddRange(getHistogramSeries(item, m_results));
            }
            updateChartBeforeRender();
            // The x-axis label format follows the first series' ResultPosition, so every series
            // shares the first panel's formatting. When no series exists, null is passed.
            xAxisLblFormat = _document.sampleDoc.RPL.ResultPosition.PositionFormatter(histogramSeries.FirstOrDefault()?.ResultPosition);
            // Export is offered only when at least one series has chart items; no series, or only
            // empty ones, hides it.
            if (histogramSeries.Count > 0)
            {
                if (histogramSeries.Count(x => x.ChartItems.Count > 0) > 0)
                {
                    IsExportOptionVisible = true;
                }
                else
                {
                    IsExportOptionVisible = false;
                }
            }
            else
            {
                IsExportOptionVisible = false;
            }
        }

        /// <summary>
        /// Builds every series for one panel and returns them without touching histogramSeries.
        /// histogramIndex works out to the number of series earlier panels have already added, 0
        /// when none. That number is the colour offset. Nothing is built unless
        /// checkSeriesValidation accepts the panel.
        /// </summary>
        private ObservableCollection<HistogramSeriesDto> getHistogramSeries(HistogramSettingsViewModel histogramSettings, IEnumerable<Result> m_results)
        {
            ObservableCollection<HistogramSeriesDto> histogramCompareList = new ObservableCollection<HistogramSeriesDto>();
            int histogramIndex = histogramSeries.Count() - 1 == -1 ? 0 : histogramSeries.Count();

            // Whether density or distribution series are drawn depends on whether any selected
            // histogram key contains these markers, compared case-insensitively. Both, either or
            // neither may be true.
            var showDichteHistogram = histogramSettings.selectedhistograms.Any(x => x.Key.ToLowerInvariant().Contains("dichte-histogramm"));
            var showVerteilungsHistogramm = histogramSettings.selectedhistograms.Any(x => x.Key.ToLowerInvariant().Contains("verteilungs-histogramm"));
            if (checkSeriesValidation(histogramSettings))
            {
                foreach (var period in histogramSettings.selectedPeriods)
                {
                    int periodVal = 0;
                    // A value that does not parse leaves periodVal at 0, so only an alternative
                    // with a zero-month periodicity could match.
                    int.TryParse(period.Value, out periodVal);
                    foreach (var alternative in histogramSettings.selectedAlternatives)
                    {
                        // Only the first definition of this alternative with the selected
                        // periodicity is used; alternatives without one are skipped for this
                        // period.
                        var alt = alternative.alternatives.Where(f => f.Periodicity.Months == periodVal).FirstOrDefault();
                        if (alt != null)
                        {
                            // A one-month periodicity draws one entry per selected month; every
                            // other periodicity draws one per selected year. The show flag and a
                            // non-empty selection are both required.
                            if (alt.Periodicity.Months == 1)
                            {
                                if (histogramSettings.showMonths && histogramSettings.selectedMonths != null && histogramSettings.selectedMonths.Any())
                                {
                                    foreach (var month in histogramSettings.selectedMonths)
                                    {
                                        setChartItems(month, histogramSettings, m_results, ref histogramCompareList, histogramIndex, showDichteHistogram, showVerteilungsHistogramm, alternative, alt, period.Key, periodVal);
                                    }
                                }
                            }
                            else
                            {
                                if (histogramSettings.showYears && histogramSettings.selectedYears != null && histogramSettings.selectedYears.Any())
                                {
                                    foreach (var year in histogramSettings.selectedYears)
                                    {
                                        setChartItems(year, histogramSettings, m_results, ref histogramCompareList, histogramIndex, showDichteHistogram, showVerteilungsHistogramm, alternative, alt, period.Key, periodVal);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return histogramCompareList;
        }
        /// <summary>
        /// Accepts a panel only when the document has findings, a result is selected with a
        /// non-null Value, and Helper.IsObservableCollection accepts the selected periods and
        /// alternatives. It must also accept the months when showMonths is set, or the years when
        /// showYears is set.
        /// </summary>
        private bool checkSeriesValidation(HistogramSettingsViewModel histogramSettings)
        {
            bool isValid = false;
            if (_document?.sampleDoc?.Findings == null)
            {
                return false;
            }
            if (histogramSettings.selectedErgebnis.Value != null && Helper.IsObservableCollection(histogramSettings.selectedPeriods))
            {
                if (Helper.IsObservableCollection(histogramSettings.selectedAlternatives) && ((histogramSettings.showMonths && Helper.IsObservableCollection(histogramSettings.selectedMonths)) || (histogramSettings.showYears && Helper.IsObservableCollection(histogramSettings.selectedYears))))
                {
                    isValid = true;
                }
            }

            return isValid;
        }

        /// <summary>
        /// Rescales every result's frequencies to one common class width so that densities from
        /// differently binned results can be compared. Each histogram's width is taken from its
        /// middle class (index Length/2, e.g. index 3 of 7 classes). The narrowest such width wins.
        /// Example: a narrowest width of 2 and another result's
        /// width of 5 give a factor of 0.4, so a frequency of 10 becomes 4.
        /// </summary>
        protected IEnumerable<Result> UpdateResults(IEnumerable<Result> original)
        {
            var adapted = new List<Result>();
            // die Verteilungen werden entsprechend der mittleren Breite ihrer Grauklassen korrigiert
            double minHistClassWidth = double.MaxValue;
            Result minHistClassWidthResult = null;
            // First pass: finds the narrowest middle-class width and remembers the first result
            // that has it. Results without a histogram or with no classes are ignored here.
            foreach (var result in original.Where(x => x.Histogram != null && x.Histogram.cluster.Length > 0))
            {
                var cluster = result.Histogram.cluster[result.Histogram.cluster.Length / 2];
                float grayClassWidth = cluster.upperlimit - cluster.lowerlimit;
                if (grayClassWidth < minHistClassWidth)
                {
                    minHistClassWidth = grayClassWidth;
                    minHistClassWidthResult = result;
                }
            }
            // A narrowest width of zero or less returns the input unchanged. Without it the
            // factors computed below would be zero or negative.
            if (minHistClassWidth <= 0)
                return original;
            // Only results with a non-empty histogram are copied into the returned list, so
            // results without one drop out whenever rescaling takes place. If none has a
            // histogram, the list is empty.
            foreach (var result in original.Where(x => x.Histogram != null && x.Histogram.cluster.Length > 0))
            {
                Result res = result.Clone(result.Name);
                adapted.Add(res); // Immer hinzufügen, auch wenn es eine andere Korrektur gibt.
                // Only the first result with the narrowest width keeps its frequencies. Others
                // with the same width get a factor of 1.
                if (result != minHistClassWidthResult)
                {
                    var clusterResult = res.Histogram.cluster[result.Histogram.cluster.Length / 2];
                    float klassenBreitenFaktor = (float)(minHistClassWidth / (clusterResult.upperlimit - clusterResult.lowerlimit));
                    foreach (var cluster in res.Histogram.cluster)
                        cluster.frequence *= klassenBreitenFaktor;
                }
            }

            return adapted;
        }

        /// <summary>
        /// Adds the series for one month or year entry to the panel's list. The colour index is the
        /// number of series already in that list plus the offset from earlier panels. Example:
        /// offset 2 and one series already built gives colour 3 for density and 4 for distribution.
        /// The annotations for this entry use the density colour even when only the distribution
        /// series is shown.
        /// </summary>
        private void setChartItems(KeyValuePair<string, int> pair, HistogramSettingsViewModel histogramSettings, IEnumerable<Result> m_results, ref ObservableCollection<HistogramSeriesDto> histogramCompareList, int index, bool showDichteHistogram, bool showVerteilungsHistogramm, Alternatives alternative, AlternativeDefinition alt, string Period, int periodVal)
        {
            var histogramIndex = histogramCompareList.Count() + index;
            histogramIndex = histogramIndex - 1 == -1 ? 0 : histogramIndex;
            var colorBrush = new SolidColorBrush(Helper.getColor(histogramIndex));
            string altKeyName = string.Format("{0} {1}", "monthly", alternative.Key);
            //dichte Histogram Series
            if (showDichteHistogram)
            {
                histogramCompareList.Add(addHistogramSeries(histogramSettings.selectedErgebnis.Key, "Histogram", true, selectedhistogramType.Value, colorBrush, m_results, pair, alt, alternative.Key));
                setLegendItems(histogramSettings.selectedErgebnis.Key, true, colorBrush, Period, altKeyName);
            }
            //verteilung Histogram Series
            if (showVerteilungsHistogramm)
            {
                histogramIndex = histogramIndex + 1;

                SolidColorBrush scatterLineColorBrush = new SolidColorBrush(Helper.getColor(histogramIndex));
                histogramCompareList.Add(addHistogramSeries(histogramSettings.selectedErgebnis.Key, "Distribution", false, typeof(ScatterLineSeries), scatterLineColorBrush, m_results, pair, alt, alternative.Key));
                setLegendItems(histogramSettings.selectedErgebnis.Key, false, scatterLineColorBrush, Period, altKeyName);
            }
            //Annotations
            setAnnotaionsItems(histogramSettings, colorBrush, m_results, pair.Value, alt.Nr, periodVal);
        }

        /// <summary>
        /// Builds one series. ResultPosition is "result key, space, period key", which
        /// setPivotGridData later splits on spaces. Density items come from the rescaled m_results.
        /// Distribution items come from the unscaled Findings.Result indexer, with the period and
        /// alternative numbers each OR'ed with the same constant. IsYearly is false only for a
        /// one-month periodicity. Distribution series are plotted on the shared percent axis.
        /// </summary>
        private HistogramSeriesDto addHistogramSeries(string Result, string Name, bool isHistogram, Type seriesType, SolidColorBrush color, IEnumerable<Result> m_results, KeyValuePair<string, int> period,
            AlternativeDefinition alternative, string altName)
        {
            HistogramSeriesDto seriesItem = new HistogramSeriesDto
            {
                Name = Name,
                Type = seriesType,
                Color = color,
                ResultPosition = $"{Result} {period.Key}"
            };
            seriesItem.ChartItems = isHistogram ? setHistogramItems(Result, color, m_results, period.Value, alternative.Nr, ref seriesItem) : setKumulativeItems(_document.sampleDoc.Findings.Result[Result, period.Value | 1073741824, alternative.Nr | 1073741824]);
            seriesItem.VerticalAxis = isHistogram ? null : LinearAxis;
            seriesItem.SeriesIcon = setSeriesIcon(Name);
            seriesItem.Alternativ = altName;
            seriesItem.IsYearly = alternative.Periodicity.Months == 1 ? false : true;
            seriesItem.Cumulative = isHistogram ? "" : "Cum";
            return seriesItem;
        }

        /// <summary>
        /// Uses the first result whose name matches case-insensitively and whose period and
        /// alternative pass Helper.Compare. The list stays empty when no result matches, when its
        /// mw is NaN or infinite, or when no class is a valid interval. Each valid class becomes
        /// one item placed at its midpoint. Example: limits 10 and 20 give category 15 with the
        /// class frequency as value.
        /// </summary>
        private ObservableCollection<HistogramChartItem> setHistogramItems(string Result, SolidColorBrush colorBrush, IEnumerable<Result> m_results, int period, int alternative, ref HistogramSeriesDto histogramSeries)
        {
            var listResult = new ObservableCollection<HistogramChartItem>();
            var result = m_results.Where(x =>
            {
                if (x.Name.Name.Equals(Result, StringComparison.OrdinalIgnoreCase))
                    if (Helper.Compare(x.Name.Period, period))
                        return Helper.Compare(x.Name.Alternative, alternative);

                return false;
            }).FirstOrDefault();

            if (result != null)
            {
                if (result.mw.IsNaNOrInfinity() || result.Histogram.cluster.All(x => !x.IsValidInterval))
                {
                    return listResult;
                }
                double scaleFactor = result.Histogram.cluster.Min(x => x.frequence);
                foreach (var histogramItem in result.Histogram.cluster)
                {
                    if (histogramItem.IsValidInterval)
                    {
                        listResult.Add(new HistogramChartItem
                        {
                            Category = (histogramItem.upperlimit + histogramItem.lowerlimit) / 2d,
                            Value = histogramItem.frequence,
                            lowerLimit = histogramItem.lowerlimit,
                            upperLimit = histogramItem.upperlimit,
                            Color = colorBrush
                        });
                    }
                }
            }
            return listResult;

        }

        /// <summary>
        /// Produces a running total of class frequencies at each class midpoint, skipping classes
        /// whose frequency or limits are not numbers. Example: frequencies 0.2, 0.5 and 0.3 give
        /// 0.2, 0.7 and 1.0. A missing histogram or one with a single class gives an empty list.
        /// Once the running total becomes infinite, that point and every later one are NaN.
        /// </summary>
        private ObservableCollection<HistogramChartItem> setKumulativeItems(Result result)
        {
            ObservableCollection<HistogramChartItem> returnVal = new ObservableCollection<HistogramChartItem>();
            var field = result?.Histogram?.cluster;
            if (field == null)
            {
                return returnVal;
            }

            if (field.Length > 1)
            {
                double r = 0.0;
                foreach (var histogramItem in field)
                {
                    if (histogramItem.frequence.IsNumber() && histogramItem.lowerlimit.IsNumber() && histogramItem.upperlimit.IsNumber())
                    {
                        r += histogramItem.frequence;
                        returnVal.Add(new HistogramChartItem
                        {
                            Category = (histogramItem.lowerlimit + histogramItem.upperlimit) / 2d,
                            Value = double.IsInfinity(r) ? double.NaN : r
                        });
                    }
                }
            }
            return returnVal;
        }
        /// <summary>
        /// The legend title is the result key and period on one line and the alternative label on
        /// the next. Distribution entries take the "lineGeometry" resource as their marker; if that
        /// resource is not a RectangleGeometry, the as cast leaves MarkerGeometry null.
        /// </summary>
        private void setLegendItems(string Result, bool isHistogram, SolidColorBrush colorBrush, string period, string altName)
        {
            LegendItem my_Legend_item = new LegendItem();
            my_Legend_item.Title = $"{Result} {period} {Environment.NewLine + altName}";
            my_Legend_item.MarkerFill = colorBrush;
            if (!isHistogram)
            {
                ComponentResources lineGeometry = new ComponentResources();
                my_Legend_item.MarkerGeometry = lineGeometry["lineGeometry"] as RectangleGeometry;
            }
            legendItems.Add(my_Legend_item);
        }
        #endregion

        #region Annotations
        /// <summary>
        /// Called once per month or year entry. Every annotation kind in the panel's artList is
        /// first disabled, then recomputed against the same result that setHistogramItems matches.
        /// A kind is re-enabled when its value is not NaN, and drawn only when the panel also has
        /// it selected. Because each entry overwrites IsEnabled, the last entry processed decides
        /// the final state.
        /// </summary>
        private void setAnnotaionsItems(HistogramSettingsViewModel histogramSettings, SolidColorBrush colorBrush, IEnumerable<Result> m_results, int period, int alternative, int periodVal)
        {
            annotationOffset = histogramAnnotations.Any() ? annotationOffset + 100 : 0;
            foreach (var artItem in histogramSettings.artList)
            {
                artItem.IsEnabled = false;
                HistogramAnnotations histogramAnnotationsItem = new HistogramAnnotations();
                var result = m_results.Where(x =>
                {
                    if (x.Name.Name.Equals(histogramSettings.selectedErgebnis.Key, StringComparison.OrdinalIgnoreCase))
                        if (Helper.Compare(x.Name.Period, period))
                            return Helper.Compare(x.Name.Alternative, alternative);

                    return false;
                }).FirstOrDefault();
                if (result != null)
                {
                    var formater = _document.sampleDoc.RPL.ResultPosition.PositionFormatter(histogramSettings.selectedErgebnis.Key);
                    histogramAnnotationsItem.Color = colorBrush;
                    // Each kind sets Value and Label, except "range", which sets LowValue,
                    // HighValue and a plot-band type instead.
                    switch (artItem.Value.type)
                    {
                        case "wert":
                            histogramAnnotationsItem.Value = Helper.InfToNan(result.Quantilwert(artItem.Value.value));
                            histogramAnnotationsItem.Label = string.Format("{0} {1}", "Quantil", Environment.NewLine + formater.Format(histogramAnnotationsItem.Value));
                            break;

                        case "range":
                            // Taking Min and Max of both quantile values keeps LowValue at or
                            // below HighValue even when the configured bounds are given in
                            // reverse.
                            histogramAnnotationsItem.LowValue = Helper.InfToNan(Math.Min(result.Quantilwert(artItem.Value.lowValue), result.Quantilwert(artItem.Value.highValue)));
                            histogramAnnotationsItem.HighValue = Helper.InfToNan(Math.Max(result.Quantilwert(artItem.Value.lowValue), result.Quantilwert(artItem.Value.highValue)));
                            histogramAnnotationsItem.Label = string.Format("{0} {1} {2}", "Quantil - Range", Environment.NewLine + formater.Format(histogramAnnotationsItem.LowValue), "-" + formater.Format(histogramAnnotationsItem.HighValue));
                            histogramAnnotationsItem.Type = typeof(CartesianPlotBandAnnotation);
                            break;

                        case "cvar":
                            histogramAnnotationsItem.Value = Helper.InfToNan(result.CVar(artItem.Value.value));
                            histogramAnnotationsItem.Label = string.Format("{0} {1}", "Cvar", Environment.NewLine + formater.Format(histogramAnnotationsItem.Value));
                            break;

                        // The planned value comes from the plan at the alternative number, falling
                        // back to plan 0 when that number is out of range. Only items with the
                        // selected periodicity count, and the first that has a double member named
                        // after the result key is used. A value of 0, which is also what
                        // FirstOrDefault yields when no item matches, becomes NaN, so the
                        // annotation is neither enabled nor drawn.
                        case "planw":
                            var planungen = _document.planungen;
                            var planIndex = alternative;
                            if (planIndex < 0 || planIndex >= planungen.Length)
                            { planIndex = 0; }
                            IEnumerable<IReadonlySnapshot> src = planungen[planIndex].Items;
                            if (src == null || !src.Any())
                            {
                                break;
                            }
                            src = src.Where(x => x.Periodicity.Months == periodVal);
                            var val = src.Where(x => x.HasMember<double>(histogramSettings.selectedErgebnis.Key)).Select(x => x[histogramSettings.selectedErgebnis.Key]).FirstOrDefault();
                            histogramAnnotationsItem.Value = val == 0 ? double.NaN : val;
                            histogramAnnotationsItem.Label = string.Format("{0} {1}", "Planned", Environment.NewLine + formater.Format(histogramAnnotationsItem.Value));
                            break;

                        default:
                            // Any other type is read by reflection from the public field of that
                            // name on the result and cast to double. The label reads "Mean" only
                            // for "mw"; every other field name gets "Conditional Mean".
                            histogramAnnotationsItem.Value = Helper.InfToNan((double)(result.GetType().GetField(artItem.Value.type).GetValue(result)));
                            string artStr = artItem.Value.type == "mw" ? "Mean" : "Conditional Mean";
                            histogramAnnotationsItem.Label = string.Format("{0} {1}", artStr, Environment.NewLine + formater.Format(histogramAnnotationsItem.Value));
                            break;
                    }
                    // Every kind in the same call gets the same offset, so the annotations of one
                    // entry line up at one height.
                    histogramAnnotationsItem.VerticalOffset = annotationOffset;
                    if (!double.IsNaN(histogramAnnotationsItem.Value))
                    {
                        artItem.IsEnabled = true;
                        if (histogramSettings.selectedResultArt.Contains(artItem))
                        {
                            histogramAnnotations.Add(histogramAnnotationsItem);
                        }
                    }
                }
            }
        }
        #endregion
        /// <summary>
        /// Maps a series name to its icon key; any name other than "Distribution" gets "bar".
        /// </summary>
        private string setSeriesIcon(string type)
        {
            switch (type)
            {
                case "Histogram":
                    return "bar";
                case "Distribution":
                    return "line";
                default:
                    return "bar";
            }
        }
        /// <summary>
        /// Category bounds cover every non-empty series, distribution included, while frequency
        /// bounds use density series only. An empty selection yields 0 through FirstOrDefault. When
        /// Helper.IncreasingMontonicallyList returns values, its maximum becomes the scale-break
        /// value and maxFrequency becomes its average plus its maximum. Example: {1, 2, 3} gives a
        /// break at 3 and maxFrequency 5, and with seriesMax 40 isScaleBreak is true.
        /// </summary>
        private void updateChartBeforeRender()
        {
            System.Collections.Generic.IEnumerable<double> list;
            if (histogramSeries.Any())
            {
                minCategory = histogramSeries.Where(x => x.ChartItems.Count() > 0).SelectMany(x => x.ChartItems.Select(a => a.Category)).OrderBy(x => x).FirstOrDefault();
                minFrequency = histogramSeries.Where(f => f.Name == "Histogram").Where(x => x.ChartItems.Count() > 0).SelectMany(x => x.ChartItems.Select(a => a.Value)).OrderBy(x => x).FirstOrDefault();
                maxCategory = histogramSeries.Where(x => x.ChartItems.Count() > 0).SelectMany(x => x.ChartItems.Select(a => a.Category)).OrderByDescending(x => x).FirstOrDefault();
                maxFrequency = seriesMax = histogramSeries.Where(f => f.Name == "Histogram").Where(x => x.ChartItems.Count() > 0).SelectMany(x => x.ChartItems.Select(a => a.Value)).OrderByDescending(x => x).FirstOrDefault();
                list = Helper.IncreasingMontonicallyList(histogramSeries.Where(f => f.Name == "Histogram").Where(x => x.ChartItems.Count() > 0).SelectMany(x => x.ChartItems.Select(a => a.Value)));
                if (list.Any())
                {
                    scaleBreakValue = list.Max();
                    maxFrequency = list.Average() + list.Max();
                    isScaleBreak = scaleBreakValue != seriesMax ? true : false;
                }
                else
                {
                    isScaleBreak = false;
                }
            }
        }

        /// <summary>
        /// Fixes the distribution axis to 0 through 1. The "0%" custom format multiplies by 100, so
        /// a value of 0.25 is labelled 25%.
        /// </summary>
        private void setDefaultAxis()
        {
            LinearAxis.Minimum = 0;
            LinearAxis.Maximum = 1;
            LinearAxis.HorizontalLocation = Telerik.Charting.AxisHorizontalLocation.Right;
            LinearAxis.LabelFormat = "0%";
        }
        /// <summary>
        /// The four chart styles offered for density series; "Column" is drawn with
        /// ScatterPointSeries. The "Line" entry must remain, because the constructor and reset
        /// select it by name.
        /// </summary>
        public ObservableCollection<KeyValuePair<string, Type>> GetHistogramTypeList()
        {
            var returnVal = new ObservableCollection<KeyValuePair<string, Type>>
            {
                new KeyValuePair<string, Type>("Line", typeof(ScatterLineSeries)),
                new KeyValuePair<string, Type>("Spline", typeof(ScatterSplineSeries)),
                new KeyValuePair<string, Type>("Column", typeof(ScatterPointSeries)),
                new KeyValuePair<string, Type>("Area", typeof(ScatterAreaSeries))
            };
            return returnVal;
        }
        #endregion

        #region Functional
        /// <summary>
        /// Builds one pivot row per chart item of every non-empty series. Convert.ToString uses the
        /// current culture, after which any "." is turned into ",", so 2.5 becomes "[2,5 (⭡)]".
        /// index still advances past empty series. The preceding series used for patching limits
        /// may therefore be empty, and then its Count stops the patch.
        /// </summary>
        private void setPivotGridData()
        {
            if (histogramSeries != null)
            {
                ObservableCollection<HistogramPivotItem> histogramPivotSeries = new ObservableCollection<HistogramPivotItem>();
                int index = 0;
                foreach (var item in histogramSeries)
                {
                    if (item.ChartItems != null && item.ChartItems.Count > 0)
                    {
                        int indx = 0;
                        foreach (var chartItem in item.ChartItems)
                        {
                            string upperLimit = string.Format("[{0} (⭡)]", Convert.ToString(chartItem.upperLimit).Replace(".", ","));
                            string lowerLimit = string.Format("[{0} (⭣)]", Convert.ToString(chartItem.lowerLimit).Replace(".", ","));

                            // A limit that renders as 0 takes the limits from the same position in
                            // the preceding series, if it has that position. Cumulative items never set limits, and within
                            // a group the distribution series comes straight after its density
                            // series. A real density limit of exactly 0 is replaced the same way.
                            // The first series is never patched.
                            if ((upperLimit == "[0 (⭡)]" || lowerLimit == "[0 (⭣)]") && index != 0 && indx < histogramSeries[index - 1].ChartItems.Count)
                            {
                                var tmpChartItem = (histogramSeries[index - 1].ChartItems)[indx];
                                upperLimit = string.Format("[{0} (⭡)]", Convert.ToString(tmpChartItem.upperLimit).Replace(".", ","));
                                lowerLimit = string.Format("[{0} (⭣)]", Convert.ToString(tmpChartItem.lowerLimit).Replace(".", ","));
                            }
                            // Splitting on spaces yields position and date only when there are
                            // exactly two parts. Example: "Cost 12" gives Position "Cost" and Date
                            // "12". A result key that itself contains a space puts the whole
                            // string in both fields.
                            var rowArr = item.ResultPosition.Split(' ');
                            HistogramPivotItem histogramPivotSeriesData = new HistogramPivotItem();
                            histogramPivotSeriesData.Alternativ = item.Alternativ;
                            histogramPivotSeriesData.Periodicity = item.IsYearly ? "Year" : "Month";
                            histogramPivotSeriesData.Date = rowArr != null && rowArr.Length == 2 ? rowArr[1] : item.ResultPosition;
                            histogramPivotSeriesData.Position = rowArr != null && rowArr.Length == 2 ? rowArr[0] : item.ResultPosition;
                            histogramPivotSeriesData.ResultArt = item.Name;
                            histogramPivotSeriesData.UpperLimit = upperLimit;
                            histogramPivotSeries.Add(histogramPivotSeriesData);
                            histogramPivotSeriesData.LowerLimit = lowerLimit;
                            histogramPivotSeriesData.Value = chartItem.Value;
                            indx = indx + 1;
                        }
                    }
                    index = index + 1;
                }
                // The rows are collected in a local list and assigned once, so the view is
                // notified a single time per rebuild.
                HistogramPivotSeries = histogramPivotSeries;
            }
        }
        /// <summary>
        /// Writes the current transparency, chart type and every panel's selections into the
        /// current set, replacing its positions, then stores the whole list. ToList copies only the
        /// references, so the HistogramSettings objects in PropertySetList are changed too. Runs
        /// only while sets exist and updatePropertyChanges is true. CurrentPropertySetValue must be
        /// one of the listed sets for its index to be valid.
        /// </summary>
        private void savePropertyChanges()
        {
            if (PropertySetList != null && PropertySetList.Count > 0 && updatePropertyChanges)
            {
                var currentpropertSet = PropertySetList.IndexOf(CurrentPropertySetValue);
                var temptblProperySetList = PropertySetList.ToList();
                temptblProperySetList[currentpropertSet].Transparenz = this.slider;
                temptblProperySetList[currentpropertSet].HistogramType = selectedhistogramType;
                temptblProperySetList[currentpropertSet].Positions.Clear();
                foreach (var item in settingControls)
                {
                    temptblProperySetList[currentpropertSet].Positions.Add(new HistogramPosition()
                    {
                        Ergebnis = item.selectedErgebnis,
                        ResultArt = item.selectedResultArt.ToList(),
                        Months = item.selectedMonths.ToList(),
                        Years = item.selectedYears.ToList(),
                        Periodicity = item.selectedPeriods.ToList(),
                        Alternative = item.selectedAlternatives.ToList(),
                        Histograms = item.selectedhistograms.ToList()
                    });
                }
                // The key is written here from the same name that SettingsKey is built from.
                _document.sampleDoc.UserSettings.SetValue("HistogramPropertySets", new PropertySet<HistogramSettings>()
                {
                    Current = currentpropertSet,
                    Definitions = temptblProperySetList
                });
            }
        }
        /// <summary>
        /// Replaces the panels with one per stored position while updatePropertyChanges is false.
        /// The slider and type setters still redraw against the cleared panel list but do not save.
        /// Each panel's handler is attached only after its selections are filled, so filling raises
        /// no redraw. A single redraw follows at the end, without saving.
        /// </summary>
        private void updateSettings()
        {
            if (PropertySetList != null && PropertySetList.Count > 0)
            {
                this.updatePropertyChanges = false;
                settingControls.Clear();
                slider = CurrentPropertySetValue.Transparenz;
                selectedhistogramType = CurrentPropertySetValue.HistogramType;

                foreach (var item in CurrentPropertySetValue.Positions)
                {
                    HistogramSettingsViewModel resultControl = new HistogramSettingsViewModel(_document);
                    resultControl.selectedErgebnis = item.Ergebnis;
                    resultControl.selectedResultArt.Clear();
                    resultControl.selectedResultArt.AddRange(item.ResultArt);
                    resultControl.selectedPeriods.Clear();
                    resultControl.selectedPeriods.AddRange(item.Periodicity);
                    resultControl.selectedMonths.Clear();
                    resultControl.selectedMonths.AddRange(item.Months);
                    resultControl.selectedYears.Clear();
                    resultControl.selectedYears.AddRange(item.Years);
                    resultControl.selectedhistograms.Clear();
                    resultControl.selectedhistograms.AddRange(item.Histograms);
                    resultControl.selectedAlternatives.Clear();
                    foreach (var i in item.Alternative)
                    {
                        // Stored alternatives are matched by Key against the new panel's own
                        // alternativeList, and the panel's entries are added rather than the
                        // stored ones. First requires every stored key to be present in that list.
                        var alt = resultControl.alternativeList.Where(x => x.Key == i.Key).First();
                        resultControl.selectedAlternatives.Add(alt);
                    }

                    settingControls.Add(resultControl);
                    resultControl.PropertyChanged += ItemPropertyChanged;
                    if (settingControls != null && settingControls.Count > 1)
                    {
                        isRemoveVisible = true;
                    }
                }
                updatePropertyChanges = true;
                setChartParams();
                setPivotGridData();
            }
        }
        #endregion

        #region dialog
        /// <summary>
        /// sender is the rename dialog, whose Index and Text give the position and new name. The
        /// set object is renamed in place, and a new collection is assigned so the bound list is
        /// notified. If the renamed set is the current one, it is re-selected, which reloads the
        /// panels. The stored Current is the current set's index in the list.
        /// </summary>
        private void Dialog_Closed(object sender, EventArgs e)
        {
            var abc = sender as PropertySetInputUserControl;
            List<HistogramSettings> newlist = PropertySetList.ToList();
            newlist[abc.Index].Name = abc.Text;
            PropertySetList = new ObservableCollection<HistogramSettings>(newlist);
            var index = PropertySetList.IndexOf(CurrentPropertySetValue);
            if (abc.Index == index)
            {
                CurrentPropertySetValue = null;
                CurrentPropertySetValue = PropertySetList[abc.Index];
            }
            _document.sampleDoc.UserSettings.SetValue(SettingsKey, new PropertySet<HistogramSettings>()
            {
                Current = index,
                Definitions = newlist
            });
        }
        #endregion
    }
}
