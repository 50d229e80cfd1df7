/*
 * An XML-mapped group of questions, identified by its nr attribute; the string indexer returns the
 * first question whose nr equals the key, or null when none does.
 */
using System.Xml.Serialization;

namespace norlebex.FinanzNav.definition
{
    public class FrageGruppe
    {
        [XmlAttribute]
        public string nr;

        public string bezeichnung;
        public string comment;

        [XmlElement("frage")]
        public frage[] fragen;

        public frage this[string index]
        {
            get
            {
                for (int i = 0; i < fragen.Length; i++)
                {
                    if (fragen[i].nr == index)
                        return fragen[i];
                }

                return null;
            }
        }
    }
}
