/*
 * Builds a document's member table from its template's extensions and gives typed and untyped
 * get/set access to each member's data object by name or ID. The constructor asks every template
 * extension for its DocExtension and gathers all of their members into one case-insensitive table.
 * It wraps that table in a BunchOfThings and only then tells each member that creation is
 * finished. Reads of an unknown member give null or default(T), while writes throw. Subclasses
 * create members through DoCreateMember, which is reached via the explicit
 * IWritableDocument.CreateMember.
 */
using System;
using System.Collections.Generic;
using Evdavik.Collections;
using System.Xml.Serialization;
using Evdavik.Algebra.Collections;
using System.Drawing.Imaging;

namespace Evdavik.Documents
{
	public abstract class BaseDocument : IWritableDocument
	{
		protected abstract IDocumentMember DoCreateMember(IDocumentMemberSpecification specifiation);

		protected string	m_name;
		protected BaseDocument(DocTemplate templ)
		{
			m_template = templ;
			// Names are matched ignoring case, so "Price" from one extension and "price" from
			// another collide and hit the duplicate check below.
			NullableDictionary<string, IDocumentMember> colmem = new NullableDictionary<string, IDocumentMember>(StringComparer.OrdinalIgnoreCase);
			List<DocExtension> colext = new List<DocExtension>();

			foreach (var v in templ.Extensions)
			{
				DocExtension dext = v.CreateDocMember(this);
				// An extension whose CreateDocMember returns null adds no members and is left out
				// of m_extensions.
				if (dext != null)
				{
					foreach (var vx in dext.GetMember())
					{
						if (colmem.ContainsKey(vx.Name))
						{
							throw new ArgumentException(
								"Document Member " + vx.Name + " is supposed to be inserted twice");
						}
						colmem.Add(vx.Name, vx);
					}
					colext.Add(dext);
				}
			}


			m_extensions = colext;
			m_member = new BunchOfThings<DocMbr, IDocumentMember>(colmem);

			// This runs after m_member and m_extensions are assigned, so a member reacting to
			// DocumentCreationFinished can already look up other members through the document
			// passed in.
			foreach (var v in colmem.Values)
			{
				v.DocumentCreationFinished(this);
			}

		}

		readonly protected IReadOnlyList<DocExtension> m_extensions;

		readonly BunchOfThings<DocMbr, IDocumentMember> m_member;
		readonly protected DocTemplate m_template;

		#region IWritableDocument Members
		public object this[string member]
		{
			get
			{
				// An unknown member reads as null instead of throwing.
				return m_member[member] == null ? null : m_member[member].DataObject;
			}
			set
			{
				InnerSet(m_member[member], value, member);
			}
		}
		public object this[IDType<DocMbr> member]
		{
			get
			{
				return m_member[member] == null ? null : m_member[member].DataObject;
			}
			set
			{
				InnerSet(m_member[member], value, member.Name);
			}
		}

		/// <summary>
		/// Every setter ends here: a missing member throws InvalidOperationException with its name,
		/// so writes cannot miss silently the way reads do.
		/// </summary>
		private void InnerSet(IDocumentMember m, object value, string membername)
		{
			if (m != null)
			{
				m.DataObject = value;
			}
			else
			{
				throw new InvalidOperationException("Member " + membername + " not implemented");
			}
		}

		public T Get<T>(Key<DocMbr, T> member)
		{
			// An unknown member gives default(T); a present member whose DataObject is not a T
			// makes the cast throw.
			return m_member[member.ID] == null ? default(T) : (T)m_member[member.ID].DataObject;
		}

		public T Get<T>(string member)
		{
			return m_member[member] == null ? default(T) : (T)m_member[member].DataObject;
		}
		public T Get<T>(IDType<DocMbr> member)
		{
			return m_member[member] == null ? default(T) : (T)m_member[member].DataObject;
		}

		public void Set<T>(Key<DocMbr, T> member, T value)
		{
			InnerSet(m_member[member.ID], value, member.Name);
		}
		public void Set<T>(string member, T value)
		{
			InnerSet(m_member[member], value, member);
		}
		public void Set<T>(IDType<DocMbr> member, T value)
		{
			InnerSet(m_member[member], value, member.Name);
		}

		[XmlIgnore]
		public IReadonlyBunchOfThings<DocMbr,IDocumentMember> Member { get { return m_member; } }
		#endregion

		#region IWritableDocument Members
		IDocumentMember IWritableDocument.CreateMember(IDocumentMemberSpecification specifiation)
		{
			return DoCreateMember(specifiation);
		}

		[XmlIgnore]
		public string DocumentName
		{
			get { return m_name; }
		}
		#endregion
	}
}
