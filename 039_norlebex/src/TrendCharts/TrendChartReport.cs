/*
 * Registers the trend chart data member and renders its selected positions as a report.
 * TrendExtension seeds the selection from the first configured chart. TrendChartsReport pairs the
 * selected entries two per row in TrendChartRenderInfo and rebuilds all rows when the selection
 * changes. PlanChartContent draws one position over all annual periods. When the position's
 * template splits into several additive parts, each part is drawn as a stacked area beneath the
 * position's own series.
 */
using System;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Render;
using Evdavik.Elements;
using Evdavik.Properties;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Aggr.Charts;
using System.Drawing;
using Evdavik.Elements.Chart;
using System.Windows.Forms;
using Evdavik.Services;
using Evdavik.Aggr;
using Evdavik.Formatting;

using teldarel.data;
using teldarel.common;
using teldarel.MJPlanung;
using norlebex.Risiken;

namespace norlebex.TrendCharts
{
  using Evdavik.Infrastructure.Attributes;

	#region Extensions
	[ExtensionAttribute("TCharts", "Trendcharts")]
	public class TrendExtension : Extension
	{
		public TrendExtension() 
		{
			AddSpecification(UP.TrendCharts.DefaultSpecification("TrendCharts"));
			m_DisplayName = "TELDAREL TrendCharts";
		}

		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			// Only the trend chart member is built here; any other member goes to the base
			// extension.
			if (m.MemberName != UP.TrendCharts)
				return base.CreateDataObject(doc, m);

