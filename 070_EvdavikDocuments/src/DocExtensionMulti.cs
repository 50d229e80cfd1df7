/*
 * Two DocExtension forms: one holding a single member, one holding several keyed by name.
 * Extension.CreateDocMember picks the single form when it has exactly one specification.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Documents
{
	public class SingleDocExtension : DocExtension
	{
		protected readonly IDocumentMember m_data;
		internal SingleDocExtension(IDocument doc, Extension ext, IDocumentMember data)
			: base(doc, ext)
		{
			m_data = data;
		}
		#region DocExtension Members

		public override IDocumentMember[] GetMember()
		{
			return new IDocumentMember[] { m_data };
		}

		protected override bool GetDDI(string key, out IDocumentMember DDI)
		{
			// The key is compared ignoring case, in line with the member table BaseDocument
			// builds.
			if (string.Equals(key, m_data.Name, StringComparison.OrdinalIgnoreCase))
			{
				DDI = m_data;
				return true;
			}
			else
			{
				DDI = null;
				return false;
			}
		}
		#endregion
	}

	public class MultipleDocExtension : DocExtension
	{
		protected readonly Dictionary<string, IDocumentMember> m_data;
		internal MultipleDocExtension(IDocument doc, Extension ext, IDocumentMember[] data)
			: base(doc, ext)
		{
			// ToDictionary throws ArgumentException if two members have names that are equal when
			// case is ignored.
			m_data = data.ToDictionary(x => x.Name, StringComparer.OrdinalIgnoreCase);
		}

		#region DocExtension Members

		public override IDocumentMember[] GetMember()
		{
			// Each call returns a new array built from the dictionary's values.
			return m_data.Values.ToArray();
		}

		protected override bool GetDDI(string key, out IDocumentMember DDI)
		{
			return m_data.TryGetValue(key, out DDI);
		}
		#endregion
	}
}
