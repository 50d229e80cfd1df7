using System;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Render;
using Evdavik.Services;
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
			chart.XAxis.Titel.Text = "";
			chart.YAxis.Titel.Text = Central.Instance.Translator()["VerteilungYAchse"];
		}

		/// <summary>Number format of a result: rates and quotas in percent, amounts without decimals.</summary>
		public static string NumberFormat(string name)
		{
			var n = name ?? string.Empty;
			return n.IndexOf("quote", StringComparison.OrdinalIgnoreCase) >= 0 || n.IndexOf("rate", StringComparison.OrdinalIgnoreCase) >= 0
				|| n.IndexOf("zins", StringComparison.OrdinalIgnoreCase) >= 0 ? "0.0%" : "#,##0";
		}

		/// <summary>Fills the chart with the histogram of the result; an empty chart when the findings hold no histogram of it.</summary>
		public void SetData(Findings findings) => SetData(findings?.Result[verteilung], null, lines);

		/// <summary>heading of the chart (088 ZinsCockpit)</summary>
		public string title;
		/// <summary>marker lines (quantile, mean, plan value) given with the result (088 ZinsCockpit)</summary>
		public BarChartLines lines;

		/// <summary>Fills the chart with the histogram of one result under its title, the rates under the bars and the marker lines
		/// at their values (088 ZinsCockpit); bar i fills the x range i..i+1, its cluster's limits at the ends.</summary>
		public void SetData(Result res, object currency, BarChartLines lines)
		{
			chart.ClearRows();
			this.lines = lines;
			chart.titel.Text = title;
			var cl = res?.Histogram?.cluster ?? new Evdavik.DropZone.histogramcluster[0]; // none: an empty chart
			chart[0].points = cl.Select(c => new DataPoint(((c.lowerlimit + c.upperlimit) / 2).ToString(NumberFormat(verteilung.Name)), c.frequence, (c.lowerlimit + c.upperlimit) / 2)).ToArray();
			chart.ScaleXAxis(); chart.ScaleYAxis();
			if (!chart.XAxis.fixedscale) // a fixed scale keeps its labels (024 CLImmo)
			{
				chart.XAxis.ticklabels.Clear();
				for (int i = 0; i < cl.Length; i += cl.Length / 12 + 1) chart.XAxis.ticklabels.Add(i + 0.5, chart[0].points[i].label);
			}
			chart.Lines = lines == null ? null : new BarChartLines(lines.Select(l => new BarChartLine(l.Text, Slot(cl, l.Value)) { Color = l.Color }));
		}

		static float Slot(Evdavik.DropZone.histogramcluster[] c, float v)
		{
			int i = Array.FindIndex(c, x => v <= x.upperlimit); // the first cluster not below the value
			if (i < 0 || i == 0 && v < c[0].lowerlimit) return float.NaN; // beside all bars
			return v < c[i].lowerlimit ? i : i + (c[i].upperlimit > c[i].lowerlimit ? (v - c[i].lowerlimit) / (c[i].upperlimit - c[i].lowerlimit) : 0.5f); // between two clusters: between their bars
		}

		void IRenderDocument.SetDocument(IDocument doc)
		{
			// the findings of the last simulation are the document member holding a Findings object
			SetData(doc?.Member.Select(m => m.DataObject).OfType<Findings>().FirstOrDefault());
		}
	}
}
