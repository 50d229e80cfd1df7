using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Render;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>
	/// Simulation results over the years for each selected alternative (mix): a title row with the
	/// years, then the rows a subclass adds in CreateContent (085 UwertMixErgebnisse). WktLine shows
	/// the probability of an abort event per year.
	/// </summary>
	public class RenderMixErgebnisse : TableRenderInfo, IRenderDocument
	{
		/// <summary>The alternatives shown, in this order.</summary>
		public class AlternativeSelection
		{
			public List<int> Selected = new List<int>();
		}

		protected IDocument m_document;
		protected FastWrap<Findings> m_findings;
		protected FastWrap<ACParam> m_ac;
		protected INumberFormat<double> m_currency;

		public AlternativeSelection SelectedAlternatives { get; } = new AlternativeSelection();

		protected Findings Sim => m_findings?.Content;
		/// <summary>The simulated years (0 without results).</summary>
		public int NumJahre => Sim?.MaxPeriods ?? 0;
		/// <summary>Only one alternative is shown: no column with the alternative's name.</summary>
		public bool SingleMix => SelectedAlternatives.Selected.Count <= 1;

		public virtual void SetDocument(IDocument doc)
		{
			m_document = doc;
			m_findings = SimResult.Findings.Wrap(doc);
			m_ac = SimResult.AC.Wrap(doc);
			m_currency = Allg.CURRENCY.Wrap(doc).Content;
			SelectedAlternatives.Selected.Clear();
			SelectedAlternatives.Selected.AddRange(Enumerable.Range(0, Sim?.MaxAlternatives ?? 0));
		}

		void IRenderDocument.SetDocument(IDocument doc) => SetDocument(doc);

		public string MixName(int alternative)
		{
			var label = m_document == null ? null : ((IReadonlyDoc)m_document).Get(AlternativeNamingDefault.AlternativeNamingMember);
			return label?.NumberToName(alternative, FormatGrading.Brief) ?? (alternative + 1).ToString();
		}

		/// <summary>The rows of the report (after the year header).</summary>
		public virtual void CreateContent() { }

		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef();
			var head = table.AddRow();
			head.CopyProperties(TableStyles.Header);
			head.AddCell();
			if (!SingleMix) head.AddCell();
			for (int n = 0; n < NumJahre; n++) head.AddCell((n + 1).ToString(), false);
			if (Sim != null) CreateContent();
			table.CellPadding = 1;
			table.Render(r.g);
		}

		/// <summary>Probability of the event per year for each selected alternative; the abort condition in force is bold.</summary>
		protected void WktLine(string label, string name, bool abortcondition)
		{
			TableRow lastrow = null;
			foreach (int alt in SelectedAlternatives.Selected)
			{
				lastrow = table.AddRow();
				var c = lastrow.AddCell(label, false);
				c.align = ContentAlignment.MiddleLeft;
				c.bold = abortcondition;
				if (!SingleMix) lastrow.AddCell(MixName(alt), false).align = ContentAlignment.MiddleLeft;
				for (int n = 0; n < NumJahre; n++)
				{
					var l = Sim.Likeliness[name, n, alt];
					if (l == null) lastrow.AddCell();
					else lastrow.AddCell(l.Probability.ToString("P2"), false);
				}
			}
			if (lastrow != null) lastrow.BottomFrame = new Pen(Color.DarkBlue, 1.5F);
		}
	}
}
