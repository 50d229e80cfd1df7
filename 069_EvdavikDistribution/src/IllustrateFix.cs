/*
 * Describes a fixed value hoehe, which is also its expected value; setting it raises
 * PropertyChanged only on change, and it is written to XML only when non-zero.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    [XmlType("Fix")]
    public class IllustrateFix : Illustration
    {
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Format("{0} {1}", Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.Fix"], currency.Format(hoehe, false));
        }

        /// <summary>
        /// Plain current-culture number text, without the html wrapper the other illustrations use.
        /// </summary>
        public override string HtmlFormula()
        {
            return m_hoehe.ToString();
        }

        public override double Erwartungswert()
        {
            return hoehe;
        }

        /// <summary>
        /// Uses the non-short-circuit |, so both tests run; zero or NaN counts as empty.
        /// </summary>
        public override bool IsEmpty()
        {
            return hoehe == 0 | Double.IsNaN(hoehe);
        }

        public double hoehe
        {
            get
            {
                return m_hoehe;
            }
            set
            {
                if (value != m_hoehe)
                {
                    m_hoehe = value;
                    OnPropertyChanged("hoehe");
                }
            }

        }

        public Boolean ShouldSerializehoehe()
        {
            return !(m_hoehe == 0.0);
        }

        protected double m_hoehe;
    }
}
