/*
 * Specification for a member computed from the document by a delegate. When saved is true it is
 * marked Cached, and for XML-based documents an XmlComputedItem is also added to the document's
 * chunks so the computed value is copied and written as XML on save. The member returned to the
 * document is still the plain ComputedMember.
 */
namespace Evdavik.BaseData
{
	public class ComputedMemberSpecification<T> : MemberSpecification
	{
        public delegate T Computation(IDocument de);
        readonly Computation m_computation;

        public ComputedMemberSpecification(string name, Computation computation, bool saved)
            : base(name, typeof(T))
        {
            AutoCreate = false;
            Lability = saved ? Lability.Cached : Lability.Computed;
            Computed = true;
            m_computation = computation;
        }
        public Computation computation { get { return m_computation; } }
        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            var newm = new ComputedMember<T>(this, doc); 
            if (Lability== Lability.Cached)
            {
                // Non-XML documents get only the computed member, with nothing written.
                var xmldoc = doc as XMLBasedDocument;
                if (xmldoc != null)
                    xmldoc.Chunks.Add(new XmlComputedItem(xmldoc, this, newm));
            }
            return newm;
        }
    }
}
