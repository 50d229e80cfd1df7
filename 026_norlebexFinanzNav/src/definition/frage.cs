/*
 * An XML-mapped question with nr and titel, whose option values come from a comma-separated
 * attribute.
 */
using System;
using System.Xml.Serialization;
using System.Globalization;

namespace norlebex.FinanzNav.definition
{
    public class frage
    {
        [XmlAttribute("options")]
        public string _options
        {
            get;
            set;
        }

        [XmlAttribute]
        public string nr
        {
            get;
            set;
        }
        [XmlText]
        public string titel
        {
            get;
            set;
        }

        [XmlIgnore]
        public double[] options
        {
            get
            {
                // The string is parsed again on every access. Parsing uses the invariant culture,
                // and a part that fails to parse becomes 0, so "1.5,x,3" gives [1.5, 0, 3].
                string[] parts = _options.Split(',');
                double[] values = new double[parts.Length];
                for (int i = 0; i < parts.Length; i++)
                    double.TryParse(parts[i], NumberStyles.Number, CultureInfo.InvariantCulture, out values[i]);
                return values;
            }
        }
    }
}
