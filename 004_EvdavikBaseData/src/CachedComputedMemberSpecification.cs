/*
 * Declares a computed member whose value comes from a new TComputation instance created for each
 * document in CreateMember. The constructor marks the member computed, not auto-created and of
 * lability Computed.
 */
using Evdavik;
using Evdavik.Algebra.Collections;

namespace Evdavik.BaseData
{
    public class CachedComputedMemberSpecification<T,TComputation> : MemberSpecification<T>
        where TComputation : IComputedMember<T>, new()
    {
        public delegate T Computation();

        /// <summary>
        /// Only the key's Name is used.
        /// </summary>
        public CachedComputedMemberSpecification(Key<DocMbr,T> key)
            : this(key.Name)
        {}

        public CachedComputedMemberSpecification(string name) : base(name)
        {
            AutoCreate = false;
            Lability = Lability.Computed;
            Computed = true;
        }

        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            return new CachedComputedMember<T>(this, doc, new TComputation());
        }
    }
}
