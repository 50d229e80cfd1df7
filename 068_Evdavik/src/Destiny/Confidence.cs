/*
 * Holds a confidence level and its maximum, serialized as XML attributes, and raises
 * PropertyChanged only when a setter receives a value different from the stored one.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Evdavik.Destiny
{
    public class Confidence : INotifyPropertyChanged
    {
        private double m_level;
        [XmlAttribute("level")]
        public double level
        {
            get { return m_level; }
            set
            {
                if (value != m_level)
                {
                    m_level = value;
                    OnPropertyChanged("level");
                }
            }
        }

        private double m_maximum;
        [XmlAttribute("maximum")]
        public double maximum
        {
            get { return m_maximum; }
            set
            {
                if (value != m_maximum)
                {
                    m_maximum = value;
                    OnPropertyChanged("maximum");
                }
            }
        }

        /// <summary>
        /// XmlSerializer needs a parameterless constructor to build instances before filling the
        /// attributes.
        /// </summary>
        public Confidence()
        {
        }

        public Confidence(double level, double maximum)
        {
            // Only the level is rounded to 15 decimal places, so 0.30000000000000004 is stored as
            // 0.3; maximum is stored as given.
            this.level = Math.Round(level, 15);
            this.maximum = maximum;
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name)
        {
            // Copying to a local keeps an unsubscribe between the null check and the call from
            // causing a NullReferenceException.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(name));
        }
    }
}
