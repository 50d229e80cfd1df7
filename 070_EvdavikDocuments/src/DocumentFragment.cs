/*
 * Read view that passes every member read to the wrapped document; subclasses decide how another
 * fragment is merged in.
 */
using Evdavik.Collections;

namespace Evdavik.Documents
{
	public abstract class DocumentFragment : IDocumentFragment
	{
		readonly IDocument m_doc;

		public DocumentFragment(IDocument doc)
		{
			m_doc = doc;
		}

		public IReadonlyBunchOfThings<DocMbr, IDocumentMember> Member
		{
			get { return m_doc.Member; }
		}

		public string DocumentName
		{
			get { throw new System.NotImplementedException(); }
		}

		public T Get<T>(Key<DocMbr, T> member)
		{
			return m_doc.Get<T>(member);
		}

		public T Get<T>(IDType<DocMbr> member)
		{
			return m_doc.Get<T>(member);
		}

		public T Get<T>(string member)
		{
			return m_doc.Get<T>(member);
		}

		public object this[string name]
		{
			get { return m_doc[name]; }
		}

		public object this[IDType<DocMbr> member]
		{
			get { return m_doc[member]; }
		}

		/// <summary>
		/// Each subclass defines how the other fragment's members flow into this one.
		/// </summary>
		public abstract void MergeFrom(MergeOptions options, IDocumentFragment other);
	}
}
