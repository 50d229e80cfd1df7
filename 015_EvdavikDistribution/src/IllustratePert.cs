/*
 * Holds a beta-PERT estimate as Min, Mod (also read from XML as Plan), Max and the weight lambda,
 * for XML persistence and display. Description builds localized text through the translator
 * fetched from Central, Validate lists problems, and Erwartungswert and IsEmpty read the same four
 * properties. Every setter raises OnPropertyChanged with the property name only when the value
 * actually changes.
 */
namespace Evdavik.Distribution;
using Errors;
using System;
using Destiny;
using System.Xml.Serialization;
using BaseData.teldarel.common;

    [XmlType("PERT")]
    public class IllustratePert : Illustration
    {
        /// <summary>
        /// Only lambda gets a default; Min, Mod and Max start at 0, so a new instance counts as
        /// empty.
        /// </summary>
        public IllustratePert()
        {
          m_lambda = 4;
        }
        public override string Description(currency currency)
        {
            var w = Central.Instance.Get<ILocalizeString>(Sole.Translator);
            // Each label is looked up in the translator by key, and each number, lambda included,
            // goes through currency.format.
            return String.Format("{0}, {1}={2}, {3}={4}, {5}={6} {7}={8}", 
                w["Szenario.BetaPert"],
                w["Szenario.Dreieck.Min"],currency.format(Min),
                w["Szenario.Dreieck.Mod"],currency.format(Mod),
                w["Szenario.Dreieck.Max"],currency.format(Max),
                w["Szenario.BetaPert.Lambda"],currency.format(lambda)
                );
        }
        public override string HtmlFormula()
        {
            return String.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2},{3})</html>", m_Min, m_Mod, m_Max, m_lambda);
        }
        /// <summary>
        /// Returns one message per problem joined by CRLF, or an empty string when none apply. The
        /// order checks use plain comparisons, which are false when either side is NaN, so an
        /// undefined value yields only its n.def. message.
        /// </summary>
        public override string Validate()
        {
            var liste = new System.Collections.Generic.List<string>();
            
            if (double.IsNaN(m_Max))
            {
                liste.Add("Max=n.def.");
            }
            if (double.IsNaN(m_Mod))
            {
                liste.Add("Plan=n.def.");
            }
            if (double.IsNaN(m_Min))
            {
                liste.Add("Min=n.def.");
            }
            if (Mod < Min)
            {
                liste.Add("Plan < Min");
            }
            if (Max < Mod)
            {
                liste.Add("Max < Plan");
            }
            if (Double.IsNaN(m_lambda))
            {
                liste.Add("Lambda=n.def.");
            }
            return String.Join("\r\n",liste.ToArray());
        }

        [XmlElement("Plan")]//weniger verwirrend als Mod!
        public double? __Plan__
        {
            // The getter always yields no value, so XmlSerializer writes no Plan element; the
            // property only carries a Plan value read from XML into Mod.
            get { return new double?(); }
            set {if (value.HasValue) Mod = value.Value;}
        }

        private double m_Max;
        public double Max
        {
            get { return m_Max; }
            set
            {
                if (m_Max != value)
                {
                    m_Max = value;
                    OnPropertyChanged("Max");
                }
            }
        }

        private double m_Min;
        public double Min
        {
            get { return m_Min; }
            set
            {
                if (m_Min != value)
                {
                    m_Min = value;
                    OnPropertyChanged("Min");
                }
            }
        }

        private double m_Mod;
        public double Mod
        {
            get { return m_Mod; }
            set
            {
                if (m_Mod != value)
                {
                    m_Mod = value;
                    OnPropertyChanged("Mod");
                }
            }
        }

        private double m_lambda;
        public double lambda
        {
            get { return m_lambda; }
            set
            {
                if (m_lambda != value)
                {
                    m_lambda = value;
                    OnPropertyChanged("lambda");
                }
            }
        }


        /// <summary>
        /// Mean of the three points with Mod weighted by lambda, so Min 0, Mod 3, Max 9 and lambda
        /// 4 give 21 / 6 = 3.5.
        /// </summary>
        public override double Erwartungswert()
        {
            return (Min + lambda * Mod + Max) / (lambda + 2.0);
        }

        /// <summary>
        /// Only the three points are checked; lambda plays no part.
        /// </summary>
        public override bool IsEmpty()
        {
            return Min == 0 && Max == 0 && Mod == 0;
        }
    }
