/*
 * Looks up a document member once, at construction, and gives typed access to its data object
 * through Content. FastWrap may hold null when the member is missing, so CreateIfPresent returns
 * null instead in that case. SafeWrap checks right after lookup and throws.
 */
using Evdavik.Collections;

namespace Evdavik.Documents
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
		protected FastWrap()
		{ }
		public T Content
		{
			// The data object is read on every access, so later changes show; the cast throws if
			// it is not a T.
			get { return (T)m_member.DataObject; }
		}

		public static FastWrap<T> CreateIfPresent(IDoc doc, string membername)
		{
			var mm = doc.Member[membername];
			return mm == null ? null : new FastWrap<T>(mm);
		}

		public static FastWrap<T> CreateIfPresent(IDoc doc, IDType<DocMbr> membername)
		{
			var mm = doc.Member[membername];
			return mm == null ? null : new FastWrap<T>(mm);
		}

		public static FastWrap<T> CreateIfPresent(IDoc doc, DocMbr<T> membername)
		{
			var mm = doc.Member[membername.ID];
			return mm == null ? null : new FastWrap<T>(mm);
		}
	}

	public class SafeWrap<T> : FastWrap<T>
	{
		public SafeWrap(IDoc doc, string membername)
			: base(doc, membername)
		{
			// The base constructor has already done the lookup; this check turns a missing member
			// into an immediate error naming it.
			if (m_member == null)
				throw new System.InvalidOperationException("Member " + membername + " not part of document");
		}

		public SafeWrap(IDoc doc, IDType<DocMbr> membername)
			: base(doc, membername)
		{
			if (m_member == null)
				throw new System.InvalidOperationException(string.Format("Member {0} not part of document", membername));
		}
		public SafeWrap(IDoc doc, DocMbr<T> membername)
			: base(doc, membername)
		{
			if (m_member == null)
				throw new System.InvalidOperationException(string.Format("Member {0} not part of document", membername));
		}

	}
}
