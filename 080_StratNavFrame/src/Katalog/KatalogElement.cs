/*
 * Wraps one named catalog entry that is either already built or still held as raw XML bytes, and
 * deserializes it on first demand. GetObject reads a loaded object without locking and otherwise
 * loads under a lock. A successful load drops the byte stream, and that is what IsLoaded reports.
 * The typed load checks the requested type against the element's known type and, when no type is
 * known, reads the XML as the requested type.
 */
using System;
using System.Xml;
using System.Xml.XPath;
using System.Xml.Serialization;


using Evdavik.Framework.Katalog;
using Evdavik;
using System.Text;

namespace StratNav.Frame.Katalog
{ /// <summary>
  /// Beschreibung eines geladenen Katalogelements
  /// </summary>
    [System.Diagnostics.DebuggerDisplay("KatalogElement {CommonName} loaded:{IsLoaded}")]
    public class KatalogElement : IKatalogElement, IAnonymKatalogElement
    {
        /// <summary>
        /// Set to null after a successful load, so its presence marks an unloaded element;
        /// XMLStream and XmlText return null from then on.
        /// </summary>
        protected KatalogStream m_xmlstream;
        protected readonly Type m_BaseType;
        protected object m_LoadedObject;
        protected readonly string m_CommonName;

        public string CommonName { get { return m_CommonName; } }

        string IKatalogElement.Name { get { return m_CommonName; } }

        public bool IsTypeKnown
        {
            get
            {
                return m_BaseType != null;
            }
        }

        public bool IsLoaded
        {
            get { return m_xmlstream == null; }
        }

        public byte[] XMLStream { get { return m_xmlstream?.stream; } }

        public string XmlText { get { return XMLStream == null ? null : Encoding.Default.GetString(XMLStream); } }

        private readonly object SynObject = new object();

        public KatalogElement(string name, Type basetype, KatalogStream xmlstream)
        {

            this.m_CommonName = name;
            this.m_BaseType = basetype;
            this.m_xmlstream = xmlstream;
        }

        public KatalogElement(string name, Type basetype, object item)
        {
            m_CommonName = name;
            // With no type given, the object's runtime type is used, so an element built this way
            // is typed and loaded at once.
            m_BaseType = basetype ?? item.GetType();
            m_LoadedObject = item;
        }

        public void EnsureLoadObject() { lock (SynObject) { if (m_LoadedObject == null) Load(); } }


        public T GetObject<T>() where T : class
        {
            if (m_LoadedObject != null)
            {
                return (T)m_LoadedObject;
            }
            lock (SynObject)
            {
                // Checked again inside the lock, because another thread may have finished loading
                // between the first check and taking the lock.
                if (m_LoadedObject == null)
                    Load<T>();
            }
            return (T)m_LoadedObject;
        }

        protected virtual void Load()
        {
            if (m_BaseType == null)
            {
                throw new InvalidOperationException("Type Not Specified");
            }
            if (XMLStream != null)
            {
                m_LoadedObject = RawKatalog.Load(XMLStream, m_BaseType);
            }
            // RawKatalog.Load reports a parse error and returns null, and that null becomes this
            // exception naming the element.
            if (m_LoadedObject == null)
                throw new InvalidOperationException("Error Loading " + CommonName);

            m_xmlstream = null;
        }

        protected virtual void Load<T>() where T : class
        {
            // When the type is known, T must be that type or one it derives from (as the loaded
            // object is cast on the fast path), and the element is read as its own type.
            if ((m_BaseType != null) & (!typeof(T).IsAssignableFrom(m_BaseType ?? typeof(T)))) { throw new InvalidOperationException("Type Mismatch"); }
            if (this.XMLStream != null) { m_LoadedObject = RawKatalog.Load(XMLStream, m_BaseType ?? typeof(T)); }
            if (m_LoadedObject == null)
                throw new InvalidOperationException("Error Loading " + CommonName);

            m_xmlstream = null;
        }
    }
}
