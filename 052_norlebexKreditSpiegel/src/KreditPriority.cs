/*
 * Pairs an id with a numeric priority and raises PropertyChanged, named after the property, only
 * when a setter receives a value different from the stored one.
 */
namespace norlebex.KreditSpiegel
{
    public class KreditPriority : System.ComponentModel.INotifyPropertyChanged
    {
        private string m_id;
        private double m_priority;

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string key)
        {
            PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(key));
        }

        public string id { get => m_id; set { if (m_id != value) { m_id = value; OnPropertyChanged("id"); } } }

        /// <summary>
        /// The != test means assigning NaN raises the event every time, because NaN never equals
        /// itself.
        /// </summary>
        public double priority { get => m_priority; set { if (m_priority != value) { m_priority = value; OnPropertyChanged("priority"); } } }
    }
}
