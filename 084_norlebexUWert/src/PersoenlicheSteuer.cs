/*
 * Holds the settings for personal income tax: an on/off flag, three double amounts and a sale type
 * of type Verkaufstyp. Each value is a property whose setter raises PropertyChanged only when the
 * stored value actually changes, so bound views are not refreshed needlessly. No tax is computed
 * here.
 */
using System.ComponentModel;
// using Evdavik.Framework.UniversalDB;
// using Evdavik.Framework.UniversalDB.Rechnungswesen;

namespace norlebex.UWert
{
    /// <summary>
    /// persönliche Einkommenssteuer
    /// </summary>
    public class PersoenlicheSteuer : INotifyPropertyChanged
    {
        private bool m_enabled;
        private double m_PslSteuer;
        private double m_UnternehmensAnteil;
        private Verkaufstyp m_Verkaufsart;
        private double m_VerkaufsSteuer;

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // The handler is copied to a local first, so a subscriber that unsubscribes between
            // the null check and the call cannot cause a null reference.
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                // The string passed in must match the property name exactly; if a property is
                // renamed without updating its literal, listeners stop receiving updates for it.
                handler.Invoke(this, new PropertyChangedEventArgs(name));
            }
        }
        #region Properties

        public bool Enabled
        {
            get { return m_enabled; }
            set
            {
                if (value != m_enabled)
                {
                    m_enabled = value;
                    this.OnPropertyChanged("Enabled");
                }
            }
        }

        public double PslSteuer
        {
            get { return m_PslSteuer; }
            set
            {
                // With doubles, NaN != NaN is true, so assigning NaN again raises the event on
                // every assignment.
                if (value != m_PslSteuer)
                {
                    m_PslSteuer = value;
                    this.OnPropertyChanged("PslSteuer");
                }
            }
        }

        public double UnternehmensAnteil
        {
            get { return m_UnternehmensAnteil; }
            set
            {
                if (value != m_UnternehmensAnteil)
                {
                    m_UnternehmensAnteil = value;
                    this.OnPropertyChanged("UnternehmensAnteil");
                }
            }
        }

        public Verkaufstyp Verkaufsart
        {
            get { return m_Verkaufsart; }
            set
            {
                if (value != m_Verkaufsart)
                {
                    m_Verkaufsart = value;
                    this.OnPropertyChanged("Verkaufsart");
                }
            }
        }

        public double VerkaufsSteuer
        {
            get { return m_VerkaufsSteuer; }
            set
            {
                if (value != m_VerkaufsSteuer)
                {
                    m_VerkaufsSteuer = value;
                    this.OnPropertyChanged("VerkaufsSteuer");
                }
            }
        }
        #endregion Properties
    }
}
