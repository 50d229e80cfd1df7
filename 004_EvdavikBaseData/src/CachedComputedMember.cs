/*
 * Exposes the result of an IComputedMember as a read-only document member. The computer gets its
 * document only when DocumentCreationFinished runs; from then on every read of DataObject calls
 * Compute again. Writing DataObject throws, IsModified is always false, and no backward-compatible
 * members exist.
 */
using System;
using System.Collections.Generic;

namespace Evdavik.BaseData
{
    public class CachedComputedMember<T> : IDocumentMember
    {
        readonly protected IDocumentMemberSpecification m_specification;
        readonly protected IComputedMember<T> m_computer;
        readonly protected IDocument m_doc;

        public CachedComputedMember(IDocumentMemberSpecification specification, IDocument doc, IComputedMember<T> computer)
        {
            m_doc = doc;
            m_specification = specification;
            m_computer = computer;
        }

        public IDocument Document { get { return m_doc; } }

        /// <summary>
        /// Declared for the interface; nothing in this class raises it.
        /// </summary>
        public event DataObjectChangedHandler DataObjectChanged;

        public string Name { get { return m_specification.MemberName; } }

        public bool IsModified { get { return false; } }

        public object DataObject
        {
            get
            {
                // No stored value: each read recomputes.
                return m_computer.Compute();
            }
            set
            {
                throw new InvalidOperationException("the document member " + Name + " is computed and readonly");
            }
        }

        public IDocumentMemberSpecification Specification { get { return m_specification; } }

        public System.Collections.Generic.Dictionary<string, IDocumentMember> BackwardCompatibleMember { 
            get { return null; } 
        }

        void IDocumentMember.DocumentCreationFinished(IDocument doc)
        {
            // The document is passed only here, after all members of the document exist.
            m_computer.SetDocument(doc);
        }

        public void ClearAll()
        { 
        }
    }
}
