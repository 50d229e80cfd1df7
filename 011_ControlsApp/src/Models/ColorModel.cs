/*
 * Holds a WPF color and a tooltip string for data binding. Only the color raises PropertyChanged,
 * and only when the new value differs; the tooltip is a plain auto-property that never notifies
 * bindings.
 */
using System.ComponentModel;

namespace ControlsApp.Models
{
    public class ColorModel : INotifyPropertyChanged
    {
        System.Windows.Media.Color currColor;
        public System.Windows.Media.Color CustomColor
        {
            get
            {
                return currColor;
            }
            set
            {
                // Comparing first skips notifications when an equal color is assigned, which
                // avoids needless binding refreshes.
                if (currColor != value)
                {
                    currColor = value;
                    OnPropertyChanged("CustomColor");
                }
            }
        }

        public string ToolTipString { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
