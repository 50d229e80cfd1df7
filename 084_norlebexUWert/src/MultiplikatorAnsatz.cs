/*
 * Values a company for one year as a weighted sum of six key figures, each multiplied by its own
 * multiplier. The multipliers and the year index are bindable properties, and each setter raises
 * PropertyChanged only when the stored value actually changes. UWMultiplikator reads those
 * properties at call time, so a caller sets multipliers and Year first and then passes the
 * per-year figures.
 */
using System;
using System.ComponentModel; // PropertyChanged
using System.Linq; // Count()
using Evdavik.Properties; // PropertyProvider

namespace norlebex.UWert
{
    public class MultiplikatorAnsatz: INotifyPropertyChanged // Parameter des ersten Ansatzes zur Bestimmung des Unternehmenswerts
    {
        // Parameter des ersten Ansatzes zur Bestimmung des Unternehmenswerts
        private double m_MCashFlow;
        private double m_MEBIT;
        private double m_MEigenkapital;
        private double m_MGewinnNachSteuern;
        private double m_MNettoVerb;
        private double m_MUmsatz;
        private double m_ZDGMax;

        /// <summary>
        /// Held as a double but exposed through the int property Year, so it only ever receives
        /// whole numbers.
        /// </summary>
        private double m_year;


        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Looks up the entry at index Year in years and adds up each named figure times its
        /// matching multiplier property.
        /// </summary>
        public double UWMultiplikator(PropertyProvider[] years)
        {
            if (years == null) throw new ArgumentNullException("UWMultiplikator.years");

            // A Year at or beyond the end of the array yields NaN rather than an exception, so
            // callers must check for NaN.
            if (years.Count() <= Year) return double.NaN;

            double result = 0.0;

            // Example: MUmsatz 0.5 with umsatz 1000, MGewinnNachSteuern 1 with Jahresueberschuss
            // 200, and all other multipliers 0 give 500 + 200 = 700.
            result += years[Year]["umsatz"] * MUmsatz;
            result += years[Year]["EBIT"] * MEBIT;
            result += years[Year]["cashflow"] * MCashFlow;
            result += years[Year]["Jahresueberschuss"] * MGewinnNachSteuern;
            result += years[Year]["eigenkapitalbilanziell"] * MEigenkapital;
            result += years[Year]["Nettobankverbindlichkeiten"] * MNettoVerb;

            return result;
        }

        protected void OnPropertyChanged(string name)
        {
            // Copying the delegate to a local first means a handler removed between the null check
            // and the call cannot cause a null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(name));
        }

        public MultiplikatorAnsatz()
        {
            MUmsatz = 0.0;
            MEBIT = 0.0;
            MCashFlow = 0.0;
            // With these defaults the result equals the year's Jahresueberschuss alone, since
            // every other figure is weighted by zero.
            MGewinnNachSteuern = 1.0;
            MEigenkapital = 0.0;
            MNettoVerb = 0.0;
        }

        public double MCashFlow
        {
            get { return m_MCashFlow; }
            set
            {
                // Skipping equal values avoids redundant notifications and binding feedback loops.
                // A NaN never compares equal, so assigning NaN always notifies.
                if (value != m_MCashFlow)
                {
                    m_MCashFlow = value;
                    OnPropertyChanged("MCashFlow");
                }
            }
        }

        public double MEBIT
        {
            get { return m_MEBIT; }
            set
            {
                if (value != m_MEBIT)
                {
                    m_MEBIT = value;
                    OnPropertyChanged("MEBIT");
                }
            }
        }

        public double MEigenkapital
        {
            get { return m_MEigenkapital; }
            set
            {
                if (value != m_MEigenkapital)
                {
                    m_MEigenkapital = value;
                    OnPropertyChanged("MEigenkapital");
                }
            }
        }

        public double MGewinnNachSteuern
        {
            get { return m_MGewinnNachSteuern; }
            set
            {
                if (value != m_MGewinnNachSteuern)
                {
                    m_MGewinnNachSteuern = value;
                    OnPropertyChanged("MGewinnNachSteuern");
                }
            }
        }

        public double MNettoVerb
        {
            get { return m_MNettoVerb; }
            set
            {
                if (value != m_MNettoVerb)
                {
                    m_MNettoVerb = value;
                    OnPropertyChanged("MNettoVerb");
                }
            }
        }

        public double MUmsatz
        {
            get { return m_MUmsatz; }
            set
            {
                if (value != m_MUmsatz)
                {
                    m_MUmsatz = value;
                    OnPropertyChanged("MUmsatz");
                }
            }
        }

        public int Year
        {
            // Rounds the stored double back to an int for use as an array index.
            get { return (int)Math.Round(m_year); }
            set
            {
                // The int is widened to double for this comparison.
                if (value != m_year)
                {
                    m_year = value;
                    OnPropertyChanged("Year");
                }
            }
        }

        public double ZDGMax
        {
            get { return m_ZDGMax; }
            set
            {
                if (value != m_ZDGMax)
                {
                    m_ZDGMax = value;
                    OnPropertyChanged("ZDGMax");
                }
            }
        }
    }
}
