/*
 * Describes a triangular distribution by Min, Mod and Max and supplies the text, checks and
 * expected value the Illustration base asks for. Each setter raises PropertyChanged only when the
 * value changes, XML writes each value only when it is non-zero, and a Plan element read from XML
 * is routed into Mod.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;
// using Evdavik.Bedrock.Info;

namespace Evdavik.Distribution
{
    [XmlType("Triangular")]
    public class IllustrateDreieck : Illustration
    {
        /// <summary>
        /// Joins the translated label and the three translated parameter names with their values,
        /// each formatted through currency.
        /// </summary>
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            ILocalizeString translate = Evdavik.Services._CentralServices.Translator(Central.Instance);
            return string.Format("{0}, {1}={2}, {3}={4}, {5}={6}",
                                 translate["Szenario.Dreieck"], translate["Szenario.Dreieck.Min"], currency.Format(Min, false), translate["Szenario.Dreieck.Mod"], currency.Format(Mod, false), translate["Szenario.Dreieck.Max"], currency.Format(Max, false));
        }

        public override string HtmlFormula()
        {
            return string.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2})</html>", m_Min, m_Mod, m_Max);
        }

        /// <summary>
        /// Collects one message per problem and joins them with CRLF, so a valid triangle yields an
        /// empty string. Comparisons with NaN are false, so an undefined value only produces its
        /// n.def. message; e.g. Min 5, Mod 3, Max 4 yields just Plan &lt; Min.
        /// </summary>
        public override string Validate()
        {
            List<string> text = new List<string>();
            if (Double.IsNaN(m_Max))
            {
                text.Add("Max=n.def.");
            }
            if (Double.IsNaN(m_Mod))
            {
                text.Add("Plan=n.def.");
            }
            if (Double.IsNaN(m_Min))
            {
                text.Add("Min=n.def.");
            }
            if (Mod < Min)
            {
                text.Add("Plan < Min");
            }
            if (Max < Mod)
            {
                text.Add("Max < Plan");
            }
            return String.Join("\r\n", text.ToArray());
        }

        /// <summary>
        /// Mean of a triangular distribution; Min 0, Mod 1, Max 5 gives 2.
        /// </summary>
        public override double Erwartungswert()
        {
            return (Min + Mod + Max) / 3;
        }

        /// <summary>
        /// Only an exact zero in all three counts as empty; NaN values do not.
        /// </summary>
        public override bool IsEmpty()
        {
            return Min == 0 && Max == 0 && Mod == 0;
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

        public double Mod
        {
            get
            {
                return m_Mod;
            }

            set
            {
                if (m_Mod != value)
                {
                    m_Mod = value;
                    OnPropertyChanged("Mod");
                }
            }
        }

        /// <summary>
        /// Read-only alias: a Plan element in XML sets Mod, a null leaves Mod unchanged, and
        /// ShouldSerialize__Plan__ returning false keeps the serializer from calling the throwing
        /// getter when writing.
        /// </summary>
        [XmlElement("Plan")]
        public Double? __Plan__
        {
            get
            {
                throw new NotSupportedException();
            }
            set
            {
                if (value.HasValue)
                    Mod = value.Value;
            }
        }
        public Boolean ShouldSerialize__Plan__()
        {
            return false;
        }

        /// <summary>
        /// Zero is left out of the XML and reads back as the field's default 0.
        /// </summary>
        public Boolean ShouldSerializeMin()
        {
            return !(m_Min == 0.0);
        }

        public Boolean ShouldSerializeMax()
        {
            return !(m_Max == 0.0);
        }

        public Boolean ShouldSerializeMod()
        {
            return !(m_Mod == 0.0);
        }

        private double m_Max;
        private double m_Min;
        private double m_Mod;
    }
}
