/*
 * One XML-mapped soft-facts perspective made of question groups. It converts between a question's
 * option index and a numeric result, and the result is always the negated option value.
 */
using System;
using System.Xml.Serialization;

namespace norlebex.FinanzNav.definition
{
    [XmlType ("Perspektive")]
    public class Perspektive
    {
        [XmlAttribute]
        public string title;
        [XmlAttribute]
        public string nr;
 
        [XmlElement("FrageGruppe")]
        public FrageGruppe[] gruppen;

        /// <summary>
        /// Searches the groups in order and then the questions inside each group, and returns the
        /// first question with this nr in the whole perspective.
        /// </summary>
        public frage FindFrage(string nr)
        {
            foreach (FrageGruppe g in gruppen )
            {
                foreach (frage f in g.fragen)
                {
                    if ( f.nr == nr )
                        return f;
                }
            }

            return null;
        }

        /// <summary>
        /// For options "1,2,3" and opt 1 this returns -2. An unknown question or an index outside
        /// the options returns NaN.
        /// </summary>
        public double OptionToResult(string nr, int opt)
        {
            frage f = FindFrage(nr);
            if (f == null) return double.NaN;
            if (opt < 0 | opt >= f.options.Length) return double.NaN;

           return -(f.options[opt]);
        }

        /// <summary>
        /// Returns the index of the option whose sign-inverted value is within 0.001 of the parsed result, or -1.
        /// </summary>
        public int ResultToOption(string nr, string result)
        {
            frage f = FindFrage(nr);

            if (f != null)
            {
                double r;
                // Parses with NumberStyles.Any and the current culture, so a result like "-2"
                // matches option value 2.
                if (!double.TryParse(result, System.Globalization.NumberStyles.Any, null, out r))
                    return -1;

                for (int i = 0; i < f.options.Length; i++)
                {
                    if (Math.Abs(-f.options[i] - r) < 0.001)
                        return i;
                }
            }

            return -1;
        }

        /// <summary>
        /// Returns the first group whose nr equals the key, or null.
        /// </summary>
        public FrageGruppe this[string index]
        {
            get
            {
                foreach (FrageGruppe g in gruppen)
                {
                    if (g.nr == index)
                        return g;
                }
                return null;
            }
        }
    }
}
