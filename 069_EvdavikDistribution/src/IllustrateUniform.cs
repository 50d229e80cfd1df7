/*
 * Describes a uniform distribution in one of two modes chosen by interval: either the explicit
 * range Min to Max, or a centre hoehe with a half-width taken from AbsStdAbw when absolute is set
 * or from hoehe times RelStdAbw otherwise. The C-methods turn whichever mode is active into one
 * centre, width and pair of bounds, and the formula, expected value and emptiness test all go
 * through them. Values of the inactive mode stay stored and are still serialized when non-zero.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    [XmlType("Uniform")]
    public class IllustrateUniform : Illustration
    {
        /// <summary>
        /// Centre of the range: the midpoint of Min and Max, e.g. 2 and 6 give 4, or hoehe
        /// directly.
        /// </summary>
        public double CMitte()
        {
            if (interval)
            {
                return Min + (Max - Min) / 2.0;
            }
            else
            {
                return hoehe;
            }
        }

        /// <summary>
        /// Outside interval mode the bounds are derived from centre and width, so both ends move
        /// when hoehe changes.
        /// </summary>
        public double CMax()
        {
            if (interval)
            {
                return Max;
            }
            else
            {
                return CMitte() + CWidth() / 2.0;
            }
        }

        public double CMin()
        {
            if (interval)
            {
                return Min;
            }
            else
            {
                return CMitte() - CWidth() / 2.0;
            }
        }

        /// <summary>
        /// Full width, twice the deviation value; e.g. hoehe 100 with RelStdAbw 0.1 gives 100*0.1*2
        /// = 20 and bounds 90 to 110, while AbsStdAbw 5 gives width 10 and bounds 95 to 105.
        /// </summary>
        public double CWidth()
        {
            if (interval)
            {
                return Max - Min;
            }
            else if (absolute)
            {
                return AbsStdAbw * 2.0;
            }
            else
            {
                return CMitte() * RelStdAbw * 2.0;
            }
        }
        /// <summary>
        /// Text follows the active mode: interval shows Min-Max, absolute shows hoehe ± AbsStdAbw
        /// as currency, relative shows the deviation as a percent.
        /// </summary>
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            if (interval)
            {
                return string.Format("{2} Intervall {0}-{1}", currency.Format(Min, false), currency.Format(Max, false), Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.EqualCustom"]);
            }
            else if (absolute)
            {
                return string.Format("{2} {0} ± {1}", currency.Format(hoehe, false), currency.Format(AbsStdAbw, false), Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.EqualCustom"]);
            }
            else
            {
                return string.Format("{2} {0} ± {1:0.#%}", currency.Format(hoehe, false), RelStdAbw, Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.EqualCustom"]);
            }
        }

        /// <summary>
        /// Bracketed bounds from CMin and CMax, e.g. [90;110]; unlike the other formulas it has no
        /// html wrapper.
        /// </summary>
        public override string HtmlFormula()
        {
            return string.Format("[{0};{1}]", CMin(), CMax());
        }

        public override double Erwartungswert()
        {
            return CMitte();
        }

        /// <summary>
        /// Empty when both derived bounds are zero; in relative mode a hoehe of 0 is enough,
        /// whatever RelStdAbw holds.
        /// </summary>
        public override bool IsEmpty()
        {
            return CMin() == 0 && CMax() == 0;
        }

        /// <summary>
        /// absolute and interval have no ShouldSerialize method, so XML serialization writes them
        /// even when false.
        /// </summary>
        public Boolean absolute
        {
            get
            {
                return m_absolute;
            }
            set
            {
                if (m_absolute != value)
                {
                    m_absolute = value;
                    OnPropertyChanged("absolute");
                }
            }
        }

        public double AbsStdAbw
        {
            get
            {
                return m_AbsStdAbw;
            }
            set
            {
                if (m_AbsStdAbw != value)
                {
                    m_AbsStdAbw = value;
                    OnPropertyChanged("AbsStdAbw");
                }
            }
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

        public Boolean interval
        {
            get
            {
                return m_interval;
            }
            set
            {
                if (m_interval != value)
                {
                    m_interval = value;
                    OnPropertyChanged("interval");
                }
            }
        }

        public double Max
        {
            get
            {
                return m_Max;
            }
            set
            {
                if (m_Max != value)
                {
                    m_Max = value;
                    OnPropertyChanged("Max");
                }
            }
        }

        public double Min
        {
            get
            {
                return m_Min;
            }
            set
            {
                if (m_Min != value)
                {
                    m_Min = value;
                    OnPropertyChanged("Min");
                }
            }
        }

        public double RelStdAbw
        {
            get
            {
                return m_RelStdAbw;
            }
            set
            {
                if (m_RelStdAbw != value)
                {
                    m_RelStdAbw = value;
                    OnPropertyChanged("RelStdAbw");
                }
            }
        }

        /// <summary>
        /// Each numeric value is omitted from the XML when it is exactly zero and then reads back
        /// as 0.
        /// </summary>
        public Boolean ShouldSerializeMin()
        {
            return !(m_Min == 0.0);
        }

        public Boolean ShouldSerializeMax()
        {
            return !(m_Max == 0.0);
        }

        public Boolean ShouldSerializeRelStdAbw()
        {
            return !(m_RelStdAbw == 0.0);
        }

        public Boolean ShouldSerializeAbsStdAbw()
        {
            return !(m_AbsStdAbw == 0.0);
        }

        public Boolean ShouldSerializehoehe()
        {
            return !(m_hoehe == 0.0);
        }

        private Boolean m_absolute;
        private double m_AbsStdAbw;
        private double m_hoehe;
        private Boolean m_interval;
        private double m_Max;
        private double m_Min;
        private double m_RelStdAbw;
    }
}
