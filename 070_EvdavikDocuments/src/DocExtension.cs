using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Documents
{
	/// <summary>
	/// Per-document instance of an extension; subclasses decide how member names map to members.
	/// </summary>
	public abstract class DocExtension : IDocumentMemberProvider
	{
		protected readonly IDocument m_document;
		protected readonly Extension m_extension;

		public abstract IDocumentMember[] GetMember();
		protected abstract bool GetDDI(string key, out IDocumentMember DDI);

		public DocExtension(IDocument doc, Extension ext)
		{
			m_extension = ext;
			m_document = doc;
		}


		#region IDocumentMemberProvider Members

		public IDocumentMember GetMember(string key)
		{
			IDocumentMember dm;
			if (GetDDI(key, out dm)) return dm;
			return null;
		}

		#endregion

		/// <summary>
		/// Original-Dokument, für das die Zusatzfunktionalität geladen wurde
		/// </summary>
		public IDocument document { get { return m_document; } }

		/// <summary>
		/// wird nach dem LOAD des Dokumentes aufgerufen
		/// </summary>
		public virtual void AfterLoad()
		{
			m_extension.AfterLoadData(this);
		}

		/// <summary>
		/// wird vor dem SAVE des Dokumentes aufgerufen
		/// </summary>
		public virtual void BeforeSave()
		{
			m_extension.BeforeSaveData(this);
		}

		/// <summary>
		/// Reading an unknown key gives null, writing one throws.
		/// </summary>
		public object this[string key]
		{
			get
			{
				IDocumentMember dm;
				if (GetDDI(key, out dm)) return dm.DataObject;
				return null;
			}
			set
			{
				IDocumentMember dm;
				if (GetDDI(key, out dm))
				{
					dm.DataObject = value;
					return;
				}
				throw new InvalidOperationException(string.Format("Member {0} nicht implementiert", key));
			}
		}

		/// <summary>
		/// Splits a path such as "member/Prop/0": the first part names a member of this extension,
		/// the rest is resolved step by step by the extension.
		/// </summary>
		public object GetExtensionMemberPath(string name)
		{
			string[] sks = name.Split('/');
			object res = this[sks[0]];
			if (res == null) return null;
			if (sks.Length == 1) return res;
			// The list holds the parts after the member name, so PathResolve starts with the next
			// part on the member data.
			List<string> remainder = sks.Skip(1).ToList();

			// Each PathResolve call consumes one or two parts; a null result stops the loop.
			while (res != null && remainder.Count > 0)
			{
				res = m_extension.PathResolve(res, remainder);
			}
			// Parts left unconsumed mean the path could not be resolved, so the result is
			// discarded.
			if (remainder.Count == 0) return res;
			return null;
		}
	}
}
