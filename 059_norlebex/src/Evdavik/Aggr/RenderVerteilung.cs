using System;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Render;
using Evdavik.Sim;

namespace Evdavik.Aggr.Charts
{
	/// <summary>
	/// Bar chart of the simulated distribution (histogram) of one result, e.g. the result before
	/// taxes of a year; the findings are taken from the document the report renders.
	/// </summary>
	public class RenderVerteilung : ChartRenderInfo, IRenderDocument
	{
		/// <summary>the result whose distribution is shown</summary>
		public ResultName verteilung;

		public RenderVerteilung()
		{
			chart = new BarChart();
		}

		/// <summary>Number format of a result: rates and quotas in percent, amounts without decimals.</summary>
		public static string NumberFormat(string name)
		{
			var n = name ?? string.Empty;
			return n.IndexOf("quote", StringComparison.OrdinalIgnoreCase) >= 0 || n.IndexOf("rate", StringComparison.OrdinalIgnoreCase) >= 0
				|| n.IndexOf("zins", StringComparison.OrdinalIgnoreCase) >= 0 ? "0.0%" : "#,##0";
		}

		/// <summary>Fills the chart with the histogram of the result; an empty chart when the findings hold no histogram of it.</summary>
		public void SetData(Findings findings)
		{
			chart.ClearRows();
			var h = findings?.Result[verteilung]?.Histogram;
			if (h?.cluster == null) return;
			var row = chart[0];
			row.points = h.cluster.Select(c => new DataPoint(((c.lowerlimit + c.upperlimit) / 2).ToString(NumberFormat(verteilung.Name)), c.frequence, (c.lowerlimit + c.upperlimit) / 2)).ToArray();
			chart.ScaleXAxis(); chart.ScaleYAxis();
		}

		/// <summary>heading of the chart (088 ZinsCockpit)</summary>
		public string title;
		/// <summary>marker lines (quantile, mean, plan value) given with the result (088 ZinsCockpit)</summary>
		public BarChartLines lines;

		/// <summary>Fills the chart with the histogram of one result and keeps its marker lines (088 ZinsCockpit).</summary>
		public void SetData(Result res, object currency, BarChartLines lines)
		{
			chart.ClearRows();
			this.lines = lines;
			var h = res?.Histogram;
			if (h?.cluster == null) return;
			chart[0].points = h.cluster.Select(c => new DataPoint(((c.lowerlimit + c.upperlimit) / 2).ToString(NumberFormat(verteilung.Name)), c.frequence, (c.lowerlimit + c.upperlimit) / 2)).ToArray();
			chart.ScaleXAxis(); chart.ScaleYAxis();
		}

		void IRenderDocument.SetDocument(IDocument doc)
		{
			// the findings of the last simulation are the document member holding a Findings object
			SetData(doc?.Member.Select(m => m.DataObject).OfType<Findings>().FirstOrDefault());
		}
	}
}
