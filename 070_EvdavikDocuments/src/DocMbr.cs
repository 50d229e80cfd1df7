/*
 * Typed key naming a document member whose data is of type T. It converts implicitly from a string
 * and to the untyped ID. It also offers shortcuts to wrap a document's member or to build a
 * MemberSpecification for this key.
 */
using System;using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;

namespace Evdavik.Documents
{
	[SuppressMessage("ReSharper", "ArrangeThisQualifier"), SuppressMessage("ReSharper", "UnusedVariable")]
	[DebuggerDisplay("DocMbr {ID}")]
	public class DocMbr<T> : Key<DocMbr, T>
	{
		#region --- CTOR & static methods ---
		public DocMbr(string name) : base(name) { }
		/// <summary>
		/// Lets a string stand where a key is expected, e.g. DocMbr&lt;int&gt; count = "Count".
		/// </summary>
		public static implicit operator DocMbr<T>(string name) { return new DocMbr<T>(name); }
		public DocMbr(IDType<DocMbr> name) : base(name) { }
		#endregion

		#region --- CAST ---

		public DocMbr<R> Cast<R>() where R : class
		{
			// Only widening is allowed: DocMbr<string> can become DocMbr<object>, but not the
			// reverse; the ID stays the same.
			if (!typeof(R).IsAssignableFrom(typeof(T))) throw new InvalidCastException();
			return new DocMbr<R>(ID);
		}
		#endregion

		#region --- STRING ---
		public static implicit operator IDType<DocMbr>(DocMbr<T> dm)
		{
			return dm.ID;
		}

		/// <summary>
		/// !!!!!! Achung! Operator Name als String geht nur wegen des impliziten Operator IDType<DOC> -> String !!!!!!
		/// </summary>
		/// <param name="dm"></param>
		/// <returns></returns>
		public static explicit operator string(DocMbr<T> dm)
		{
			return (string)dm.ID;
		}
		#endregion


		#region Document operation
		/// <summary>
		/// SafeWrap throws at once if the document lacks the member; WrapIfPresent returns null
		/// instead.
		/// </summary>
		public SafeWrap<T> Wrap(IDoc doc)
		{
			return new SafeWrap<T>(doc, this);
		}
		public FastWrap<T> WrapIfPresent(IDoc doc)
		{
			return FastWrap<T>.CreateIfPresent(doc, this);
		}

		public MemberSpecification<T> DefaultSpecification()
		{
			return new MemberSpecification<T>(ID);
		}
		public MemberSpecification<T> DefaultSpecification(string externalname)
		{
			return new MemberSpecification<T>(ID, externalname);
		}
		public MemberSpecification<T> DefaultSpecification(string externalname, IDocumentMerge merger)
		{
			// The merger is set by the object initializer after the constructor has run.
			return new MemberSpecification<T>(ID, externalname) { Merger = merger };
		}
		public MemberSpecification<T> DefaultSpecification(IDocumentMerge merger)
		{
			return new MemberSpecification<T>(ID) { Merger = merger };
		}
		#endregion
	}
}
