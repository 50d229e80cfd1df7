/*
 * Holds three parallel four-slot arrays of rates named EK, FK and RP. Each setter swaps in a whole
 * array and raises PropertyChanged with that property's name, so bound views can refresh.
 */
using System.ComponentModel;

namespace norlebex.UWert
{
    public class DCFKapitalkostensaetze : INotifyPropertyChanged
    {
        #region Konstruktoren
        public DCFKapitalkostensaetze()
        {
            m_RP  = new double[4]; 
            m_EK  = new double[4]; 
            m_FK  = new double[4];  
                                    
            // Defaults: all four RP slots start at 0.0 and all EK and FK slots at 1.0. The loop
            // writes elements through the getters, so no change event fires here.
            for (int j = 0; j < 4; j++)
            {
                RP[j]  = 0.0;
                EK[j] = 1.0;
                FK[j] = 1.0;
            }
        }
        #endregion Konstruktoren

        #region property changed
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate to a local before the null check means a handler removed on
            // another thread cannot cause a call on null.
            PropertyChangedEventHandler handler = PropertyChanged;
            if(handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
        #endregion property changed

        #region properties
        private double[] m_EK;
        private double[]    m_FK;
        private double[]    m_RP;

        public double[] EK
        {
            get { return this.m_EK; }
            // Only assigning a new array notifies; writing EK[j] in place raises no event.
            set
            {
                this.m_EK = value;
                OnPropertyChanged("EK");
            }
        }
        public double[]  FK
        {
            get { return this.m_FK; }
            set
            {
                this.m_FK = value;
                OnPropertyChanged("FK");
            }
        }
        public double[]  RP
        {
            get { return this.m_RP; }
            set
            {
                this.m_RP = value;
                OnPropertyChanged("RP");
            }
        }
        #endregion properties
    }
}
