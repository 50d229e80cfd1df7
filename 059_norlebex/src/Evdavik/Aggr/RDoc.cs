/*
 * Gives a simulation a read view of a planning document. IRDoc exposes the document, its actual
 * and plan statements and its currency. RDoc implements it over an IDocument and reads each value
 * from the document when asked, so nothing is cached. Paired lower- and upper-case properties
 * return the same value. Ctx.RDoc is the context member under which a simulation finds this view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Matrix;
using Evdavik.Services;
using Evdavik.Sim;
using teldarel.data;

namespace Evdavik.Aggr
{
	/// <summary>Read view of a planning document: its actual and plan statements, plan parameters and currency.</summary>
	public interface IRDoc
	{
		IDocument doc { get; }
		Jahresabschluesse Jahresabschluesse { get; }
		Jahresabschluesse planungen { get; }
		teldarel.common.currency currency { get; }
	}

	/// <summary>Wraps a document; each property reads the document's member when asked.</summary>
	public class RDoc : IRDoc, IReadonlyDoc
	{
		private readonly IDocument m_doc;

		public RDoc(IDocument doc) { m_doc = doc; }
		/// <summary>
		/// The cast throws InvalidCastException unless the read-only document is also an IDocument.
		/// </summary>
		public RDoc(IReadonlyDoc doc) { m_doc = (IDocument)doc; }

		public IDocument doc => m_doc;
		public IDocument Document => m_doc;
		public Jahresabschluesse Jahresabschluesse => m_doc.Get(JA.ISTJAHRESABSCHLUESSE);
		public Jahresabschluesse planungen => m_doc.Get(JA.PLANJAHRESABSCHLUESSE);
		public Jahresabschluesse Planungen => planungen;
		/// <summary>
		/// The document's currency is cast to teldarel.common.currency.
		/// </summary>
		public teldarel.common.currency currency => (teldarel.common.currency)m_doc.Currency();
		public teldarel.common.currency Currency => currency;
		public teldarel.common.Mitarbeiter Mitarbeiter => m_doc.Get(Allg.MITARBEITER);
		public PlanParameter planparameter => m_doc.Get(JA.PLANPARAMETER);

		public Collections.IReadonlyBunchOfThings<DocMbr, IDocumentMember> Member => m_doc.Member;
		public T Get<T>(Key<DocMbr, T> member) => m_doc.Get(member);
		public T Get<T>(string name) => m_doc.Get<T>(name);
		public T Get<T>(IDType<DocMbr> member) => m_doc.Get<T>(member);
	}

	public static partial class Ctx
	{
		public static readonly SimContextMember<IRDoc> RDoc = "RDoc";
	}
}
