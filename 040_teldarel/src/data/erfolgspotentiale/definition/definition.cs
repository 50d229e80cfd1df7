/*
 * Describes the quick-check definition that XmlSerializer reads: perspectives that hold questions,
 * each question with scored options and measures, plus information texts. Quickcheck finds
 * questions by nr across all perspectives and converts between an option index and a result value,
 * where a result is the negated option value.
 */
using System;
using System.Linq;
using System.Xml.Serialization;

namespace teldarel.data.erfolgspotentiale.definition
{
    public class choice
    {
        [XmlText()]
        public string text { get; set; }

        [XmlAttribute()]
        public float value { get; set; }
    }

    public class frage
    {
        [XmlElement("massnahme")]
        public string[] massnahmen { get; set; }

        public string nr { get; set; }

        public string titel { get; set; }

        [XmlElement("option")]
        public choice[] options { get; set; }

        public string text { get; set; }

        public string helppage { get; set; }
    }

    public struct information
    {
        [XmlAttribute()]
        public string title { get; set; }
        [XmlText()]
        public string message { get; set; }
    }

    public class Perspektive
    {
        [XmlElement("frage")]
        public frage[] fragen { get; set; }

        public string nr { get; set; }

        public string comment { get; set; }

        public string bezeichnung { get; set; }

        public frage this[string index]
        {
            get
            {
                // Returns null when no question has that nr.
                return fragen.FirstOrDefault(x => x.nr == index);
            }
        }
    }
    
    [XmlType("Quickcheck")]
    public class Quickcheck
    {
        [XmlElement("perspektive")]
        public Perspektive[] perspektiven { get; set; }

        [XmlElement()]
        public information[] verknuepfung { get; set; }

        [XmlElement()]
        public information[] plausibel { get; set; }

        public frage FindFrage(string nr)
        {
            // Perspectives are searched in order, so a question nr that is repeated in a later
            // perspective is never returned.
            return perspektiven.SelectMany(p => p.fragen).FirstOrDefault(f => f.nr == nr);
        }

        public float OptionToResult(string nr, int opt)
        {
            var frage = FindFrage(nr);
            if (frage == null)
                return float.NaN;
            // An index outside the options gives NaN; option value 3 gives the result -3.
            if (opt < 0 | opt >= frage.options.Length)
                return float.NaN;
            return -frage.options[opt].value;
        }

        public int ResultToOption(string nr, string result)
        {
            var frage = FindFrage(nr);
            if (frage != null)
            {
                double antwort;
                // Parses with the current culture and NumberStyles.Any, then returns the first
                // option whose negated value lies within 0.001 of the result, e.g. "-3" finds the
                // option with value 3. An unknown nr, unparsable text or no match gives -1.
                if (!double.TryParse(result, System.Globalization.NumberStyles.Any, null, out antwort))
                    return -1;
                for (int i = 0; i < frage.options.Length; i++)
                {
                    if (Math.Abs(-frage.options[i].value - antwort) < 0.001)
                        return i;
                }
            }
            return -1;
        }

        public Perspektive this[string index]
        {
            get
            {
                // Returns null when no perspective has that nr.
                foreach (var item in perspektiven)
                {
                    if (item.nr == index)
                        return item;
                }
                return null;
            }
        }
    }
}
