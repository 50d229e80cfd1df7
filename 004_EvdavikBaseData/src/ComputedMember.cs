/*
 * Serves a document member whose value is the result of the specification's delegate, evaluated
 * with the owning document on each read of DataObject. Assigning DataObject throws
 * InvalidOperationException and IsModified is always false; the completion callback and ClearAll
 * do nothing because no state is kept.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.BaseData
{
    public class ComputedMember<T> : IDocumentMember
    {
        readonly protected ComputedMemberSpecification<T> m_specification;
        readonly protected IDocument m_doc;

        public ComputedMember(ComputedMemberSpecification<T> specification, IDocument doc)
        {
            m_doc=doc;
            m_specification = specification;
        }

        public IDocument Document { get { return m_doc; } }

        public event DataObjectChangedHandler DataObjectChanged;

        public string Name { get { return m_specification.MemberName; } }

        public bool IsModified { get { return false; } }

        public object DataObject
        {
            get
            {
                // Uses the document captured at construction, not the one passed to
                // DocumentCreationFinished.
                return m_specification.computation(m_doc);               
            }
            set
            {
                throw new InvalidOperationException("the document member " + Name + " is computed and readonly");
            }
        }

        public IDocumentMemberSpecification Specification { get { return m_specification; } }

        public System.Collections.Generic.Dictionary<string, IDocumentMember> BackwardCompatibleMember
        {
            get { return null; }
        }

        void IDocumentMember.DocumentCreationFinished(IDocument doc)
        {
        }

        public void ClearAll()
        {
        }
    }
}
