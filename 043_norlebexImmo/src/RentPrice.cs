/*
 * Holds rent settings as change-notifying objects for data binding. RentPrice keeps a factor, a
 * duration, a cold rent and flat-rate costs as Cabinet values, a flat-rate flag and an adaption
 * object; each setter raises PropertyChanged only when the value changes. The two Cabinet
 * properties are created on first read and their own PropertyChanged events are relayed under the
 * parent property's name, so a binding to RentPrice sees edits inside them. RentInflation pairs an
 * Inflation string with a factor in the same pattern.
 */
using System;
using System.ComponentModel;
namespace norlebex.Immo
{
    using Evdavik.Distribution;
    using teldarel.common;
    using norlebex.uprofil.data;

    /// <summary>
    /// Object with rent data for renting
    /// </summary>
    public class RentPrice : INotifyPropertyChanged
    {
        private int m_Duration;
        private Cabinet m_Kaltmiete;
        private bool m_Pauschale;
        private Cabinet m_Pauschalkosten;
        private RentAdaption m_Adaption;

        public RentPrice()
        {
            // Faktor starts at 1.0 rather than the default 0.0.
            m_faktor = 1.0;
        }
        private double m_faktor;
        public double Faktor 
        {
            get
            {
                return m_faktor;
            }
            set
            {
                if (m_faktor != value)
                {
                    m_faktor = value;
                    OnPropertyChanged("Faktor");
                }
            }
        }
        /// <summary>
        /// Number of years for the below rent in years
        /// year of purchase is not part of the duration!
        /// </summary>
        public int Duration
        {
            get
            {
                return m_Duration;
            }
            set
            {
                if (m_Duration != value)
                {
                    m_Duration = value;
                    OnPropertyChanged("Duration");
                }
            }
        }
        public Cabinet Kaltmiete
        {
            get 
            {
                // Creates the Cabinet through the setter so the relay handler is attached; the
                // first read therefore also raises PropertyChanged for Kaltmiete.
                if (m_Kaltmiete == null) Kaltmiete = new Cabinet();
                return m_Kaltmiete;
            }
            set
            {
                // Detaches the handler from the old Cabinet before swapping so the replaced object
                // no longer raises notifications on this instance, then attaches to the new one.
                if (m_Kaltmiete != value)
                {
                    if (m_Kaltmiete != null)
                        m_Kaltmiete.PropertyChanged -= m_Kaltmiete_PropertyChanged;
                    m_Kaltmiete = value;
                    if (m_Kaltmiete != null)
                        m_Kaltmiete.PropertyChanged += m_Kaltmiete_PropertyChanged;
                    OnPropertyChanged("Kaltmiete");
                }
            }
        }

        /// <summary>
        /// Any property change inside the Cabinet is reported as a change of Kaltmiete, so the
        /// inner property name is not passed on.
        /// </summary>
        void m_Kaltmiete_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("Kaltmiete");
        }
        /// <summary>
        /// Apartment Rent as flat rate less operating costs
        /// </summary>
        public bool Pauschale
        {
            get
            {
                return m_Pauschale;
            }
            set
            {
                if (m_Pauschale != value)
                {
                    m_Pauschale = value;
                    OnPropertyChanged("Pauschale");
                }
            }
        }
        /// <summary>
        /// If <see cref="Pauschale"/> flatrate rent, then flatrate operation costs in €/m² per month
        /// </summary>
        public Cabinet Pauschalkosten
        {
            get 
            {
                // Same lazy creation as Kaltmiete: the setter wires the relay handler and the
                // first read raises a Pauschalkosten notification.
                if (m_Pauschalkosten == null) Pauschalkosten = new Cabinet();
                return m_Pauschalkosten;
            }
            set
            {
                if (m_Pauschalkosten != value)
                {
                    if (m_Pauschalkosten != null)
                        m_Pauschalkosten.PropertyChanged -= m_Pauschalkosten_PropertyChanged;
                    m_Pauschalkosten = value;
                    if (m_Pauschalkosten != null)
                        m_Pauschalkosten.PropertyChanged += m_Pauschalkosten_PropertyChanged;
                    OnPropertyChanged("Pauschalkosten");
                }
            }
        }

        void m_Pauschalkosten_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            OnPropertyChanged("Pauschalkosten");
        }
        /// <summary>
        /// Rent adaption parameter
        /// </summary>
        public RentAdaption Adaption
        {
            get
            {
                return m_Adaption;
            }
            set
            {
                // Unlike the Cabinet properties, no handler is attached here, so only replacing
                // the RentAdaption object raises Adaption.
                if (m_Adaption != value)
                {
                    m_Adaption = value;
                    OnPropertyChanged("Adaption");
                }
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate to a local keeps the null check and the call on the same
            // delegate if a subscriber is removed in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

    }

    /// <summary>
    /// Object to handle inflation configuration
    /// </summary>
    public class RentInflation : INotifyPropertyChanged
    {
        private string m_Inflation;
        private double m_Faktor;

        public RentInflation()
        {
            // Faktor defaults to 1.0, as in RentPrice.
            m_Faktor = 1.0;
        }
        public string Inflation
        {
            get
            {
                return m_Inflation;
            }
            set
            {
                if (m_Inflation != value)
                {
                    m_Inflation = value;
                    OnPropertyChanged("Inflation");
                }
            }
        }
        public double Faktor
        {
            get
            {
                return m_Faktor;
            }
            set
            {
                if (m_Faktor != value)
                {
                    m_Faktor = value;
                    OnPropertyChanged("Faktor");
                }
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }
}
