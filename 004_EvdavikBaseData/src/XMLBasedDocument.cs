using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.BaseData
{
    /// <summary>
    /// Documentbasierend auf <see cref="System.Xml.XmlDocument"/> <para/>
    /// bietet POCO-Serialisierung und XML-Schnipselverwaltung.
    /// </summary>
    public class XMLBasedDocument : BaseDocument
    {
        /// <summary>
        /// active <see cref="XmlDocument"/>
        /// </summary>
        protected System.Xml.XmlDocument m_doc;

        /// <summary>
        /// <see cref="XmlDocDataItem"/> zu den <see cref="XmlNode"/>s
        /// </summary>
        protected List<XmlDocDataItem> m_chunks;

        /// <summary>
        /// stack for old <see cref="XmlDocument"/>s <br/><seealso cref="BackupXmlDocument"/><br/><seealso cref="RestoreXmlDocument"/>
        /// </summary>
        private List<XmlDocument> m_backup;
        #region initialization

        /// <summary>
        /// initialized alle <see cref="IDocumentMemberSpecification"/>
        /// </summary>
        /// <param name="templ"></param>
        public XMLBasedDocument(DocTemplate templ)
            : base(templ)
        {
        }
        #endregion

        /// <summary>
        /// set von <see cref="XmlNode"/>-Schnipseln
        /// </summary>
        [XmlIgnore]
        public System.Collections.Generic.List<XmlDocDataItem> Chunks { get { return m_chunks ?? (m_chunks = new List<XmlDocDataItem>()); } }

        /// <summary>
        /// set the active <see cref="XmlDocument"/>
        /// </summary>
        [XmlIgnore]
        public System.Xml.XmlDocument XmlDocument
        {
            get
            {
                return m_doc;
            }
            set
            {
                // The document is bound once; a second assignment throws, even with the same
                // instance. Use BackupXmlDocument to detach the current one first.
                if (m_doc != null)
                {
                    throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
                }
                m_doc = value;
            }
        }
        /// <summary>
        /// der <see cref="XmlElement"/> für die <see cref="XmlDocDataItem.Name"/>
        /// </summary>
        /// <param name="member"></param>
        /// <param name="GenerateIfNotExists"></param>
        /// <returns></returns>
        internal XmlElement GetChildNode(string member, bool GenerateIfNotExists)
        {
            if (m_doc == null)
            {
                throw new InvalidOperationException("No XMLDocument attached");
            }
            // The member name is an XPath relative to the root element. A name with XPath syntax
            // selects more than one child element.
            var list = m_doc.DocumentElement.SelectNodes(member);
            System.Xml.XmlElement node = null;
            if (list.Count > 0)
            {
                node = (System.Xml.XmlElement)list[0];
                // Only the first matching element is kept. Later duplicates are removed from the
                // tree, so a file with two elements of one name loses the second on the next save.
                if (list.Count > 1)
                {
                    for (int idx = 1; idx < list.Count; idx++)
                    {
                        m_doc.DocumentElement.RemoveChild(list[idx]);
                    }
                }
            }
            // The element is appended at the end of the root only on request, so a read-only
            // lookup never changes the document.
            if (node == null && GenerateIfNotExists)
            {
                node = m_doc.CreateElement(member);
                m_doc.DocumentElement.AppendChild(node);
            }
            return node;
        }

        #region Load/Save
        /// <summary>
        /// l채dt des <see cref="XmlDocument"/> von einer Datei
        /// </summary>
        /// <param name="filename"></param>
        public void Load(string filename)
        {
            // Load refuses to replace a document that is already attached, the same rule as the
            // XmlDocument setter.
            if (m_doc != null)
            {
                throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
            }
            m_doc = new XmlDocument();
            m_doc.Load(filename);
            m_name = filename;
        }
        /// <summary>
        /// l채dt des <see cref="XmlDocument"/> von einem <see cref="Stream"/>
        /// </summary>
        /// <param name="str">der <see cref="Stream"/></param>
        /// <param name="documentname">der displaystring</param>
        public void Load(Stream str, string documentname)
        {
            if (m_doc != null)
            {
                throw new InvalidProgramException("Reassign of XMLDocument to XMLBasedDocument not supported");
            }
            m_doc = new XmlDocument();
            m_doc.Load(str);
            m_name = documentname;
        }
        /// <summary>
        /// speichert des <see cref="XmlDocument"/> in einer Datei
        /// </summary>
        /// <param name="filename"></param>
        public void Save(string filename)
        {
            XmlDocument.Save(filename);
            m_name = filename;
        }
        /// <summary>
        /// speichert des <see cref="XmlDocument"/> in einen <see cref="Stream"/>
        /// </summary>
        /// <param name="str"></param>
        public void Save(Stream str)
        {
            XmlDocument.Save(str);
        }
        /// <summary>
        /// speichert des <see cref="XmlDocument"/> in einem <see cref="Stream"/>
        /// </summary>
        /// <param name="str"></param>
        /// <param name="filename">der Displaytext</param>
        public void SaveAs(Stream str, string filename)
        {
            XmlDocument.Save(str);
            m_name = filename;
        }
        /// <summary>
        /// l채dt die nem <see cref="XmlDocument"/> verbundenen Objekte,
        /// <seealso cref="DataObject"/>
        /// </summary>
        public void LoadData()
        {
            if (m_doc == null)
            {
                throw new InvalidOperationException("No XMLDocument attached");
            }
            // m_chunks is only filled by DoCreateMember, so LoadData must run after the members
            // are created. Each chunk reads its own element first; the extensions' AfterLoad then
            // sees every member loaded.
            foreach (var ddi in Chunks)
            {
                ddi.Load(this);
            }
            foreach (var ex in m_extensions)
            {
                ex.AfterLoad();
            }
        }
        /// <summary>
        /// speichert alle angehaengten Objekte im XmlDocument
        /// </summary>
        public void SaveData()
        {
            if (m_doc == null)
            {
                throw new InvalidOperationException("No XMLDocument attached");
            }
            // Extensions run their BeforeSave before any member is written, so they can still
            // change data objects that are then serialized.
            foreach (var ex in m_extensions)
            {
                ex.BeforeSave();
            }
            foreach (var ddi in Chunks)
            {
                ddi.BeforeSave();
            }
            // With no backup, each member overwrites its own element in the attached document.
            // While a backup is held, the attached document is a separate one, and each member
            // appends a fresh element to it instead of touching the element it was loaded from.
            if (m_backup == null || m_backup.Count == 0)
            {
                foreach (var ddi in m_chunks)
                {
                    // need Membername to save
                    if (!string.IsNullOrEmpty(ddi.Name))
                    {
                        // dont save ComputedMembers, but transient members with defaults
                        if (ddi.Specification.Lability == Lability.Persistent || ddi.Specification.Lability == Lability.Transient)
                        {
                            ddi.Save(m_doc);
                        }
                    }
                }
            }
            else
            {
                foreach (var ddi in m_chunks)
                {
                    // need Membername to save
                    if (!string.IsNullOrEmpty(ddi.Name))
                    {
                        // dont save ComputedMembers, but transient members with defaults
                        if (ddi.Specification.Lability == Lability.Persistent || ddi.Specification.Lability == Lability.Transient)
                        {
                            ddi.SaveCopy(m_doc);
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Interface-Implementation
        /// </summary>
        /// <param name="specification"></param>
        /// <returns></returns>
        protected override IDocumentMember DoCreateMember(IDocumentMemberSpecification specification)
        {
            XmlDocDataItem dd = new XmlDocDataItem(this, specification);
            // Every created member is registered here. This list is what LoadData and SaveData
            // walk.
            Chunks.Add(dd);
            return dd;
        }
        /// <summary>
        /// sichert des aktive <see cref="XmlDocument"/>
        /// </summary>
        public void BackupXmlDocument()
        {
            // Backups form a stack. After the call no document is attached, so a new one can be
            // set or loaded, for example to save into it with SaveCopy.
            if (m_backup == null) m_backup = new List<XmlDocument>();
            m_backup.Add(m_doc);
            m_doc = null;
        }

        /// <summary>
        /// stellt ein gesichertes <see cref="XmlDocument"/> wieder her
        /// </summary>
        public void RestoreXmlDocument()
        {
            // Restores the most recent backup, last in first out. The current document is dropped
            // without being saved back.
            m_doc = m_backup.Last();
            m_backup.RemoveAt(m_backup.Count - 1);
        }
        #region XMLBaseDataItem

        /// <summary>
        /// <see cref="IDocumentMember"/>-Implementierung für ein <see cref="XmlElement"/> mit XmlSerialisierung
        /// </summary>
        public class XmlDocDataItem : IDocumentMember
        {
            private readonly XMLBasedDocument m_document;
            /// <summary>
            /// hold the object 'data' 
            /// </summary>
            protected object m_dataobject = null;
            /// <summary>
            /// hold the XML 'data'
            /// </summary>
            protected XmlElement m_xmlrepresentation = null;
            private Dictionary<string, IDocumentMember> m_BackwardCompatibleMember;

            private readonly IDocumentMemberSpecification m_specification;
            /// <summary>
            /// Interface-Implementierung
            /// </summary>
            /// <param name="document"></param>
            /// <param name="specification"></param>
            public XmlDocDataItem(XMLBasedDocument document, IDocumentMemberSpecification specification)
            {
                if (specification == null) throw new ArgumentNullException("specification");
                m_specification = specification;
                m_document = document;
            }

            public override string ToString()
            {
                return string.Format("XmlDocDataItem {0}-{3} XmlData:{1} ObjectData:{2}", m_specification.MemberName, m_xmlrepresentation != null, m_dataobject != null, m_specification.DataType.Name);
            }
            void IDocumentMember.DocumentCreationFinished(IDocument doc)
            {
                ;
            }

            #region implementation of IDocumentmember

            /// <summary>
            /// the Owner document
            /// </summary>
            public IDocument Document { get { return m_document; } }
            /// <summary>
            /// the specification
            /// </summary>
            public IDocumentMemberSpecification Specification { get { return m_specification; } }

            /// <summary>
            /// the XML element name and the name of the wrapped property of the DataObject
            /// </summary>
            public string Name { get { return m_specification.MemberName; } }

            /// <summary>
            /// <see cref="IDocumentMemberSpecification.DataType"/>
            /// </summary>
            public Type DataType { get { return m_specification.DataType; } }

            /// <summary>
            /// <see cref="IDocumentMemberSpecification.BackwardCompatibleSpecification"/>
            /// </summary>
            public Dictionary<string, IDocumentMember> BackwardCompatibleMember { get { return m_BackwardCompatibleMember; } }

            /// <summary>
            /// <see cref="IDocumentMember.DataObjectChanged"/>
            /// </summary>
            public event DataObjectChangedHandler DataObjectChanged;

            /// <summary>
            /// default implementation, not yet in use.
            /// </summary>
            public virtual void BeforeSave()
            {
            }

            /// <summary>
            /// call the XML to Object converter, to set the DataObject
            /// </summary>
            /// <param name="xml"></param>
            protected virtual void XmlToObject(XmlElement xml)
            {
                try
                {
                    m_dataobject = XmlConverter.XMLToObject(xml, DataType);
                    DataObjectChanged?.Invoke(this);
                }
                catch (Exception ex)
                {
                    Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
                }
            }

            /// <summary>
            /// set the XML representation from the DataObject<para/>
            /// store the DataObject itself, not a copy<see cref="ObjectToXmlHook"/>
            /// </summary>
            /// <param name="xml"></param>
            protected virtual void ObjectToXML(XmlElement xml)
            {
                try
                {
                    XmlConverter.ObjectToXML(m_dataobject, xml, true);
                }
                catch (Exception ex)
                {
                    Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(ex);
                }
            }

            /// <summary>
            /// <see cref="IDocumentMember.DataObject"/>
            /// </summary>
            public object DataObject
            {
                get
                {
                    if (m_dataobject != null) return m_dataobject;
                    // Double-checked lock on the specification object, so members sharing one
                    // specification also share this lock. The object is built only once from XML,
                    // or by AutoCreate when the XML gives nothing.
                    lock (m_specification)
                    {
                        if (m_dataobject == null)
                        {
                            if (m_xmlrepresentation != null)
                            {
                                // A conversion failure is reported by XmlToObject and leaves the
                                // object null, so AutoCreate can still supply a default.
                                XmlToObject(m_xmlrepresentation);
                            }
                            if (m_dataobject == null && m_specification.AutoCreate)
                            {
                                m_dataobject = m_specification.CreateObject(m_document);
                            }
                            // AfterLoadObject runs only when an object exists, whether it was read
                            // or newly created.
                            if (m_dataobject != null) m_specification.AfterLoadObject(this);
                        }
                    }
                    return m_dataobject;
                }
                set
                {
                    m_dataobject = value;
                    // The old XML content is cleared so it cannot be read again in place of the
                    // new object. The element itself stays, so Save can reuse it.
                    m_xmlrepresentation?.RemoveAll();
                    DataObjectChanged?.Invoke(this);
                }
            }

            /// <summary>
            /// this implementation does not have a local record of its stored state 
            /// <seealso cref="IDocumentMember.IsModified"/>
            /// </summary>
            public bool IsModified { get { return false; } }

            /// <summary>
            /// Load the XML representation of the DataObject and of the backward compatible members
            /// </summary>
            /// <param name="doc"></param>
            public void Load(XMLBasedDocument doc)
            {
                // The element is created at load time only for a named persistent member without
                // AutoCreate. Other members start with no element, and Save adds one when there is
                // data.
                m_xmlrepresentation = doc.GetChildNode(m_specification.ExternalName, m_specification.Lability == Lability.Persistent && !string.IsNullOrEmpty(m_specification.MemberName) && !m_specification.AutoCreate);
                m_dataobject = null;
                m_BackwardCompatibleMember = null;
                IDocumentMemberSpecification[] ms = m_specification.BackwardCompatibleSpecification;
                if (ms != null)
                {
                    foreach (var s in ms)
                    {
                        XmlDocDataItem ddi;
                        MemberSpecification ms1 = s as MemberSpecification;
                        if (ms1 != null)
                        {
                            // A MemberSpecification creates the member through its own
                            // CreateMember, whose result is cast to XmlDocDataItem here. Other
                            // specifications get a plain item.
                            ddi = (XmlDocDataItem)ms1.CreateMember(doc);

                        }
                        else
                        {
                            ddi = new XmlDocDataItem(doc, s);
                        }
                        ddi.Load(doc);
                        // When an old specification maps to the same element, that element belongs
                        // to the old member. This member loses its XML and starts from AutoCreate
                        // or null.
                        if (m_xmlrepresentation != null && m_xmlrepresentation == ddi.m_xmlrepresentation)
                        {
                            // backward compatible children find thier 'Data' in the original xml
                            // all others are invisible!
                            m_xmlrepresentation = null; // mark as moved to children
                        }
                        // Reading DataObject here converts the old data at once. Only members that
                        // yield data are kept. Duplicate names throw in Add, compared
                        // case-insensitively.
                        if (ddi.DataObject != null)
                        {
                            if (m_BackwardCompatibleMember == null) m_BackwardCompatibleMember = new Dictionary<string, IDocumentMember>(ms.Length, System.StringComparer.OrdinalIgnoreCase);
                            m_BackwardCompatibleMember.Add(ddi.Name, ddi);
                        }
                    }
                }
            }
            // to stop serialisation on save
            public bool ForceReadonly { get; set; }
            /// <summary>
            /// speichert die DataObject im XmlDocument
            /// </summary>
            /// <param name="doc"></param>
            public void Save(System.Xml.XmlDocument doc)
            {
                if (m_dataobject != null)
                {
                    // ForceReadonly suppresses writing but keeps the existing element unchanged.
                    if (ForceReadonly) return;
                    if (m_xmlrepresentation == null)
                    {
                        m_xmlrepresentation = doc.CreateElement(m_specification.ExternalName);
                        doc.DocumentElement.AppendChild(m_xmlrepresentation);
                    }
                    else
                    {
                        // The owner is checked before the element is cleared, so on a mismatch it
                        // keeps its content when the exception is thrown.
                        if (doc != m_xmlrepresentation.OwnerDocument)
                        {
                            throw new InvalidOperationException("document mismatch");
                        }
                        m_xmlrepresentation.RemoveAll();
                    }
                    InnerObjectToXml(m_xmlrepresentation);
                }
                return;
            }
            /// <summary>
            /// writes a copy, it should be used in the SaveData-Function
            /// </summary>
            /// <param name="doc"></param>
            public void SaveCopy(System.Xml.XmlDocument doc)
            {
                if (m_dataobject != null)
                {
                    if (ForceReadonly) return;
                    // SaveCopy never reuses or updates m_xmlrepresentation. Calling it twice on
                    // one document adds two elements.
                    XmlElement xml = doc.CreateElement(m_specification.ExternalName);
                    doc.DocumentElement.AppendChild(xml);
                    InnerObjectToXml(xml);
                }
                return;
            }

            /// <summary>
            /// if set it get the one (and only) presence to do the serialization
            /// </summary>
            public event ObjectToXmlDelegate ObjectToXmlHook;

            private void InnerObjectToXml(XmlElement element)
            {
                if (ObjectToXmlHook != null)
                {
                    ObjectToXmlArgs args = new ObjectToXmlArgs(element, m_dataobject);
                    ObjectToXmlHook(this, args);
                    // A hook that sets DoneIgnoreCancel takes over the serialization. Otherwise
                    // the default serializer writes as well, after the hook.
                    if (args.DoneIgnoreCancel) return;
                }
                ObjectToXML(element);
            }
            /// <summary>
            /// lösche alle Daten
            /// </summary>
            public void ClearAll()
            {
                m_dataobject = null;
                m_xmlrepresentation = null;
                if (m_document != null)
                {
                    // Removes the first element with this name from the attached document. Other
                    // elements stay in the tree.
                    XmlElement xml = m_document.GetChildNode(m_specification.ExternalName, false);
                    if (xml != null)
                    {
                        m_document?.XmlDocument?.DocumentElement?.RemoveChild(xml);
                    }
                }
            }
            #endregion

            /// <summary>
            /// store the arguments for <see cref="ObjectToXmlHook"/>
            /// </summary>
            public class ObjectToXmlArgs
            {
                /// <summary>
                /// Der ZielKnoten
                /// </summary>
                public XmlElement element { get; }
                /// <summary>
                /// das Ziel Objekt
                /// </summary>
                public object ObjectToStore { get; }
                /// <summary>
                /// Inform about done Work
                /// </summary>
                public bool DoneIgnoreCancel { get; set; }

                /// <summary>
                /// set the 2 Arguments
                /// </summary>
                /// <param name="element"></param>
                /// <param name="objectToStore"></param>
                public ObjectToXmlArgs(XmlElement element, object objectToStore)
                {
                    this.element = element;
                    this.ObjectToStore = objectToStore;
                }
            }
            /// <summary>
            /// used in <see cref="ObjectToXmlHook"/>
            /// </summary>
            public delegate void ObjectToXmlDelegate(XmlDocDataItem sender, ObjectToXmlArgs args);
        }
        #endregion

        #region XmlDocDataItem<T>
        /// <summary>
        /// similar to XmlDocDataItem but strong typed for convenience reasons.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        public class XmlDocDataItem<T> : XmlDocDataItem, IDocumentMember<T>
        {
            /// <summary>
            /// include the XML type create check
            /// </summary>
            /// <param name="document"></param>
            /// <param name="specification"></param>
            public XmlDocDataItem(XMLBasedDocument document, IDocumentMemberSpecification specification)
                : base(document, specification)
            {
                // The specification type must equal T exactly; a derived or assignable type
                // throws.
                if (specification.DataType != typeof(T)) throw new InvalidOperationException("Type mismatch");
            }

            /// <summary>
            /// access to DataObject
            /// </summary>
            public T TObject
            {
                get { return this.DataObject is T t ? t : default(T); }
                set { this.DataObject = value; }
            }
        }
        #endregion
    }
}
