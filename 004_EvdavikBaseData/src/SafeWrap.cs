/*
 * FastWrap variant whose constructors check that the member exists and throw
 * InvalidOperationException naming it otherwise, so Content is never read from a null member.
 */
using System;

namespace Evdavik.BaseData
{
    public class SafeWrap<T> : FastWrap<T>
    {
        public SafeWrap(IDoc doc, string membername) : base(doc, membername)
        {
            if (m_member == null)
                throw new InvalidOperationException("Member " + membername + " not part of document");
        }
        public SafeWrap(IDoc doc, IDType<DocMbr> membername) : base(doc, membername)
        {
            if (m_member == null)
                throw new InvalidOperationException(string.Format("Member {0} not part of document", membername));
        }
        public SafeWrap(IDoc doc, DocMbr<T> membername) : base(doc, membername)
        {
            if (m_member == null)
                throw new InvalidOperationException(string.Format("Member {0} not part of document", membername));
        }
    }
}
