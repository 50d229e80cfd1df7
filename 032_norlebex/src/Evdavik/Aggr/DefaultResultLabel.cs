using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Framework.Simulation;
using Evdavik.Services;

namespace Evdavik.Aggr
{
	/// <summary>
	/// Labellers for extra result positions that extensions add to the simulation (e.g. breach
	/// probabilities); each is built per document with the document's own labels as owner.
	/// </summary>
	public class ResultLabelRegistry
	{
		public static readonly CentralKey<ResultLabelRegistry> Key = "ResultLabelRegistry";

		readonly List<Func<IReadonlyDoc, IResultPositionLabel, IResultPositionLabel>> m_factories = new List<Func<IReadonlyDoc, IResultPositionLabel, IResultPositionLabel>>();

		/// <param name="first">true: asked before the labellers registered so far</param>
		public void Add(Func<IReadonlyDoc, IResultPositionLabel, IResultPositionLabel> factory, bool first)
		{
			if (first) m_factories.Insert(0, factory); else m_factories.Add(factory);
		}

		public IEnumerable<IResultPositionLabel> Create(IReadonlyDoc doc, IResultPositionLabel owner)
		{
			foreach (var f in m_factories)
			{
				IResultPositionLabel l = null;
				try { l = f(doc, owner); } catch (Exception) { }
				if (l != null) yield return l;
			}
		}
	}

	/// <summary>
	/// Position labels of a document: registered labellers first (for the positions they know),
	/// then the document's culture.
	/// </summary>
	class CompositeResultPositionLabel : IResultPositionLabel
	{
		readonly IResultPositionLabel m_owner;
		readonly IResultPositionLabel[] m_extra;

		public CompositeResultPositionLabel(IResultPositionLabel owner, IEnumerable<IResultPositionLabel> extra)
		{
			m_owner = owner;
			m_extra = extra.ToArray();
		}

		IResultPositionLabel Known(string name) => m_extra.FirstOrDefault(x => !string.IsNullOrEmpty(x.PositionLabel(name, FormatGrading.Standard)));

		public string PositionLabel(string name, FormatGrading grading) => (Known(name) ?? m_owner)?.PositionLabel(name, grading) ?? name;
		public numberstyle PositionStyle(string name) => (Known(name) ?? m_owner)?.PositionStyle(name) ?? numberstyle.currency;
		public INumberFormat<double> PositionFormatter(string name, FormatGrading grading) => (Known(name) ?? m_owner)?.PositionFormatter(name, grading);
		public IEnumerable<IDisplayPosition> SuggestedStructure() =>
			(m_owner?.SuggestedStructure() ?? Enumerable.Empty<IDisplayPosition>()).Concat(m_extra.SelectMany(x => x.SuggestedStructure()));
	}

	/// <summary>Plan years as period names: period 0 is the first plan statement's year.</summary>
	class PlanYearLabel : IPeriodLabel
	{
		readonly DateTime m_first;
		public PlanYearLabel(DateTime first) { m_first = first; }
		public DateTime Date(int simulationPeriod) => m_first.AddYears(simulationPeriod);
		public string NumberToName(int simulationPeriod, FormatGrading grading) =>
			grading == FormatGrading.Brief ? Date(simulationPeriod).ToString("yy") : Date(simulationPeriod).Year.ToString();
	}

	/// <summary>Names of the alternatives (scenarios) when the document defines none.</summary>
	public class AlternativeNamingDefault : IAlternativeLabel
	{
		public static readonly DocMbr<IAlternativeLabel> AlternativeNamingMember = "AlternativeNaming";
		public static IAlternativeLabel DefaultInstance() => new AlternativeNamingDefault();

		/// <summary>The alternative names the document defines (member AlternativeNaming), else the default names.</summary>
		public static IAlternativeLabel Instance(IReadonlyDoc doc)
		{
			IAlternativeLabel l = null;
			try { l = doc?.Get(AlternativeNamingMember); } catch (Exception) { }
			return l ?? DefaultInstance();
		}
		public int DefaultCount => 1;
		public string NumberToName(int number, FormatGrading grading) =>
			number == 0 ? Central.Instance.Translator()["Alternative.Basis"] : string.Format("{0} {1}", Central.Instance.Translator()["Alternative"], number);
	}

	/// <summary>The labels of the simulation results of a document.</summary>
	public static class DefaultResultLabel
	{
		public static IResultPositionLabel PositionResultLabel(IReadonlyDoc doc)
		{
			var owner = doc.Culture();
			return new CompositeResultPositionLabel(owner, Central.Instance.Get(ResultLabelRegistry.Key)?.Create(doc, owner) ?? Enumerable.Empty<IResultPositionLabel>());
		}

		public static ResultLabel Create(IReadonlyDoc doc)
		{
			var plan = doc.PlanJahresabschluesse();
			var first = plan != null && plan.Any() ? plan.First().enddate : new DateTime(DateTime.Today.Year, 12, 31);
			return new ResultLabel(PositionResultLabel(doc), new PlanYearLabel(first), AlternativeNamingDefault.Instance(doc));
		}
	}

	public static class DocumentLabelExtension
	{
		/// <summary>Display label of a (result) position of this document.</summary>
		public static string PositionLabel(this IReadonlyDoc doc, string position) =>
			DefaultResultLabel.PositionResultLabel(doc).PositionLabel(position, FormatGrading.Standard);
	}
}
