using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace Evdavik.Properties
{
    /// <summary>
    /// a unique node list for accessing the child element of a XmlElement
    /// </summary>
    public class XMLUniqueNodeList
    {
        /// <summary>
        /// Keys compare case-insensitively under the invariant culture.
        /// </summary>
        protected readonly Dictionary<string, XmlElement> m_dict;

        /// <summary>
        /// create a new instance from an enumeration of XmlElements
        /// </summary>
        /// <param name="elements">enumeration of elements</param>
        public XMLUniqueNodeList(IEnumerable<XmlElement> elements)
        {
            m_dict = new Dictionary<string, XmlElement>(StringComparer.InvariantCultureIgnoreCase);
            // A null sequence, including a null parent, gives an empty list.
            if (elements == null) return;
            foreach (var item in elements)
            {
                // Indexer assignment keeps only the last of several elements sharing a name,
                // ignoring case.
                m_dict[item.Name] = item;
            }
        }
        /// <summary>
        /// create an instance from an XmlElement
        /// </summary>
        /// <param name="parent">parent element of elements to be included in the collection</param>
        public XMLUniqueNodeList(XmlElement parent) : this(parent?.ChildNodes.OfType<XmlElement>()) { }
        /// <summary>
        /// create an empty instance
        /// </summary>
        public XMLUniqueNodeList() : this((IEnumerable<XmlElement>)null) { }

        /// <summary>
        /// gets the total count of elements
        /// </summary>
        public int Count { get { return m_dict.Count; } }
        /// <summary>
        /// get an array of the included XmlElements
        /// </summary>
        public XmlElement[] Elements { get { return m_dict.Values.ToArray(); } }
        /// <summary>
        /// get an element by its name
        /// </summary>
        /// <param name="name">name of the element</param>
        /// <returns>null if element does not exist, else the element with the given name</returns>
        public XmlElement this[string name]
        {
            get
            {
                XmlElement ret;
                // A missing name returns null instead of throwing.
                if (!m_dict.TryGetValue(name, out ret)) return null;
                return ret;
            }
            set
            {
                // Assigning replaces any element already stored under that name; a null value is
                // stored as is.
                m_dict[name] = value;
            }
        }
    }
}
