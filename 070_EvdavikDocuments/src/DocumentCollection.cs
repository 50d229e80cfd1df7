using System;
using System.Collections.Generic;

namespace Evdavik.Documents
{
	public class DocumentCollection
	{

		/// <summary>
		/// Dokumente enthalten, die DokumentenKomponenten enthalten, die CollectionBinding<..>.. anbieten...
		/// </summary>
		private readonly Dictionary<string, IDocument> m_documents = new Dictionary<string, IDocument>(StringComparer.OrdinalIgnoreCase);

		public DocumentCollection()
		{
		}

		/// <summary>
		/// An unknown document name throws KeyNotFoundException, an unknown member gives whatever
		/// the document indexer gives.
		/// </summary>
		public object GetMember(string document, string member)
		{
			return m_documents[document][member];
		}
	}

}