			teldarel.data.TrendCharts tc = new teldarel.data.TrendCharts();
			teldarel.MJPlanung.JAConfig jac = Evdavik.Central.Instance.Catalog().JAConfig();
			// With a JA configuration, the initial selection is the position of each member of the
			// first configured chart, in order.
			if (jac != null)
				tc.x__selection = ((teldarel.MJPlanung.JAConfigN)jac).Charts[0].members.Select<teldarel.data.JAConfig.Member, string>((q) => q.position).ToArray();
			return tc;
		}
	}
	#endregion

	[ReportAttribute("Trendcharts", "Trendcharts")]
	public class TrendChartsReport : Paragraph, IDisposable
	{
		protected teldarel.data.TrendCharts m_tc;

		public TrendChartsReport()
		{
			AlwaysRecreate = true;
		}

		protected void CreateStatements()
		{
			// Rounds up to two charts per row: 5 entries give (5+1)/2 = 3 rows, using indices 0/1,
			// 2/3 and 4, with an empty name in the last row's second slot.
			int cnt = (m_tc.Count + 1) / 2;

			if (cnt > 0)
			{
				for (int i = 0; i < cnt; i++)
				{
					int k = i * 2;
					Add(new TrendChartRenderInfo(new PlanChartContent(m_tc[k].name, 0), new PlanChartContent((k + 1 < m_tc.Count) ? m_tc[k + 1].name : string.Empty, 0), Document));
				}
			}
		}

		public void Dispose()
		{
			if (m_tc != null)
			{
				m_tc.SelectionChanged -= OnTrendChanged;
				m_tc = null;
			}
		}

		public override void OnDocumentChanged()
		{
			base.OnDocumentChanged();
			// Unsubscribes from the old selection before fetching the new document's, so only the
			// current document triggers rebuilds.
			if (m_tc != null)
				m_tc.SelectionChanged -= OnTrendChanged;
			m_tc = Document.Get<teldarel.data.TrendCharts>(UP.TrendCharts);
			if (m_tc != null)
				m_tc.SelectionChanged += OnTrendChanged;
			CreateStatements();
		}

		public void OnTrendChanged()
		{
			// Old rows are removed before recreation, then data is set and a refresh raised so the
			// new rows show.
			ClearAll();
			CreateStatements();
			SetData();
			OnRefresh();
		}
	}

	#region PlanChartContent
	public class PlanChartContent : ChartContent
	{
		public IReadonlyDoc Document { get; set; }

		public PlanChartContent(string member, int alternative = 0)
			: base(member, alternative)
		{
		}

		public override RenderInfo CreateChart()
		{
			// Without a member item the slot renders as empty instead of as a chart.
			if (!string.IsNullOrEmpty(memberitem))
			{
				return new MSChartRenderInfo(CreateMSChart(Document));
			}

			return new EmptyRenderInfo();
		}

		public override System.Windows.Forms.DataVisualization.Charting.Chart CreateMSChart(IReadonlyDoc doc)
		{
			var culture = doc.Culture();
			CreateFormat(culture);
			var fmt = new teldarel.common.CurrencyFormatter(doc.Currency());
			var cf = new ChartFormatter(fmt);
			var chart = cf.Chart;
			chart.Legends.Clear();
			chart.Series.Clear();
			cf.BorderAndFrame();
			var area = chart.ChartAreas.Add("Default");
			cf.AreaBackground(area);

			if (!string.IsNullOrEmpty(memberitem))
			{
				var jas = doc.Get<teldarel.uprofil.data.JAManager>("TELDAREL.JAManager").AllPeriods.ToArray();
				var pt = Evdavik.Central.Instance.GlobalTemplates().plantemplate;
				var templ = pt.GetTemplate(memberitem);
				if (templ != null)
				{
					var portions = templ.PrepareMultiply(pt);
					// The breakdown is drawn only when the template has more than one part and is
					// additive; each part is plotted against the period end dates.
					if (portions != null && portions.parts.Count > 1 && portions.IsAdditive)
					{
						foreach (var part in portions.parts)
						{
							var series = new Series(part.Name)
							{
								ChartType = SeriesChartType.StackedArea,
								XValueType = ChartValueType.Date
							};
							for (int i = 0; i < jas.Length; i++)
							{
								int pt1 = series.Points.AddXY(jas[i].enddate, jas[i][part.Name]);
								// Infinite values become empty points, which EmptyPointStyle then
								// styles.
								if (double.IsInfinity(series.Points[pt1].YValues[0]))
									series.Points[pt1].IsEmpty = true;
							}
							cf.EmptyPointStyle(series);
							series.ToolTip = "#VAL{" + formatstyle.ToString() + "}";
							series.LegendText = CulturePositionLabel.GetLabel(part.Name);
							series.ChartArea = "Default";
							chart.Series.Add(series);
						}
						chart.Legends.Add("Default");
					}
				}
				// The position's own series is added whether or not a breakdown was drawn.
				cf.CreateSeries(string.Empty, CulturePositionLabel.GetLabel(memberitem),
					culture.PositionFormatter(memberitem), jas.Select(x => x.enddate), jas.Select(x=> x[memberitem]), Color.Empty, false);
			}
			area.AxisY.LabelStyle.Format = formatstyle.ToString();
			area.AxisY.MajorGrid.LineColor = Color.LightGray;
			cf.Axis(area);
			cf.MainTitle(title);
			return chart;
		}

		public override void SetData(RenderInfo cr, IReadonlyDoc doc)
		{
			Document = doc;
			var culture = doc.Culture();
			CreateFormat(culture);
			if (!string.IsNullOrEmpty(memberitem))
			{
				var jas = doc.Get<teldarel.uprofil.data.JAManager>("TELDAREL.JAManager").AllPeriods.ToArray();
				Evdavik.Elements.Chart.DataPoint[] da = new Evdavik.Elements.Chart.DataPoint[jas.Length];
				for (int i = 0; i < jas.Length; i++)
				{
					da[i] = new Evdavik.Elements.Chart.DataPoint();
					// Each period gets a two-digit year label from Stichtag and the position's
					// value.
					da[i].label = jas[i].Stichtag.ToString("yy");
					da[i].yvalue = jas[i][memberitem];
				}
			}
		}
	}
	#endregion

	#region TrendChartRendererInfo
	public class TrendChartRenderInfo : LineRenderInfo, IRenderDocument
	{
		private readonly PlanChartContent chart1;
		private readonly PlanChartContent chart2;

		public TrendChartRenderInfo(PlanChartContent chart1, PlanChartContent chart2, IDocument doc)
			: base(null, LineRenderInfo.Flags.Vertical | LineRenderInfo.Flags.StretchRecordsHorizontal)
		{
			// Both contents get the document and format first, because CreateChart builds its
			// chart from Document.
			chart1.Document = doc;
			chart2.Document = doc;
			var f = doc.Culture();
			chart1.CreateFormat(f);
			chart2.CreateFormat(f);

			items = new RenderInfo[] { chart1.CreateChart(), chart2.CreateChart() };
			this.chart1 = chart1;
			this.chart2 = chart2;
		}

		public void SetDocument(IDocument doc)
		{
			// items[0] and items[1] match chart1 and chart2 in the order the constructor built
			// them.
			chart1.SetData(items[0], doc);
			chart2.SetData(items[1], doc);
		}
	}
	#endregion
}
