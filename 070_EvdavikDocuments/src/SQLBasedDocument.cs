/*
 * Document whose members keep their value either as an object or as an XML string and convert
 * lazily between the two. Its storage is an SqlConnection, attached once through ConnectionString.
 * Each member is an SQLDocDataItem. Load on an item resets its value and recursively loads items
 * for the specification's backward-compatible specifications, keeping those that yield an object.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Xml;

namespace Evdavik.Documents
{
    internal class SQLBasedDocument : BaseDocument
    {

        protected SqlConnection m_conn;

        public SQLBasedDocument(DocTemplate templ) : base(templ)
        {

        }

        /// <summary>
        /// The connection can be assigned once; a second assignment throws. Load and Save throw
        /// InvalidOperationException until it is set.
        /// </summary>
        public string ConnectionString
        {
            get => m_conn?.ConnectionString;
            set
            {
                if (m_conn != null)
                    throw new InvalidProgramException("Reassign of SqlConnection to SqlBasedDocument not supported");
                m_conn = new SqlConnection(value);
            }
        }

        public void Load()
        {
            if (m_conn == null)
                throw new InvalidOperationException("No SqlConnection attached");

        }
        public void Save()
        {
            if (m_conn == null)
                throw new InvalidOperationException("No SqlConnection attached");

        }

        protected override IDocumentMember DoCreateMember(IDocumentMemberSpecification specification)
        {
            return new SQLDocDataItem(this, specification);
        }

        /// <summary>
        /// Keeps one current form at a time: setting the object clears the XML string, and setting
        /// the XML string clears the object. Each setter raises DataObjectChanged.
        /// </summary>
        protected class SQLDocDataItem : IDocumentMember
        {
            private SQLBasedDocument m_document;

            public event DataObjectChangedHandler DataObjectChanged;

            public IDocument Document => m_document;

            public IDocumentMemberSpecification Specification => m_specification;

            private object m_dataobject;
            private string m_xmlrepresentation;
            private Dictionary<string, IDocumentMember> m_BackwardCompatibleMember;

            public string Name
            {
                get
                {
                    return m_specification.MemberName;
                }
            }

            public Type DataType => m_specification.DataType;

            public Dictionary<string, IDocumentMember> BackwardCompatibleMember => m_BackwardCompatibleMember;

            private IDocumentMemberSpecification m_specification;

            public SQLDocDataItem(SQLBasedDocument document, IDocumentMemberSpecification specification)
            {
                this.m_document = document;
                this.m_specification = specification;
            }

            void IDocumentMember.DocumentCreationFinished(IDocument doc)
            {
            }


            /// <summary>
            /// The getter serializes the object once and caches the string; an empty string counts
            /// as no XML.
            /// </summary>
            protected string Xml
            {
                get
                {
                    if (!String.IsNullOrEmpty(m_xmlrepresentation))
                        return m_xmlrepresentation;
                    if (m_dataobject == null)
                        return null;
                    m_xmlrepresentation = XmlConverter.ObjectToXMLElement(m_dataobject, "xml_member_name", true).OuterXml;
                    return m_xmlrepresentation;
                }
                set
                {
                    m_xmlrepresentation = value;
                    m_dataobject = null;
                    DataObjectChanged?.Invoke(this);
                }
            }

            /// <summary>
            /// On the first read the XML string is deserialized and the object cached. If that
            /// yields null and AutoCreate is set, a new object is created, and any resulting object
            /// goes through AfterLoadObject. With no XML string the result is null even when
            /// AutoCreate is set.
            /// </summary>
            public object DataObject
            {
                get
                {
                    if (m_dataobject != null)
                        return m_dataobject;
                    if (!string.IsNullOrEmpty(m_xmlrepresentation))
                    {
                        m_dataobject = XmlConverter.XMLToObject(m_xmlrepresentation, DataType);
                        if (m_dataobject == null && m_specification.AutoCreate)
                        {
                            m_dataobject = m_specification.CreateObject(m_document);
                        }
                        if (m_dataobject != null)
                        {
                            m_specification.AfterLoadObject(this);
                        }
                        return m_dataobject;
                    }
                    return null;
                }

                set
                {
                    m_dataobject = value;
                    m_xmlrepresentation = null;
                    DataObjectChanged?.Invoke(this);
                }
            }

            public bool IsModified => false;
            public void Load(SQLBasedDocument doc)
            {
                m_xmlrepresentation = "irgendwas";
                m_dataobject = null;
                DataObjectChanged?.Invoke(this);
                // Old-format members are keyed case-insensitively, and only those whose DataObject
                // is non-null are kept. A duplicate name makes Dictionary.Add throw.
                if (m_specification.BackwardCompatibleSpecification != null)
                {
                    SQLDocDataItem d;

                    foreach (var v in m_specification.BackwardCompatibleSpecification)
                    {
                        d = new SQLDocDataItem(doc, v);
                        d.Load(doc);
                        if (d.DataObject != null)
                        {
                            if (m_BackwardCompatibleMember == null)
                            {
                                m_BackwardCompatibleMember = new Dictionary<string, IDocumentMember>(StringComparer.OrdinalIgnoreCase);
                            }
                            m_BackwardCompatibleMember.Add(d.Name, d);
                        }
                    }

                }
            }

            public void Save()
            {
            }

            /// <summary>
            /// Drops both forms without raising DataObjectChanged.
            /// </summary>
            public void ClearAll()
            {
                m_dataobject = null;
                m_xmlrepresentation = null;
            }
        }
    }
}
