/*
 * XML-mapped definitions of question catalogues. Erfolgspotentiale holds its questions, and
 * assigning them sorts each question's options by value and averages the low, middle and high
 * option values into MinValue, MeanValue and MaxValue. Krisenfragen adds traffic-light thresholds
 * and a best/middle/worst weighting. Ampel maps a value to a light in either threshold direction,
 * and choice compares by Value so options can be sorted.
 */
using System.Xml.Serialization;
using norlebex.GFAnalyse.interfaces;
using System.Linq;
using Evdavik.Render;

namespace norlebex.GFAnalyse.definition
{
    public class Krisenfragen : Erfolgspotentiale
    {
        [XmlElement("ampel")]
        public Ampel ampel;
        [XmlElement("wichtung")]
        public GesamtWichtung wichtung;
        public Krisenfragen() : base() { }
    }

    [XmlType("Erfolgspotentiale")]
    public class Erfolgspotentiale
    {
        public float MinValue { get; set; }
        public float MeanValue { get; set; }
        public float MaxValue { get; set; }
        protected Frage[] m_fragen;
        [XmlElement("frage")]
        public Frage[] Fragen
        {
            get
            {
                return m_fragen;
            }
            // Each question needs at least five options. Indexes 0, 2 and 4 are the lowest, middle
            // and highest only when there are exactly five. Options 1 to 5 give Min 1, Mean 3, Max
            // 5. An empty array yields NaN through 0/0.
            set
            {
                m_fragen = value;
                float minvalue = 0, maxvalue = 0, meanvalue = 0;
                foreach (var frage in m_fragen)
                {
                    // sortiere nach Werten
                    System.Array.Sort(frage.Options);
                    minvalue += frage.Options[0].Value;
                    meanvalue += frage.Options[2].Value;
                    maxvalue += frage.Options[4].Value;
                }
                MinValue = minvalue / Fragen.Length;
                MeanValue = meanvalue / Fragen.Length;
                MaxValue = maxvalue / Fragen.Length;
            }
        }
        public Erfolgspotentiale() : base() { }

        public Frage FindFrage(string nr)
        {
            // Returns null when no question has that number.
            return Fragen.FirstOrDefault(x => x.Nr == nr);
        }
        public float OptionToResult(int opt)
        {
            if (opt < 0) return float.NaN;
            // Averages option opt across all questions without sorting again; opt beyond the option
            // count throws.
            return Fragen.Average(x => x.Options[opt].Value);
        }
        /// <summary>
        /// Maps a result onto the 0..4 option scale: MinValue goes to 0, MeanValue to 2 and
        /// MaxValue to 4. With 1, 3 and 5, a result of 4 gives 3.
        /// </summary>
        public float ResultToOption(float result)
        {
            // lineare Interpolation
            if (result < MeanValue)
                return 2 * (result - MinValue) / (MeanValue - MinValue);
            return 2 + 2 * (result - MeanValue) / (MaxValue - MeanValue);
        }
    }
    [XmlType("frage")]
    public class Frage
    {
        [XmlElement("nr")]
        public string Nr { get; set; }
        [XmlElement("titel")]
        public string Titel { get; set; }
        [XmlElement("text")]
        public string Text { get; set; }
        [XmlElement("option")]
        public choice[] Options { get; set; }
        [XmlElement("helppage")]
        public string HelpPage { get; set; }
        [XmlElement("perSGF")]
        public bool PerSGF { get; set; }
        public Frage() : base() { }

        /// <summary>
        /// Counts from the end, so opt 0 is the last option. With five options, opt 1 reads
        /// Options[3]. An index outside the array returns NaN.
        /// </summary>
        public float OptionToResult(int opt)
        {
            if ((opt >= 0) & (opt < Options.Length))
                return Options[Options.Length - 1 - opt].Value;
            return float.NaN;
        }
    }
    public class Ampel
    {
        [XmlElement("yellowgreen")]
        public double YellowGreen { get; set; }
        [XmlElement("redyellow")]
        public double RedYellow { get; set; }
        public Ampel() : base() { }
        /// <summary>
        /// When RedYellow 2 is below YellowGreen 3, 1.5 is red, 2.5 is yellow and 3 is green. Equal
        /// thresholds take the descending branch.
        /// </summary>
        public AmpelLight Light(double value)
        {
            if (RedYellow < YellowGreen)
            {
                // aufsteigende Skalierung: niedrige Werte sind rot
                if (value < RedYellow)
                    return AmpelLight.Red;
                if (value < YellowGreen)
                    return AmpelLight.Yellow;
                return AmpelLight.Green;
            }
            // absteigende Skalierung: hohe Werte sind rot
            if (value < YellowGreen)
                return AmpelLight.Green;
            if (value < RedYellow)
                return AmpelLight.Yellow;
            return AmpelLight.Red;
        }
    }
    public class choice : System.IComparable
    {
        [XmlAttribute("value")]
        public float Value { get; set; }
        [XmlText]
        public string Text { get; set; }
        public choice() : base() { }
        /// <summary>
        /// Comparing with an object that is not a choice throws an InvalidCastException.
        /// </summary>
        public int CompareTo(object obj)
        {
            return this.Value.CompareTo(((choice)obj).Value);
        }
    }


    [XmlType("gesamtwichtung")]
    public class GesamtWichtung
    {
        [XmlElement("best")]
        public double Best { get; set; }
        [XmlElement("middle")]
        public double Middle { get; set; }
        [XmlElement("worst")]
        public double Worst { get; set; }
        /// <summary>
        /// Not serialized; RenderKrise divides the weighted result by this sum.
        /// </summary>
        [XmlIgnore]
        public double Sum { get { return Best + Middle + Worst; } }
        public GesamtWichtung() : base() { }
    }
}
