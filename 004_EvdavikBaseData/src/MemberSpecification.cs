/*
 * Describes one document member: internal name, external (serialized) name, data type, version,
 * persistence kind (Lability), whether it is computed or auto-created, and older specifications it
 * replaces. CreateMember by default calls back into the document's CreateMember, so the document
 * type decides storage; subclasses override it for computed or special members. CreateObject first
 * lets the optional Extension build the data object, falls back to the type's public parameterless
 * constructor, then calls InitializeObject; AfterLoadObject runs the same initialization for
 * objects read from storage.
 */
using Evdavik;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.BaseData
{
    public class MemberSpecification:IDocumentMemberSpecification
    {
        List<IDocumentMemberSpecification> m_BackwardCompatibleMember = null;
        private Extension m_Extension = null;


        #region IDocumentMemberSpecification Members

        /// <summary>
        /// Returns a new array on each call, or null when nothing has been added.
        /// </summary>
        public IDocumentMemberSpecification[] BackwardCompatibleSpecification { get { return m_BackwardCompatibleMember?.ToArray(); } }

        public Extension Extension
        {
            get { return m_Extension; }
            set { m_Extension = value; }
        }

        readonly string m_MemberName;
        public string MemberName
        {
            get
            {
                return m_MemberName;
            }
        }

        string m_ExternalName;
        public string ExternalName
        {
            get
            {
                return m_ExternalName;
            }
            set
            {
                m_ExternalName = value;
            }
        }

        public virtual object CreateObject(IWritableDocument doc)
        {
            // With no Extension, or when it returns null, the constructor fallback below applies.
            object newobj = Extension?.CreateDataObject(doc, this);
            if (newobj == null)
            {
                var constr = DataType.GetConstructor(Type.EmptyTypes);
                // For example, DataType string has no public parameterless constructor and throws
                // here, while List<int> works.
                if (constr == null)
                    throw new InvalidProgramException(string.Format("ElementType {0} has no parameterless public constructor", DataType.FullName));
                newobj = constr.Invoke(Type.EmptyTypes);
            }
            InitializeObject(doc, newobj);
            return newobj;
        }

        /// <summary>
        /// The extension's hook runs before InitializeObject, so initialization sees what the
        /// extension prepared.
        /// </summary>
        public virtual void AfterLoadObject(IDocumentMember member)
        {
            Extension?.AfterLoadObject(member);
            InitializeObject(member.Document, member.DataObject);
        }

        public virtual void InitializeObject(IDocument doc, object data)
        {
            // Last Point of initialization at time of object creation
            // Hier kann auch noch nachträglich ein Observer angemeldet werden!!!
        }

        /// <summary>
        /// Default path: the document creates its own storage item for this specification.
        /// </summary>
        public virtual IDocumentMember CreateMember(IWritableDocument doc)
        {
            return doc.CreateMember(this);
        }

        public string Version
        {
            get;set;
        }

        Lability m_lab;
        /// <summary>
        /// Only subclasses can change it; both constructors start at Saved.
        /// </summary>
        public Lability Lability
        {
            get
            {
                return m_lab;
            }
            protected set
            {
                m_lab = value;
            }
        }

        private bool m_computed = false;
        public bool Computed
        {
            get
            {
                return m_computed;
            }
            protected set
            {
                m_computed = value;
            }
        }

        /// <summary>
        /// Defaults to true; the computed and obsolete specifications switch it off.
        /// </summary>
        private bool m_autocreate=true;
        public bool AutoCreate
        {
            get
            {
                return m_autocreate;
            }
            set
            {
                m_autocreate = value;
            }
        }

        readonly Type m_ElementType;
        public Type DataType
        {
            get
            {
                return m_ElementType;
            }
        }

        #endregion

        /// <summary>
        /// Name and element type come from the key; the external name defaults to the name.
        /// </summary>
        public MemberSpecification(Key<DocMbr> key) : this(key.Name, key.ElementType) { }
        public MemberSpecification(Key<DocMbr> key, string externalname) : this(key.Name, key.ElementType, externalname) { }
        public MemberSpecification(string name, Type ElementType) 
        {
            m_MemberName = name;
            // The external name equals the member name unless the other constructor is used.
            m_ExternalName = name;
            m_ElementType = ElementType;
            m_autocreate = true;
            Lability = Lability.Saved;
        }
        public MemberSpecification(string name, Type ElementType, string externalname)
        {
            m_MemberName = name;
            m_ElementType = ElementType;
            m_autocreate = true;
            m_ExternalName = externalname;
            Lability = Lability.Saved;
        }
        /// <summary>
        /// The list is created on first use; entries keep their insertion order and duplicates are
        /// not checked.
        /// </summary>
        public void AddBackwardCompatibleMember(IDocumentMemberSpecification m)
        {
            if (m_BackwardCompatibleMember == null) m_BackwardCompatibleMember = new List<IDocumentMemberSpecification>();
            m_BackwardCompatibleMember.Add(m);
        }
    }
}
