/*
 * Builds a document's named members from a template's extensions and gives typed and untyped
 * access to each member's data object. The constructor asks every extension of the template for
 * its member set, collects all members into one case-insensitive name table, and only then gives
 * each member its completion callback. The indexers and the Get/Set overloads all look members up
 * in that table: reads return null when the lookup yields no member, while writes go through
 * InnerSet, which throws instead. Subclasses decide how an ordinary member is stored by
 * implementing DoCreateMember, which is reached through IWritableDocument.CreateMember.
 */
using Evdavik;
using Evdavik.Algebra.Collections;
using System;
using System.Collections.Generic;

namespace Evdavik.BaseData
{
    public abstract class BaseDocument:IWritableDocument
    {
        protected string m_name;
        /// <summary>
        /// Name table of every member contributed by the template's extensions, looked up by string
        /// or by IDType&lt;DocMbr&gt;.
        /// </summary>
        readonly BunchOfThings<DocMbr, IDocumentMember> m_member;
        readonly protected IReadOnlyList<DocExtension> m_extensions;
        readonly protected DocTemplate m_template;




        /// <summary>
        /// Storage factory for members whose specification defers to the document; reached through
        /// the explicit IWritableDocument.CreateMember.
        /// </summary>
        protected abstract IDocumentMember DoCreateMember(IDocumentMemberSpecification specifiation);
        


        protected BaseDocument(DocTemplate templ)
        {
            m_template = templ;
            // Names are compared ignoring case, so "Total" and "total" count as the same member
            // and trigger the duplicate check below.
            var dict = new NullableDictionary<string, IDocumentMember>(StringComparer.OrdinalIgnoreCase);
            var extlist = new System.Collections.Generic.List<DocExtension>();
            foreach (var ex in templ.Extensions)
            {
                var exmbr = ex.CreateDocMember(this);
                if (exmbr!=null)
                {
                    foreach (var mbr in exmbr.GetMember())
                    {
                        // The check runs across all extensions, so two extensions offering the
                        // same member name make construction fail with ArgumentException.
                        if (dict.ContainsKey(mbr.Name))
                            throw new ArgumentException("Document Member " + mbr.Name + " is supposed to be inserted twice");
                        dict.Add(mbr.Name, mbr);
                    }
                    // Only extensions that actually produced a member set are remembered.
                    extlist.Add(exmbr);
                }
            }
            m_extensions = extlist;
            m_member = new BunchOfThings<DocMbr, IDocumentMember>(dict);

            // Information Document Completed //
            foreach (var mbr in dict.Values)
            {
                // This runs after every extension has contributed, so a member reacting to it sees
                // the complete member table.
                mbr.DocumentCreationFinished(this);
            }
        }

        public object this[string member]
        {
            get
            {
                var res=(this.m_member[member]);
                // An unknown member reads as null instead of throwing; the setter below throws
                // instead.
                if (res == null) return null;
                else return res.DataObject;
            }
            set
            {
                InnerSet(this.m_member[member], value, member);
            }
        }

        public object this[IDType<DocMbr> member]
        {
            get
            {
                var res = this.m_member[member];
                if (res == null) return null;
                else return res.DataObject;
            }
            set
            {
                InnerSet(this.m_member[member], value, member.Name); 
            }
        }

        /// <summary>
        /// Shared write path: assigns through the member's DataObject, or throws
        /// InvalidOperationException naming the member when the lookup gave null.
        /// </summary>
        private void InnerSet(IDocumentMember m, object value, string membername)
        {
            if (m != null)
                m.DataObject = value;
            else
                throw new InvalidOperationException("Member " + membername + " not implemented");
        }

        public T Get<T>(Key<DocMbr,T> member)
        {
            object o = m_member[member.ID]?.DataObject;
            // When no member is found, o is null; that returns null for reference types, but for a
            // value type T such as int the unboxing cast throws NullReferenceException.
            return (T)o;
        }
        public T Get<T>(String member)
        {
            object o = m_member[member]?.DataObject;
            return (T)o;
        }
        public T Get<T>(IDType<DocMbr> member)
        {
            object o = m_member[member]?.DataObject;
            return (T)o;
        }

        public void Set< T>(Key<DocMbr, T> member, T value)
        {
            // Lookup uses the key's ID, while the error message uses its Name.
            InnerSet(m_member[member.ID], value, member.Name);
        }
        public void Set<T>(String member, T value)
        {
            InnerSet(m_member[member], value, member);
        }
        public void Set<T>(IDType<DocMbr> member, T value)
        {
            InnerSet(m_member[member], value, member.Name);
        }

        /// <summary>
        /// Excluded from XML serialization, so only the document's own persistence handles members.
        /// </summary>
        [System.Xml.Serialization.XmlIgnore]
        public Evdavik.Collections.IReadonlyBunchOfThings<DocMbr, IDocumentMember> Member
        {
            get
            {
                return m_member;
            }
        }
        IDocumentMember IWritableDocument.CreateMember(IDocumentMemberSpecification specifiation)
        {
            return DoCreateMember(specifiation);
        }
        [System.Xml.Serialization.XmlIgnore]
        public string DocumentName { get { return m_name; } }
    }
}
