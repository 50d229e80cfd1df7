/*
 * Holds named objects for a document context, with keys compared ignoring case.
 */
using System;
using Evdavik.Collections;

namespace Evdavik.Documents
{
	public class DocumentContext
	{
		protected NullableDictionary<string, object> m_attributes;
		public DocumentContext()
		{
			m_attributes = new NullableDictionary<string, object>(System.StringComparer.OrdinalIgnoreCase);
		}

		public object this[string key]
		{
			get
			{
				return m_attributes[key];
			}
			set
			{
				m_attributes[key] = value;
			}
		}
	}
}
