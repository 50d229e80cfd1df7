/*
 * Keeps a document's members in one XmlDocument, one child element of the root per member, named
 * by the specification's ExternalName. Each member created through the document becomes an
 * XmlDocDataItem in Chunks. LoadData binds each chunk to its element and then calls the
 * extensions' AfterLoad; SaveData runs the BeforeSave hooks and writes each persisted chunk's
 * object back into the XML. A chunk converts its element into an object lazily, on the first
 * DataObject read. BackupXmlDocument and RestoreXmlDocument stack XmlDocuments, so SaveData can
 * write copies into another document while each chunk keeps its original element.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Evdavik.Services;

namespace Evdavik.Documents
{
    public class XMLBasedDocument : BaseDocument
    {
        protected XmlDocument m_doc;
        protected List<XmlDocDataItem> m_chunks;
        /// <summary>
        /// Documents set aside by BackupXmlDocument. While any are present, SaveData writes copies
        /// instead of updating the chunks' own elements.
        /// </summary>
        List<XmlDocument> m_backup;

        public XMLBasedDocument(DocTemplate templ) : base(templ)
        {

        }
        [System.Xml.Serialization.XmlIgnore]
        public List<XmlDocDataItem> Chunks => m_chunks ?? (m_chunks = new List<XmlDocDataItem>());
       
        /// <summary>
        /// Can be assigned only while no document is attached, which includes the state after
        /// BackupXmlDocument.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public XmlDocument XmlDocument
        {
            get => m_doc;
            set
            {
                if (m_doc != null)
                    throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
                m_doc = value;
            }
        }

        /// <summary>
        /// member serves as an XPath relative to the root element. Only the first match is kept and
        /// later matches are removed from the root, so two &lt;Title&gt; children under the root
        /// leave one. When nothing matches, a new empty element is appended if GenerateIfNotExists
        /// is set; otherwise the result is null.
        /// </summary>
        internal XmlElement GetChildNode(string member, bool GenerateIfNotExists)
        {
            if (m_doc == null)
                throw new InvalidOperationException("No XMLDocument attached");

            var nodelist = m_doc.DocumentElement.SelectNodes(member);
            XmlElement node = null;
            if (nodelist.Count > 0)
            {
                node = (XmlElement)nodelist[0];
                if (nodelist.Count > 1)
                {
                    for (int i = 1; i < nodelist.Count; ++i)
                    {
                        m_doc.DocumentElement.RemoveChild(nodelist[i]);
                    }
                }
            }
            if (node == null)
            {
                if (GenerateIfNotExists)
                {
                    node = m_doc.CreateElement(member);
                    m_doc.DocumentElement.AppendChild(node);
                }
            }
            return node;
        }
        /// <summary>
        /// A document can be loaded once. Setting XmlResolver to null means no external DTDs or
        /// entities are fetched during parsing. The file name becomes the document name.
        /// </summary>
        public void Load(string filename)
        {
            if (m_doc != null)
                throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
            m_doc = new XmlDocument();
            m_doc.XmlResolver = null;
            m_doc.Load(filename);

            m_name = filename;
        }

        public void Load(System.IO.Stream str, string documentname)
        {
            if (m_doc != null)
                throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
            m_doc = new XmlDocument();
            m_doc.XmlResolver = null;
            m_doc.Load(str);
            m_name = documentname;
        }

        /// <summary>
        /// Writes the XML as it stands, so SaveData has to run first to put the members' current
        /// objects into it. This overload renames the document; the plain stream overload does not.
        /// </summary>
        public void Save(string filename)
        {
            XmlDocument.Save(filename);
            m_name = filename;
        }

        public void Save(System.IO.Stream str)
        {
            XmlDocument.Save(str);

        }

        public void SaveAs(System.IO.Stream str, string filename)
        {
            XmlDocument.Save(str);
            m_name = filename;
        }

        /// <summary>
        /// Loads every chunk before any extension's AfterLoad, so extensions see fully loaded
        /// members. With no members created yet there is nothing to load.
        /// </summary>
        public void LoadData()
        {

            if (m_doc == null)
                throw new InvalidOperationException("No XMLDocument attached");
            foreach (var c in this.Chunks)
            {
                c.Load(this);
            }
            foreach (var x in m_extensions)
            {
                x.AfterLoad();
            }
        }
        /// <summary>
        /// The order matters: extensions' BeforeSave runs first, then each chunk's BeforeSave
        /// (where XmlComputedItem copies its computed value), then the write. Only chunks with a
        /// non-empty name and Lability OnXmlDocument or PhysicalSave are written; Transient ones
        /// are skipped.
        /// </summary>
        public void SaveData()
        {

            if (m_doc == null)
                throw new InvalidOperationException("No XMLDocument attached");

            foreach (var x in m_extensions)
            {
                x.BeforeSave();
            }
            foreach (var c in this.Chunks)
            {
                c.BeforeSave();
            }
            // Without a backup, each chunk rewrites its own element. After BackupXmlDocument and
            // the assignment of a new XmlDocument, SaveCopy appends fresh elements to the new
            // document and leaves the original elements untouched.
            if (m_backup == null || m_backup.Count == 0)
            {
                foreach (var c in this.m_chunks)
                {
                    if (!string.IsNullOrEmpty(c.Name))
                        if (c.Specification.Lability == Lability.OnXmlDocument || c.Specification.Lability == Lability.PhysicalSave)
                        {
                            c.Save(m_doc);
                        }
                }
            }
            else
            {
                foreach (var c in this.m_chunks)
                {
                    if (!string.IsNullOrEmpty(c.Name))
                        if (c.Specification.Lability == Lability.OnXmlDocument || c.Specification.Lability == Lability.PhysicalSave)
                        {
                            c.SaveCopy(m_doc);
                        }
                }
            }
        }

        /// <summary>
        /// Registering the item in Chunks is what lets LoadData and SaveData reach the member.
        /// </summary>
        protected override IDocumentMember DoCreateMember(IDocumentMemberSpecification specification)
        {
            var item = new XmlDocDataItem(this, specification);
            Chunks.Add(item);
            return item;
        }

        /// <summary>
        /// Sets the current document aside and detaches it, so LoadData and SaveData throw until
        /// XmlDocument is set again. Backups stack: RestoreXmlDocument brings back the most recent
        /// one, replacing whatever is attached, and throws if nothing was backed up.
        /// </summary>
        public void BackupXmlDocument()
        {
            if (m_backup == null)
                m_backup = new List<XmlDocument>();
            m_backup.Add(m_doc);
            m_doc = null;
        }

        public void RestoreXmlDocument()
        {
            m_doc = m_backup.Last();
            m_backup.RemoveAt(m_backup.Count - 1);
        }

        /// <summary>
        /// A member's storage: m_xmlrepresentation is its element in the document, m_dataobject the
        /// deserialized value, and either can be null.
        /// </summary>
        public class XmlDocDataItem : IDocumentMember
        {
            private readonly XMLBasedDocument m_document;



            protected object m_dataobject;
            protected XmlElement m_xmlrepresentation;
            private Dictionary<string, IDocumentMember> m_BackwardCompatibleMember;
            private readonly IDocumentMemberSpecification m_specification;

            public XmlDocDataItem(XMLBasedDocument document, IDocumentMemberSpecification specification)
            {
                this.m_specification = specification ?? throw new ArgumentNullException("specification");
                m_document = document;
            }

            public override string ToString() => $"XmlDocDataItem {m_specification.MemberName}-{m_specification.DataType.Name} XmlData:{m_xmlrepresentation != null} ObjectData:{m_dataobject != null}";

            void IDocumentMember.DocumentCreationFinished(IDocument doc)
            {
            }

            public IDocument Document => m_document;

            public IDocumentMemberSpecification Specification => m_specification;

            public string Name => m_specification.MemberName;

            public Type DataType => m_specification.DataType;

            public Dictionary<string, IDocumentMember> BackwardCompatibleMember => m_BackwardCompatibleMember;

            public event DataObjectChangedHandler DataObjectChanged;

            public virtual void BeforeSave()
            {

            }

            /// <summary>
            /// Conversion failures go to the central error handler and are not rethrown.
            /// m_dataobject then stays null, so the getter may auto-create an object.
            /// </summary>
            protected virtual void XmlToObject(XmlElement xml)
            {
                try
                {
                    m_dataobject = XmlConverter.XMLToObject(xml, this.DataType);
                    DataObjectChanged?.Invoke(this);
                }
                catch (Exception ee)
                {
                    Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ee);
                }
            }

            protected virtual void ObjectToXML(XmlElement xml)
            {
                try
                {
                    XmlConverter.ObjectToXML(m_dataobject, xml, true);
                }
                catch (Exception ee)
                {
                    Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ee);
                }
            }

            /// <summary>
            /// The lock is taken on the specification, which members of several documents can
            /// share, so first reads of those members wait for each other. The repeated null check
            /// inside the lock lets only one thread convert the element. Steps: element to object,
            /// else AutoCreate, then AfterLoadObject for any non-null result.
            /// </summary>
            public object DataObject
            {
                get
                {
                    if (m_dataobject != null)
                        return m_dataobject;
                    lock (this.m_specification)
                    {
                        if (null == m_dataobject)
                        {
                            if (m_xmlrepresentation != null)
                            {
                                XmlToObject(m_xmlrepresentation);
                            }
                            if (m_dataobject == null && m_specification.AutoCreate)
                            {
                                m_dataobject = m_specification.CreateObject(m_document);
                            }
                            if (m_dataobject != null)
                            {
                                m_specification.AfterLoadObject(this);
                            }
                        }
                    }
                    return m_dataobject;
                }
                // A different object clears the old element's content and attributes at once. The
                // element stays in the document, empty, until Save writes the new object.
                set
                {
                    if (m_dataobject != value)
                    {
                        m_dataobject = value;
                        m_xmlrepresentation?.RemoveAll();
                        DataObjectChanged?.Invoke(this);
                    }
                }
            }



            public bool IsModified => false;

            /// <summary>
            /// A missing element is created only for OnXmlDocument members with a non-empty name
            /// and AutoCreate off; otherwise it may stay null. Loading discards the cached object,
            /// so the next DataObject read converts the element again.
            /// </summary>
            public void Load(XMLBasedDocument doc)
            {
                m_xmlrepresentation = doc.GetChildNode(m_specification.ExternalName, m_specification.Lability == Lability.OnXmlDocument && !string.IsNullOrEmpty(m_specification.MemberName) && !m_specification.AutoCreate);
                m_dataobject = null;
                m_BackwardCompatibleMember = null;
                var backWA = m_specification.BackwardCompatibleSpecification;
                if (backWA != null)
                {
                    XmlDocDataItem d;

                    foreach (var v in backWA)
                    {
                        if (v is MemberSpecification ms)
                        {
                            d = (XmlDocDataItem)ms.CreateMember(doc);
                        }
                        else
                        {
                            d = new XmlDocDataItem(doc, v);
                        }
                        d.Load(doc);
                        // When an old-format specification uses the same external name, both items
                        // get the same element. This item then drops it, so that content is read
                        // only as the old member.
                        if (m_xmlrepresentation != null)
                        {
                            if (object.ReferenceEquals(m_xmlrepresentation, d.m_xmlrepresentation))
                            {
                                m_xmlrepresentation = null;
                            }
                        }
                        // Reading DataObject here converts or auto-creates the old member's
                        // object, and only members that produce one are kept, keyed
                        // case-insensitively. Duplicate names make Add throw.
                        if (d.DataObject != null)
                        {
                            if (m_BackwardCompatibleMember == null)
                            {
                                m_BackwardCompatibleMember = new Dictionary<string, IDocumentMember>(backWA.Length, StringComparer.OrdinalIgnoreCase);
                            }
                            m_BackwardCompatibleMember.Add(d.Name, d);
                        }
                    }

                }
            }

            /// <summary>
            /// While set, Save and SaveCopy write nothing and leave any existing element as it is.
            /// </summary>
            public bool DisableSaving { get; set; }
            /// <summary>
            /// Nothing is written unless the object was read or set since Load, so an unread member
            /// keeps its element content unchanged.
            /// </summary>
            public void Save(XmlDocument doc)
            {
                if (m_dataobject != null && !DisableSaving)
                {
                    if (m_xmlrepresentation == null)
                    {
                        m_xmlrepresentation = doc.CreateElement(m_specification.ExternalName);
                        doc.DocumentElement.AppendChild(m_xmlrepresentation);
                    }
                    else
                    {
                        // The document is checked before the old content is removed. On a mismatch
                        // the element keeps its content when the exception is thrown.
                        if (doc != m_xmlrepresentation.OwnerDocument)
                            throw new InvalidOperationException("document mismatch");
                        m_xmlrepresentation.RemoveAll();
                    }
                    InnerObjectToXml(m_xmlrepresentation);
                }
            }

            /// <summary>
            /// When there is an object to write, a new element is appended to doc.
            /// m_xmlrepresentation keeps pointing at the element in the original document.
            /// </summary>
            public void SaveCopy(XmlDocument doc)
            {
                if (m_dataobject != null && !DisableSaving)
                {
                    XmlElement xml = doc.CreateElement(m_specification.ExternalName);
                    doc.DocumentElement.AppendChild(xml);
                    InnerObjectToXml(xml);
                }
            }

            /// <summary>
            /// A hook that sets DoneIgnoreCancel replaces the default serialization.
            /// </summary>
            public class ObjectToXmlArgs
            {
                public XmlElement element { get; }

                public object ObjectToStore { get; }

                public bool DoneIgnoreCancel { get; set; }

                public ObjectToXmlArgs(XmlElement element, object objectToStore)
                {
                    this.element = element;
                    ObjectToStore = objectToStore;
                }
            }

            public delegate void ObjectToXmlDelegate(XmlDocDataItem sender, ObjectToXmlArgs args);

            public event ObjectToXmlDelegate ObjectToXmlHook;

            /// <summary>
            /// With no hook, or with hooks that leave DoneIgnoreCancel false, ObjectToXML writes
            /// the object; XmlComputedItem overrides that step.
            /// </summary>
            private void InnerObjectToXml(XmlElement element)
            {
                if (ObjectToXmlHook != null)
                {
                    var arg = new ObjectToXmlArgs(element, this.m_dataobject);
                    ObjectToXmlHook(this, arg);
                    if (arg.DoneIgnoreCancel)
                        return;
                }
                this.ObjectToXML(element);
            }

            /// <summary>
            /// Also removes the member's element from the document, and GetChildNode throws when no
            /// XmlDocument is attached. DataObjectChanged is not raised.
            /// </summary>
            public void ClearAll()
            {
                m_dataobject = null;
                m_xmlrepresentation = null;
                if (m_document != null)
                {
                    var n = m_document.GetChildNode(m_specification.ExternalName, false);
                    if (n != null)
                    {
                        m_document?.XmlDocument?.DocumentElement?.RemoveChild(n);
                    }
                }

            }
        }

        public class XmlDocDataItem<T> : XmlDocDataItem, IDocumentMember<T>
        {
            public XmlDocDataItem(XMLBasedDocument document, IDocumentMemberSpecification specification) : base(document, specification)
            {
                // The specification's DataType must be exactly T; a subtype or base type throws
                // here.
                if (specification.DataType != typeof(T))
                    throw new InvalidOperationException("Type mismatch");
            }

            public T TObject
            {
                // Yields default(T) when DataObject is null or of another type.
                get => DataObject is T t ? t : default(T);
                set => DataObject = value;
            }

        }

    }
}
