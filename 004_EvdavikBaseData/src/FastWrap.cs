/*
 * Caches the document member for a name at construction, so later reads of Content skip the lookup
 * and only cast the data object to T. The public constructors keep whatever the lookup returns; if
 * that is null, Content throws NullReferenceException. CreateIfPresent returns null instead of a
 * wrapper when the member is absent, and SafeWrap adds the check to its constructors.
 */
namespace Evdavik.BaseData
{
    public class FastWrap<T> 
    {
        protected readonly IDocumentMember m_member;
        public FastWrap(IDoc doc, string membername) 
        {
            m_member = doc.Member[membername];
        }
        public FastWrap(IDoc doc, IDType<DocMbr> membername)
        {
            m_member = doc.Member[membername];
        }
        public FastWrap(IDoc doc, DocMbr<T> membername)
        {
            m_member = doc.Member[membername.ID];
        }
        protected FastWrap(IDocumentMember member)
        {
            m_member = member;
        }
        /// <summary>
        /// Leaves m_member null; a subclass using it must not read Content.
        /// </summary>
        protected FastWrap()
        {
            // do nothing
        }

        public T Content
        {
            get
            {
                // Unboxing cast: a value of another type throws InvalidCastException, and a null
                // value with a value type T throws NullReferenceException.
                return (T)m_member.DataObject;
            }
        }

        /// <summary>
        /// Returns null rather than a wrapper around a missing member.
        /// </summary>
        public static FastWrap<T> CreateIfPresent(IDoc doc, string membername)
        {
            var member = doc.Member[membername];
            if (member != null)
                return new FastWrap<T>(member);
            else
                return null;
        }

        public static FastWrap<T> CreateIfPresent(IDoc doc, IDType<DocMbr> membername)
        {
            var member = doc.Member[membername];
            if (member != null)
                return new FastWrap<T>(member);
            else
                return null;
        }
        public static FastWrap<T> CreateIfPresent(IDoc doc, DocMbr<T> membername)
        {
            var member = doc.Member[membername.ID];
            if (member != null)
                return new FastWrap<T>(member);
            else
                return null;
        }
    }
}
