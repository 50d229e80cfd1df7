/*
 * Stores named numeric values in a case-insensitive dictionary and exposes them by name, through
 * four fixed-name properties, and as raw XML elements for XmlSerializer. Serialization goes
 * through the all property: writing turns each entry into an element named after its key, and
 * reading replaces the whole table with the elements whose text parses as a number.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace teldarel.data
{
    public class Zukunftspotential
    {
        private readonly Dictionary<string, double> table;

        public Zukunftspotential() 
        {
            table = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        }

        protected Zukunftspotential(Dictionary<string, double> table)
        {
            // Copies the entries into a new dictionary that also ignores case, so the clone and
            // the original change independently.
            this.table = new Dictionary<string, double>(table, StringComparer.OrdinalIgnoreCase);
        }

        public Zukunftspotential Clone()
        {
            return new Zukunftspotential(table);
        }

        [XmlIgnore]
        public double banken
        {
            get { return this["banken"]; }
        }

        [XmlIgnore]
        public double branchen
        {
            get { return this["branchen"]; }
        }

        [XmlIgnore]
        public double erfolgspotentiale
        {
            get { return this["erfolgspotentiale"]; }
        }

        [XmlIgnore]
        public double finanzen
        {
            get { return this["finanzen"]; }
        }

        /// <summary>
        /// A missing name reads as NaN, so banken, branchen and the others are NaN when absent; the
        /// setter adds or overwrites.
        /// </summary>
        public double this[string item]
        {
            get 
            {
                double retVal;
                if (!table.TryGetValue(item, out retVal))
                    return Double.NaN;
                return retVal; 
            }
            set 
            { 
                table[item] = value; 
            }
        }

        [XmlAnyElement()]
        public XmlElement[] all
        {
            get 
            {
                var document = new XmlDocument();
                List<XmlElement> list = new List<XmlElement>();
                foreach (var kvp in table)
                {
                    var item = document.CreateElement(kvp.Key);
                    // Invariant culture keeps the decimal point, e.g. 1.5 is written as "1.5"
                    // whatever the current culture.
                    item.InnerText = kvp.Value.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
                    list.Add(item);
                }
                return list.ToArray();
            }
            set
            {
                // Elements whose text does not parse are dropped; a second element whose name
                // matches an earlier one ignoring case makes Add throw. Example:
                // <Banken>2.5</Banken> makes this["banken"] return 2.5.
                table.Clear();
                foreach (System.Xml.XmlElement item in value)
                {
                    double np;
                    if (double.TryParse(item.InnerText, System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out np))
                        table.Add(item.Name, np);
                }
            }
        }
    }


}
