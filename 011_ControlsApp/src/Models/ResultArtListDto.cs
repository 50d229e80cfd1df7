/*
 * Pairs a string key with a ResultArtItem value, plus an enabled flag that bindings can observe.
 * ToString returns the key, so a WPF control showing the object without a template displays the
 * key text. Key and Value change without raising PropertyChanged.
 */
using SimBuisnessLayer.RangeCompare.Dto;
using System.ComponentModel;

namespace ControlsApp.Models
{
    public class ResultArtListDto : INotifyPropertyChanged
    {

        #region --INotifyPropertyChanged--

        public string Key { get; set; }
        public ResultArtItem Value { get; set; }
        private bool _isEnabled;
        public bool IsEnabled
        {
            get
            {
                return _isEnabled;
            }
            set
            {
                // Unlike the color setter in the other model, this raises PropertyChanged on every
                // assignment, even when the value is unchanged.
                _isEnabled = value;
                OnPropertyChanged("IsEnabled");
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion

        public override string ToString()
        {
            return this.Key;
        }
    }
}
