/*
 * Document whose members are SQLDocDataItem objects, each holding its value either as a live
 * object or as XML text and converting lazily between the two. The connection string may be
 * assigned only once, and Load and Save throw unless it is set. Within an item, writing DataObject
 * clears the XML, writing Xml clears the object, and both raise DataObjectChanged. Reading
 * DataObject deserializes from the XML on demand, creates a new object when the specification
 * allows, and then runs the after-load hook; item Load also reads each backward-compatible
 * specification into its own item and keeps those that yield a value.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Evdavik.BaseData
{
    /// <summary>
    /// SQL Auslesung des Dokuments und SQL save des Documents
    /// </summary>
    class SQLBasedDocument : BaseDocument
    {
        /// <summary>
        /// One connection per document, created from the connection string.
        /// </summary>
        protected SqlConnection m_conn;

        public SQLBasedDocument(DocTemplate templ) : base(templ)
        { }

        public string ConnectionString
        {
            get 
            {
                if (m_conn == null) return null;
                return m_conn.ConnectionString;
            }
            set
            {
                // A second assignment throws, so the connection cannot be swapped.
                if (m_conn != null) throw new InvalidProgramException("Reassign of SqlConnection to SqlBasedDocument not supported");
                m_conn = new SqlConnection(value);
            }
        }

        public void Load()
        {
            if (m_conn == null) throw new InvalidOperationException("No SqlConnection attached");
        }

        public void Save()
        {
            if (m_conn == null) throw new InvalidOperationException("No SqlConnection attached");
        }

        /// <summary>
        /// Every member whose specification defers to the document becomes an SQLDocDataItem.
        /// </summary>
        protected override IDocumentMember DoCreateMember(IDocumentMemberSpecification specification)
        {
            return new SQLDocDataItem(this, specification);
        }

        protected class SQLDocDataItem : IDocumentMember
        {
            private SQLBasedDocument m_document;
            private object m_dataobject = null;
            /// <summary>
            /// Serialized form of the value; only one of this and m_dataobject is authoritative at
            /// a time.
            /// </summary>
            private string m_xmlrepresentation;
            /// <summary>
            /// Filled only by Load, with the backward-compatible items that produced a value.
            /// </summary>
            private Dictionary<string, IDocumentMember> m_BackwardCompatibleMember = null;
            IDocumentMemberSpecification m_specification;

            public SQLDocDataItem(SQLBasedDocument document, IDocumentMemberSpecification specification)
            {
                m_document = document;
                m_specification = specification;
            }

            public event DataObjectChangedHandler DataObjectChanged;

            public IDocument Document { get { return m_document; } }

            public IDocumentMemberSpecification Specification { get { return m_specification; } }

            public string Name { get { return m_specification.MemberName; } }

            public Type DataType { get { return m_specification.DataType; } }

            public Dictionary<string, IDocumentMember> BackwardCompatibleMember { get { return m_BackwardCompatibleMember; } }

            void IDocumentMember.DocumentCreationFinished(IDocument doc)
            {
            }

            protected string Xml
            {
                get
                {
                    // Cached text wins; otherwise the object is serialized under a fixed element
                    // name and the result is cached.
                    if (!String.IsNullOrEmpty(m_xmlrepresentation)) return m_xmlrepresentation;

                    if (m_dataobject == null) return null;
                    m_xmlrepresentation = XmlConverter.ObjectToXMLElement(m_dataobject, "xml_member_name", true).OuterXml;
                    return m_xmlrepresentation;
                }
                set
                {
                    m_xmlrepresentation = value;
                    // Dropping the object makes the next DataObject read deserialize from the new
                    // text.
                    m_dataobject = null;
                    if (DataObjectChanged != null) DataObjectChanged(this);
                }
            }

            public object DataObject
            {
                get
                {
                    if (m_dataobject != null) return m_dataobject;
                    if (!String.IsNullOrEmpty(m_xmlrepresentation))
                    {
                        m_dataobject = XmlConverter.XMLToObject(m_xmlrepresentation, DataType);
                        // Auto-creation applies only when XML exists but deserializes to null;
                        // without any XML the getter returns null and creates nothing.
                        if ((m_dataobject == null) && m_specification.AutoCreate)
                        {
                            m_dataobject = m_specification.CreateObject(m_document);
                        }
                        if (m_dataobject != null)
                        {
                            // The specification's after-load hook runs only for a non-null object.
                            m_specification.AfterLoadObject(this);
                        }
                        return m_dataobject;
                    }
                    else return null;
                }
                set
                {
                    m_dataobject = value;
                    // Clearing the XML makes the Xml getter serialize the new object on next use.
                    m_xmlrepresentation = null;
                    if (DataObjectChanged != null) DataObjectChanged(this);
                }
            }

            public bool IsModified { get { return false; } }

            /// <summary>
            /// Clears the object and sets new XML text so the next read deserializes, then loads
            /// the backward-compatible items.
            /// </summary>
            public void Load(SQLBasedDocument doc)
            {
                m_dataobject = null;
                m_xmlrepresentation = "irgendwas";
                if (DataObjectChanged != null) DataObjectChanged(this);

                // Backward Compatibility
                if (m_specification.BackwardCompatibleSpecification != null)
                {
                    foreach (var s in m_specification.BackwardCompatibleSpecification)
                    {
                        SQLDocDataItem compat = new SQLDocDataItem(doc, s);
                        // Each item loads recursively, so older specifications of older
                        // specifications are also read; reading its DataObject triggers
                        // deserialization.
                        compat.Load(doc);
                        if (compat.DataObject != null)
                        {
                            if (m_BackwardCompatibleMember == null) m_BackwardCompatibleMember = new Dictionary<string, IDocumentMember>(StringComparer.OrdinalIgnoreCase);
                            // The dictionary is not reset between Load calls, so adding the same
                            // name again, or two backward names that differ only in case, throws
                            // ArgumentException.
                            m_BackwardCompatibleMember.Add(compat.Name, compat);
                        }
                    }
                }
            }

            public void Save()
            {
            }

            public void ClearAll()
            {
                // Resets both forms without raising DataObjectChanged.
                m_dataobject = null;
                m_xmlrepresentation = null;
            }
        }
    }
}
