/*
 * Backs one settings panel. The constructor copies the environment's result, result-kind and
 * periodicity lists into the panel's own collections and builds the alternative groups; the view
 * fills the empty selection collections. Any change to the selected periodicities recomputes
 * showAlternatives. That property raises PropertyChanged, so the alternatives picker shows while
 * at least one periodicity is selected and hides when none is.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using ControlsApp.Models;
using SimBuisnessLayer;

namespace ControlsApp.ViewModel
{
    /// <summary>
    /// One settings panel of a compare view: which result, result kinds, periodicities and
    /// alternatives it shows. The alternatives picker is shown once a periodicity is chosen.
    /// </summary>
    public class RangeSettingsViewModel : BaseViewModel
    {
        private ObservableCollection<KeyValuePair<string, string>> _ergebnisList = new ObservableCollection<KeyValuePair<string, string>>();
        private KeyValuePair<string, string> _selectedErgebnis;
        private bool _showAlternatives;

        public RangeSettingsViewModel(DocEnvironment doc) : base(doc)
        {
            // The ObservableCollection constructor copies the items, so adding or removing entries
            // here leaves the environment's list and other panels untouched.
            ergebnisList = new ObservableCollection<KeyValuePair<string, string>>(doc.ergebnisList);
            // Each key/value pair of the environment becomes a ResultArtListDto with the same Key
            // and Value, so the panel's lists hold these DTOs, not the pairs.
            artList = new ObservableCollection<ResultArtListDto>(doc.resultArtList.Select(x => new ResultArtListDto { Key = x.Key, Value = x.Value }));
            periodicityList = new ObservableCollection<KeyValuePair<string, string>>(doc.periodicityList);
            alternativeList = new ObservableCollection<Alternatives>(new SimBuisnessLayer.RangeCompare.RangeCompare(doc).getAlternatives());
            // Fires on every add, remove, replace or reset of selectedPeriods. The collection is
            // get-only and never replaced, so this one subscription covers the view model's whole
            // lifetime.
            selectedPeriods.CollectionChanged += (s, e) => showHideAlternatives();
        }

        public ObservableCollection<KeyValuePair<string, string>> ergebnisList
        {
            get => _ergebnisList;
            set { _ergebnisList = value; OnPropertyChanged("ergebnisList"); }
        }
        public KeyValuePair<string, string> selectedErgebnis
        {
            get => _selectedErgebnis;
            set { _selectedErgebnis = value; OnPropertyChanged("selectedErgebnis"); }
        }
        public ObservableCollection<ResultArtListDto> artList { get; }
        public ObservableCollection<ResultArtListDto> selectedResultArt { get; } = new ObservableCollection<ResultArtListDto>();
        public ObservableCollection<KeyValuePair<string, string>> periodicityList { get; }
        public ObservableCollection<KeyValuePair<string, string>> selectedPeriods { get; } = new ObservableCollection<KeyValuePair<string, string>>();
        public ObservableCollection<Alternatives> alternativeList { get; }
        public ObservableCollection<Alternatives> selectedAlternatives { get; } = new ObservableCollection<Alternatives>();
        public bool showAlternatives
        {
            get => _showAlternatives;
            set { _showAlternatives = value; OnPropertyChanged("showAlternatives"); }
        }

        /// <summary>
        /// Virtual so a derived panel can change when the alternatives picker appears; the base
        /// rule is simply a non-empty periodicity selection.
        /// </summary>
        protected virtual void showHideAlternatives()
        {
            showAlternatives = selectedPeriods.Any();
        }
    }
}
