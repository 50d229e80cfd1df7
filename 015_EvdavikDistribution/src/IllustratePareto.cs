/*
 * Describes a Pareto distribution with minimum grenze and exponent potenz as an XML-serializable
 * Illustration, supplying its text, HTML formula, mean and emptiness test; both setters raise
 * OnPropertyChanged only when the value actually changes.
 */
using System.Xml.Serialization;
using Evdavik.Destiny;

namespace Evdavik.Distribution;
using System;
using BaseData.teldarel.common;

    [XmlType("Pareto")]
    public class IllustratePareto : Illustration
    {
        public IllustratePareto()
        {
            m_potenz = 3;
            m_grenze = 1;
        }
        public override string Description(currency currency)
        {
            return String.Format("Pareto verteilt mit Minimum ={0:0.#} und Potenz ={1}",grenze,potenz);
        }
        public override string HtmlFormula()
        {
            return String.Format("<html>Par({0},{1})</html>", m_potenz, m_grenze);
        }
        private double m_grenze;
        public double grenze
        {
            get { return m_grenze; }
            set { if (m_grenze != value)
                {
                    m_grenze = value;
                    OnPropertyChanged("grenze");
                }
            }
        }
        private double m_potenz;

        public override double Erwartungswert()
        {
            // The mean is infinite when potenz is at or below 1; with the defaults it is 1 * 3 /
            // (3 - 1) = 1.5.
            if (m_potenz <= 1) return Double.PositiveInfinity;
            return m_grenze * m_potenz / (m_potenz - 1);
        }
        public double potenz
        {
            get { return m_potenz; }
            set { if (m_potenz != value)
                {
                    m_potenz = value;
                    OnPropertyChanged("potenz");
                }
            }
        }


        /// <summary>
        /// Empty when grenze is not positive or potenz is below 1, so potenz exactly 1 counts as
        /// non-empty even though its mean is infinite.
        /// </summary>
        public override bool IsEmpty()
        {
            return m_grenze <= 0 || m_potenz < 1;
        }

    }
