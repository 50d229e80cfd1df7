/*
 * Extends the normal illustration with grenze, a quantile boundary shown as a percentage, and
 * potenz, an exponent; the constructor sets them to 0.05 and 3.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    [XmlType("NormalPareto")]
    public class IllustrateNormalPareto : IllustrateNormal
    {
        public IllustrateNormalPareto()
        {
            m_potenz = 3;
            m_grenze = .05;
        }

        /// <summary>
        /// Appends to the base text; e.g. grenze 0.05 and potenz 3 add ab 5%-Quantil Pareto
        /// verteilt Potenz =3.
        /// </summary>
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Format("{0}, ab {1:0.#%}-Quantil Pareto verteilt Potenz ={2}",
                base.Description(currency),
                grenze,
                potenz);
        }

        /// <summary>
        /// Raises PropertyChanged only when the value actually changes.
        /// </summary>
        public double grenze
        {
            get
            {
                return m_grenze;
            }
            set
            {
                if (m_grenze != value)
                {
                    m_grenze = value;
                    OnPropertyChanged("grenze");
                }
            }
        }

        public double potenz
        {
            get
            {
                return m_potenz;
            }
            set
            {
                if (m_potenz != value)
                {
                    m_potenz = value;
                    OnPropertyChanged("potenz");
                }
            }
        }

        /// <summary>
        /// A zero grenze or potenz is not written, so reading the object back yields the
        /// constructor's 0.05 or 3 instead of zero.
        /// </summary>
        public Boolean ShouldSerializegrenze()
        {
            return !(m_grenze == 0.0);
        }

        public Boolean ShouldSerializepotenz()
        {
            return !(m_potenz == 0.0);
        }

        private double m_grenze;
        private double m_potenz;
    }
}
