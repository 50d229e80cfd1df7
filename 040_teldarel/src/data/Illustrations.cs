/*
 * Two scenario distributions: a normal one extended by skew and kurtosis, and a gamma one given by
 * shape and scale. Setters of the new parameters raise OnPropertyChanged. Each type builds its own
 * description and HTML formula; the normal one appends its two coefficients to the base text.
 */
using System;
using System.Xml.Serialization;
using Evdavik.Distribution;

namespace teldarel.data
{
    /// <summary>Normal distribution of a scenario with Cornish-Fisher correction for skew and kurtosis.</summary>
    public class IllustrateNormalCF : IllustrateNormal
    {
        double m_skew, m_kurtosis;

        /// <summary>
        /// Writes the inherited ew without raising a property change here, and is left out of the
        /// XML.
        /// </summary>
        [XmlIgnore] public double EW { get { return ew; } set { ew = value; } }
        public double skew { get { return m_skew; } set { m_skew = value; OnPropertyChanged(nameof(skew)); } }
        public double kurtosis { get { return m_kurtosis; } set { m_kurtosis = value; OnPropertyChanged(nameof(kurtosis)); } }

        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return base.Description(currency) + string.Format(", Schiefe {0:0.##}, Kurtosis {1:0.##}", skew, kurtosis);
        }

        public override string HtmlFormula()
        {
            return base.HtmlFormula() + string.Format(" (CF: γ<sub>1</sub>={0:0.##}, γ<sub>2</sub>={1:0.##})", skew, kurtosis);
        }
    }

    /// <summary>Gamma distribution of a scenario with shape Alpha and scale Theta (mean Alpha·Theta).</summary>
    public class IllustrateGamma : Illustration
    {
        double m_alpha, m_theta;
        public double Alpha { get { return m_alpha; } set { m_alpha = value; OnPropertyChanged(nameof(Alpha)); } }
        public double Theta { get { return m_theta; } set { m_theta = value; OnPropertyChanged(nameof(Theta)); } }

        /// <summary>
        /// Mean of Γ(α, θ): for example α 2 and θ 500 give 1000.
        /// </summary>
        public override double Erwartungswert() { return Alpha * Theta; }
        /// <summary>
        /// Empty unless both parameters are positive, since the gamma distribution needs α &gt; 0
        /// and θ &gt; 0.
        /// </summary>
        public override bool IsEmpty() { return Alpha <= 0 || Theta <= 0; }
        public override string HtmlFormula() { return string.Format("Γ(α={0:0.##}, θ={1:0.##})", Alpha, Theta); }

        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            // θ goes through the currency formatter like the mean because the scale carries the
            // amount's unit, while α stays a plain number.
            return string.Format("Gamma, α {0:0.##}, θ {1}, Erwartungswert {2}", Alpha, currency.Format(Theta), currency.Format(Erwartungswert()));
        }
    }
}
