/*
 * Holds documents by case-insensitive name and reads a member's data object through the document's
 * string indexer. An unknown document name makes the dictionary throw KeyNotFoundException.
 */
using System;
using System.Collections.Generic;
using Evdavik;

namespace Evdavik.BaseData
{
    public class DocumentCollection
    {
        readonly Dictionary<string, IDocument> m_documents;

        public DocumentCollection()
        {
            m_documents = new Dictionary<string, IDocument>(StringComparer.OrdinalIgnoreCase);
        }

        public object GetMember(string document, string member)
        {
            return m_documents[document][member];
        }
    }
}
