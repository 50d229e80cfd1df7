using System;
using System.Collections.Generic;
using System.Linq;
using Chart = System.Windows.Forms.DataVisualization.Charting.Chart;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Formatting;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Sim;

namespace Evdavik.Aggr.Charts
{
	/// <summary>
	/// Chart node: one chart per result of the user's result definitions (QuantilManager) for the
	/// alternative m_mix, a line of the mean or (QGraphic) the mean with its 5%-95% spread, then the
	/// charts a subclass adds in AddExtras (085 ReportGrafikMitStreuung).
	/// </summary>
	public class ReportGrafikMixDyn : PrintableRenderedNode
	{
		protected int m_mix;
		readonly List<ChartContent> m_charts = new List<ChartContent>();

		public IReadOnlyList<ChartContent> Charts => m_charts;

		protected virtual void AddExtras() { }

		protected virtual void AddChart(QuantilDefinition q) =>
			AddChart(q.QGraphic ? new RangeChartContent(q.Name, m_mix) : new MixChartContent(q.Name, m_mix));

		protected void AddChart(ChartContent c) => m_charts.Add(c);

		public override Paragraph CreateRenderInfo(bool printing)
		{
			m_charts.Clear();
			var qm = SimulationFrame.DefaultFrame?.QuantilManager(m_document);
			if (qm != null)
				foreach (var q in qm.List) AddChart(q);
			AddExtras();
			var culture = ((IReadonlyDoc)m_document).Culture();
			foreach (var c in m_charts) c.CreateFormat(culture);
			return new Paragraph(m_charts.Select(c => c.CreateChart()).ToArray(), this);
		}

		public override void SetData(Paragraph ri)
		{
			for (int i = 0; i < m_charts.Count; i++) m_charts[i].SetData(ri[i], m_document);
		}
	}

	/// <summary>Mean of a result over the simulated years for one alternative (row 0 of a line chart).</summary>
	public class MixChartContent : ChartContent
	{
		public MixChartContent(string member, int alternative) : base(member, alternative) { }

		/// <summary>Drawn as render statement only; no MS chart.</summary>
		public override Chart CreateMSChart(IReadonlyDoc doc)
		{
			CreateFormat(doc.Culture());
			return null;
		}

		public override void SetData(RenderInfo cr, IReadonlyDoc doc)
		{
			CreateFormat(doc.Culture());
			var f = doc.Findings();
			if (f != null && cr is RenderLineChart c) c.SetData(Points(f, r => r.mw), 0);
		}

		/// <summary>One point per simulated year (label 1, 2, ...); NaN where the result is missing.</summary>
		protected DataPoint[] Points(Findings f, Func<Result, double> value) =>
			Enumerable.Range(0, f.MaxPeriods).Select(y =>
			{
				var r = f.Result[memberitem, y, alternative];
				return new DataPoint((y + 1).ToString(), r == null ? double.NaN : value(r), y);
			}).ToArray();
	}

	/// <summary>Mean (row 0) with the 5% and 95% quantiles (rows 1, 2) of a result over the years.</summary>
	public class RangeChartContent : MixChartContent
	{
		public RangeChartContent(string member, int alternative) : base(member, alternative) { }

		public override RenderInfo CreateChart() => new RenderLineChartMitStreuung(title, yaxis, format, false);

		public override void SetData(RenderInfo cr, IReadonlyDoc doc)
		{
			base.SetData(cr, doc);
			var f = doc.Findings();
			if (f == null || !(cr is RenderLineChart c)) return;
			c.SetData(Points(f, r => r.Quantilwert(0.05)), 1);
			c.SetData(Points(f, r => r.Quantilwert(0.95)), 2);
		}
	}

	/// <summary>Line chart of a mean with its spread: rows 1 and 2 are the quantile lines.</summary>
	public class RenderLineChartMitStreuung : RenderLineChart
	{
		public RenderLineChartMitStreuung(string title, string yaxis, INumberFormat<double> format, bool printing) : base(title, yaxis, format, printing) { }
	}
}
