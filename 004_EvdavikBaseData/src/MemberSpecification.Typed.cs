/*
 * Typed specification that fixes the data type to T and casts the created object to T. Because
 * CreateObject is hidden with new, callers holding the base type get the untyped version.
 */
using Evdavik;

namespace Evdavik.BaseData
{
    public class MemberSpecification<T> : MemberSpecification, IDocumentMemberSpecification<T>
    {
        public MemberSpecification(Key<DocMbr, T> key) : base(key) {}
        public MemberSpecification(string name) : base(name, typeof(T)) {}
        public MemberSpecification(string name, string externalname) : base(name, typeof(T), externalname) { }

        public new T CreateObject(IWritableDocument doc)
        {
            return (T)base.CreateObject(doc);
        }
    }
}
