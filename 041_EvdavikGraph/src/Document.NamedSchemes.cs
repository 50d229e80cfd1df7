/*
 * Keeps an ordered list of named schemas, each pairing a Name with an xmlfile string, in a shape
 * XmlSerializer writes as repeated Schema elements with both values as attributes. The list is
 * only reachable through array copies, Add and SortAndDelete, which reorders it to a given name
 * list and drops every entry not named.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Graph;
using Evdavik.Algebra;
using System.Xml.Serialization;

namespace Evdavik.Graph
{
    // ein benanntes Schema
    public class NamedSchema
    {
        [XmlAttribute]
        public string Name;
        [XmlAttribute]
        public string xmlfile;
        public NamedSchema() { }
    }

    // Container für die Schemata
    public class NamedSchemes
    {
        public NamedSchemes()
        {
            m_schemes = new List<NamedSchema>();
        }
        [XmlElement("Schema")]
        public NamedSchema[] Schemes
        {
            // Returns a new array on each call, so replacing slots in it leaves the list
            // unchanged; the NamedSchema objects themselves are shared.
            get => m_schemes.ToArray();
            set
            {
                m_schemes.Clear();
                // A null value leaves the list empty instead of throwing.
                if (value != null)
                    m_schemes.AddRange(value);
            }
        }

        public string[] Names
        {
            get
            {
                // Names come out in list order; a schema with a null Name yields a null entry.
                string[] ret = new string[m_schemes.Count];
                for (int i = 0; i < m_schemes.Count; i++)
                    ret[i] = m_schemes[i].Name;
                return ret;
            }
        }

        public void Add(NamedSchema area)
        {
            m_schemes.Add(area);
        }

        protected List<NamedSchema> m_schemes;

        /// <summary>
        /// Sortiert nach dem in vorgegebenen Feldern steht und löscht alle
        /// anderen
        /// </summary>
        /// <param name="names">Liste der Namen nach der sortiert wird</param>
        public void SortAndDelete(string[] names)
        {
            // Example: schemes A, B, C and names "c", "a", "x" give C, A; B is dropped and "x"
            // matches nothing.
            List<NamedSchema> idx = new List<NamedSchema>();
            for (int i = 0; i < names.Length; i++)
            {
                for (int j = 0; j < m_schemes.Count; j++)
                {
                    if (String.Equals(m_schemes[j].Name, names[i], StringComparison.OrdinalIgnoreCase))
                    {
                        idx.Add(m_schemes[j]);
                        // Removing the match makes a repeated name pick the next schema with that
                        // name, case-insensitively; break keeps it to one per name.
                        m_schemes.RemoveAt(j);
                        break;
                    }
                }
            }
            m_schemes = idx;
        }
    }

}
