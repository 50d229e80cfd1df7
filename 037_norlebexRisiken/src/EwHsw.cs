/*
 * Holds two doubles, EW and HSW, and raises PropertyChanged with the property's name on every set,
 * even when the value is unchanged. MikroSimulationControl copies its results into one shared
 * instance, so anything bound to that instance sees the new values.
 */
using System.ComponentModel;

namespace norlebex.Risiken
{
    public class EwHsw : INotifyPropertyChanged
    {
        double hSW;

        double eW;

        public double EW
        {
            get { return eW; }
            set
            {
                eW = value;
                OnPropertyChanged("EW");
            }
        }

        public double HSW
        {
            get { return hSW; }
            set
            {
                hSW = value;
                OnPropertyChanged("HSW");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
