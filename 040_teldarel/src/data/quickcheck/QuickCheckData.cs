/*
 * Holds quick-check answers as raw strings grouped by perspective, with lookups by answer nr
 * across all perspectives. Answer texts and weights stay as text, and an unknown nr or an empty
 * weight reads as weight "1".
 */
using System.Linq;
using System.Xml.Serialization;

namespace teldarel.data.quickcheck
{
    public class antwort
    {
        [XmlText()]
        public string answer { get; set; }
        [XmlAttribute()]
        public string nr { get; set; }
        [XmlAttribute()]
        public string wichtung { get; set; }

    }

    public class Perspektive
    {
        [XmlElement]
        public antwort[] antworten { get; set; }

        [XmlAttribute()]
        public string nr { get; set; }

        public antwort this[string index]
        {
            get
            {
                // Returns null when no answer has that nr.
                return antworten.FirstOrDefault(t => t.nr == index);
            }
            set
            {
                // Only the first answer with that nr is replaced.
                for (var i = 0; i < antworten.Length; i++)
                {
                    if (antworten[i].nr == index)
                    {
                        antworten[i] = value;
                        break;
                    }
                }
            }
        }
    }

    public class Quickcheck
    {
        [XmlElement("Perspektive")]
        public Perspektive[] perspektiven { get; set; }

        private antwort Antwort(string index)
        {
            // Takes the answer from the first perspective that contains the nr.
            return perspektiven.Select(p => p[index]).FirstOrDefault(x => x != null);
        }

        public string get_antwort(string index)
        {
            var a = Antwort(index);
            return a != null ? a.answer : null;
        }

        public void set_antwort(string index, string value)
        {
            var a = Antwort(index);
            if (a != null)
                a.answer = value;
        }

        public Perspektive this[string index]
        {
            get
            {
                return perspektiven.FirstOrDefault(p => p.nr == index);
            }
        }

        public string get_wichtung(string index)
        {
            var a = Antwort(index);
            if (a != null)
            {
                if (a.wichtung != string.Empty)
                    return a.wichtung;
                return "1";
            }
            return "1";
        }

        public void set_wichtung(string index, string value)
        {
            var a = Antwort(index);
            if (a != null)
                a.wichtung = double.Parse(value) < 0 ? string.Empty : value;
        }

    }
}
