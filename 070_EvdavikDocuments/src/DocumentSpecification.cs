/*
 * Describes how each named document member is created, loaded and stored. MemberSpecification
 * holds the member's name, external name, data type, storage mode (Lability) and flags. It builds
 * the data object through an optional Extension or through the type's parameterless constructor,
 * and CreateMember decides which IDocumentMember a document gets. Subclasses swap that member:
 * obsolete members go straight to an XmlDocDataItem, and computed ones go to ComputedMember or
 * CachedComputedMember, whose DataObject is evaluated on each read and cannot be set. A saved
 * computed member on an XMLBasedDocument also gets an XmlComputedItem in the document's Chunks,
 * which copies the computed value before save and writes it as XML.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Evdavik.Documents
{
    /// <summary>
    /// Simple input document part specification
    /// </summary>
    public class MemberSpecification : IDocumentMemberSpecification
    {
        /// <summary>
        /// Optional hook that CreateObject and AfterLoadObject consult first. When it is null,
        /// CreateObject falls back to reflection, and it does so too when the hook returns no
        /// object.
        /// </summary>
        public Extension Extension { get; set; }
        #region "constructors"

        public MemberSpecification(Key<DocMbr> key) : this(key.Name, key.ElementType)
        { }

        public MemberSpecification(Key<DocMbr> key, string externalname) : this(key.Name, key.ElementType, externalname)
        { }

        /// <summary>
        /// ExternalName defaults to the member name. XMLBasedDocument uses it as the element name
        /// when it looks up the member's XML.
        /// </summary>
        public MemberSpecification(String name, Type ElementType)
        {
            MemberName = name;
            ExternalName = name;
            DataType = ElementType;
            AutoCreate = true;
            Lability = Lability.OnXmlDocument;
        }
        public MemberSpecification(String name, Type ElementType, string externalname)
        {
            MemberName = name;
            DataType = ElementType;
            AutoCreate = true;
            ExternalName = externalname;
            Lability = Lability.OnXmlDocument;
        }
        #endregion
        /// <summary>
        /// Stays null until the first AddBackwardCompatibleMember call, so
        /// BackwardCompatibleSpecification returns null rather than an empty array when none were
        /// added. The loaders test for null.
        /// </summary>
        private List<IDocumentMemberSpecification> m_BackwardCompatibleMember;
        public void AddBackwardCompatibleMember(IDocumentMemberSpecification m)
        {
            if (m_BackwardCompatibleMember == null)
                m_BackwardCompatibleMember = new List<IDocumentMemberSpecification>();
            m_BackwardCompatibleMember.Add(m);
        }
        public IDocumentMemberSpecification[] BackwardCompatibleSpecification => m_BackwardCompatibleMember?.ToArray();

        public String MemberName { get; }
        public string ExternalName { get; set; }

        public string Version { get; set; }
        public Lability Lability { get; protected set; }
        public bool Computed { get; protected set; }

        /// <summary>
        /// if true then the Get field function will always try to create an object of the data type
        /// </summary>
        public bool AutoCreate { get; set; }
        /// <summary>
        /// The Data type of the member
        /// </summary>
        public Type DataType { get; }

        #region "merge"
        public IDocumentMerge Merger { get; set; }
        #endregion

        #region "validate"

        public IDocumentFragmentValidator Validator { get; set; }
        #endregion

        #region "DocumentMemberHostExtender


        /// <summary>
        /// Tries the Extension first, then the public parameterless constructor of DataType; a type
        /// without one throws InvalidProgramException. InitializeObject runs on the result either
        /// way. XmlDocDataItem.DataObject then passes an auto-created object to AfterLoadObject, so
        /// InitializeObject runs on that object a second time.
        /// </summary>
        public virtual object CreateObject(IWritableDocument doc)
        {
            object obj = Extension?.CreateDataObject(doc, this);
            if (obj == null)
            {
                var cons = DataType.GetConstructor(Type.EmptyTypes);

                if (cons == null)
                    throw new InvalidProgramException($"ElementType {DataType.FullName} has no parameterless public constructor");

                object[] r = Type.EmptyTypes;
                obj = cons.Invoke(r);
            }
            this.InitializeObject(doc, obj);
            return obj;
        }

        /// <summary>
        /// Called once a member's object has been deserialized or auto-created. The Extension hook
        /// runs before InitializeObject, which receives the member's document and object.
        /// </summary>
        public virtual void AfterLoadObject(IDocumentMember member)
        {
            Extension?.AfterLoadObject(member);
            InitializeObject(member.Document, member.DataObject);
        }

        /// <summary>
        /// this function is called after the object has been created
        /// </summary>
        public virtual void InitializeObject(IDocument doc, object data) { }

        /// <summary>
        /// The default route lets the document choose the member type. Subclasses override it to
        /// bypass the document or to wrap the member it returns.
        /// </summary>
        public virtual IDocumentMember CreateMember(IWritableDocument doc)
        {
            return doc.CreateMember(this);
        }

        #endregion
    }

    public class MemberSpecification<T> : MemberSpecification, IDocumentMemberSpecification<T>
    {

        #region "constructors"
        public MemberSpecification(Key<DocMbr, T> key) : base(key)
        { }

        public MemberSpecification(String name) : base(name, typeof(T))
        { }

        public MemberSpecification(String name, string externalname) : base(name, typeof(T), externalname)
        { }

        /// <summary>
        /// Hides the base method rather than overriding it, so the typed result is only seen
        /// through a MemberSpecification&lt;T&gt; reference. The object itself still comes from the
        /// virtual base CreateObject.
        /// </summary>
        new public T CreateObject(IWritableDocument doc)
        {
            return (T)base.CreateObject(doc);
        }
        #endregion
    }
    public class ObsoleteMemberSpecification : MemberSpecification
    {
        public ObsoleteMemberSpecification(String name, Type ElementType) : base(name, ElementType)
        {
            // With AutoCreate off, a document that has no element for this member leaves
            // DataObject null instead of creating an empty object, so an absent old-format entry
            // reads as absent.
            AutoCreate = false;
        }

        /// <summary>
        /// For XML documents the item is built directly, not through doc.CreateMember, and it is
        /// not added to Chunks here. XmlDocDataItem.Load casts the CreateMember result for
        /// backward-compatible specifications to XmlDocDataItem, and this path provides one.
        /// </summary>
        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            if (doc is XMLBasedDocument)
            {
                return new XMLBasedDocument.XmlDocDataItem(doc as XMLBasedDocument, this);
            }
            return base.CreateMember(doc);
        }


    }
    public class UnsafedMemberSpecification : MemberSpecification
    {
        public UnsafedMemberSpecification(string name, Type ElementType) : base(name, ElementType)
        {
        }
    }

    public class ComputedMemberSpecification<T> : MemberSpecification
    {
        public delegate T Computation(IDocument de);

        public Computation computation { get; }
        public ComputedMemberSpecification(string name, Computation computation, bool saved) : base(name, typeof(T))
        {
            AutoCreate = false;
            // saved selects PhysicalSave, which SaveData writes to XML; otherwise the member is
            // Transient and is skipped. AutoCreate is off because the value comes from the
            // computation, not from a constructed object.
            Lability = saved ? Lability.PhysicalSave : Lability.Transient;
            Computed = true;
            this.computation = computation;
        }


        /// <summary>
        /// Returns the computed member to the caller. For PhysicalSave on an XMLBasedDocument it
        /// also registers an XmlComputedItem in Chunks, so LoadData and SaveData reach the value
        /// while callers keep the ComputedMember.
        /// </summary>
        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            var m = new ComputedMember<T>(this, doc);

            if (Lability == Lability.PhysicalSave)
            {
                if (doc is XMLBasedDocument xdoc)
                {
                    xdoc.Chunks.Add(new XmlComputedItem(xdoc, this, m));
                }
            }

            return m;
        }
    }

    /// <summary>
    /// Chunk that persists a computed member: it holds the ComputedMember as m_inner and reads its
    /// value at save time.
    /// </summary>
    public class XmlComputedItem : XMLBasedDocument.XmlDocDataItem
    {
        private IDocumentMember m_inner;
        public XmlComputedItem(XMLBasedDocument document, IDocumentMemberSpecification specification, IDocumentMember inner) : base(document, specification)
        {
            m_inner = inner ?? throw new ArgumentNullException();

        }
        /// <summary>
        /// SaveData calls this before the chunks are written. Reading m_inner.DataObject runs the
        /// computation, so the stored XML reflects the document at save time; without this step
        /// m_dataobject stays null and Save writes nothing.
        /// </summary>
        public override void BeforeSave()
        {

            m_dataobject = m_inner.DataObject;
        }

        protected override void ObjectToXML(System.Xml.XmlElement xml)
        {
            try
            {
                XmlConverter.ObjectToXML(m_dataobject, xml, false);
            }
            catch (Exception ee)
            {
                Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ee);
            }
        }

        /// <summary>
        /// Empty, so reading never sets m_dataobject from the stored XML; the value comes from the
        /// computation instead.
        /// </summary>
        protected override void XmlToObject(System.Xml.XmlElement xml)
        {

        }
    }


    /// <summary>
    /// base class for DocMember which are results of a computation
    /// </summary>
    public class ComputedMember<T> : IDocumentMember
    {


        protected readonly ComputedMemberSpecification<T> m_specification;
        protected readonly IDocument m_doc;

        public ComputedMember(ComputedMemberSpecification<T> specification, IDocument doc)
        {
            this.m_doc = doc;
            this.m_specification = specification;
        }

        public IDocument Document => this.m_doc;

        public event DataObjectChangedHandler DataObjectChanged;
        public string Name => m_specification.MemberName;
        public bool IsModified => false;
        /// <summary>
        /// No cache: each read runs the computation again. Setting throws because the value is
        /// derived from the document.
        /// </summary>
        public object DataObject
        {
            get => m_specification.computation(m_doc);
            set => throw new InvalidOperationException("the document member " + Name + " is computed and readonly");
        }

        public IDocumentMemberSpecification Specification => m_specification;

        public Dictionary<string, IDocumentMember> BackwardCompatibleMember => null;

        void IDocumentMember.DocumentCreationFinished(IDocument doc)
        {
        }

        public void ClearAll()
        {

        }
    }
    public interface ILocalizeable
    {
        string Localize(string original);
    }
    /// <summary>
    /// Each member gets its own TComputation instance through the new() constraint. Being
    /// Transient, the member is never written to XML by SaveData.
    /// </summary>
    public class CachedComputedMemberSpecification<T, TComputation> : MemberSpecification<T> where TComputation : IComputedMember<T>, new()
    {
        public delegate T Computation();

        public CachedComputedMemberSpecification(Key<DocMbr, T> key) : this(key.Name)
        {

        }

        public CachedComputedMemberSpecification(string name) : base(name)
        {
            AutoCreate = false;
            Lability = Lability.Transient;
            Computed = true;
        }

        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            return new CachedComputedMember<T>(this, doc, new TComputation());
        }
    }



    /// <summary>
    /// base class for DocMember which are results of a computation
    /// </summary>
    public class CachedComputedMember<T> : IDocumentMember
    {

        protected readonly IDocumentMemberSpecification m_specification;
        protected readonly IComputedMember<T> m_computer;
        protected readonly IDocument m_doc;

        public CachedComputedMember(IDocumentMemberSpecification specification, IDocument doc, IComputedMember<T> computer)
        {
            this.m_doc = doc;
            this.m_specification = specification;
            this.m_computer = computer;
        }

        public IDocument Document => this.m_doc;

        public event DataObjectChangedHandler DataObjectChanged;
        public string Name => m_specification.MemberName;
        public bool IsModified => false;
        public object DataObject
        {
            // Each read calls Compute; any caching is up to the IComputedMember implementation.
            get => m_computer.Compute();
            set => throw new InvalidOperationException("the document member " + Name + " is computed and readonly");
        }

        public IDocumentMemberSpecification Specification => m_specification;

        public Dictionary<string, IDocumentMember> BackwardCompatibleMember => null;

        /// <summary>
        /// The computer receives the document here, once the document has finished creation, rather
        /// than in the constructor.
        /// </summary>
        void IDocumentMember.DocumentCreationFinished(IDocument doc)
        {
            m_computer.SetDocument(doc);
        }

        public void ClearAll()
        {

        }
    }
}
