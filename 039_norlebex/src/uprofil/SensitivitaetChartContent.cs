/*
 * Draws a column chart of sensitivity results for return on sales, earnings before tax and EBIT
 * for one year. The year is either the one passed in or the document's first plan year.
 * SensitivityService analyses that year. Each measure becomes a series with one column per
 * scenario, and a custom axis label from the analysis sits under each scenario. SetData instead
 * fills a line chart with one point per period.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms.DataVisualization.Charting;
using ChartArea = System.Windows.Forms.DataVisualization.Charting.ChartArea;
using teldarel.data;
using teldarel.common;
using Evdavik.Render;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Properties;
//using Evdavik.Definitions;
using Evdavik.Services;
using Evdavik.Aggr.Charts;
using teldarel.uprofil.data;

namespace norlebex.uprofil
{
	public class SensitivitaetChartContent : ChartContent
	{
		private readonly teldarel.data.Jahresabschluss year;
		public SensitivitaetChartContent(string member, teldarel.data.Jahresabschluss year) : base(member, 0)
		{
			this.year = year;
		}

		public override RenderInfo CreateChart()
		{
			// Returns null when a member is set and an empty placeholder when it is not.
			if (!string.IsNullOrEmpty(memberitem))
				return null;
			else
				return new EmptyRenderInfo();
		}

		public override Chart CreateMSChart(IReadonlyDoc doc)
		{
			teldarel.data.Jahresabschluss year;
			double value = 0;
			CreateFormat(doc.Culture());
			var jahre = doc.PlanJahresabschluesse();
			year = (this.year != null) ? this.year : jahre[0];
			var f = new Evdavik.Aggr.Charts.ChartFormatter(new teldarel.common.CurrencyFormatter(doc.Currency()));
			var chart = f.Chart;
			chart.Size = new System.Drawing.Size(800, 600);
			chart.Legends.Clear();
			chart.Series.Clear();
			f.BorderAndFrame();
			ChartArea ca = chart.ChartAreas.Add("Default");
			f.AreaBackground(ca);
			Sensitivity s = null;
			var service = new SensitivityService(doc);
			var sm = service.Analyze(year);
			new Evdavik.Aggr.ModificationContext();

			var interval = sm.Labels;

			// Series 0, 1 and 2 correspond to the three measures; s is reassigned in each case, so
			// no result carries over.
			for (int j = 0; j <= 2; j++)
			{
				var series = new Series() { ChartType = SeriesChartType.Column };
				switch (j)
				{
					case 0:
						s = sm.SensitivitaetUmsatzrendite();
						value = year["Umsatzrendite"];
						series.LegendText = Evdavik.Aggr.CulturePositionLabel.GetLabel("Umsatzrendite");
						series.LabelForeColor = Color.Blue;
						series.LabelBackColor = Color.White;
						break;
					case 1:
						s = sm.SensitivitaetGvSt();
						value = year["ErgebnisVorSteuer"];
						series.LegendText = Evdavik.Aggr.CulturePositionLabel.GetLabel("ErgebnisVorSteuer");
						series.LabelForeColor = Color.Orange;
						series.LabelBackColor = Color.White;
						break;
					case 2:
						s = sm.SensitivitaetEBIT();
						value = year["EBIT"];
						series.LegendText = Evdavik.Aggr.CulturePositionLabel.GetLabel("EBIT");
						series.LabelForeColor = Color.Red;
						series.LabelBackColor = Color.White;
						break;
				default:
					break;
				}
				// When no sensitivity can be computed, the legend notes NaN for a missing or
				// infinite base value and "<=0" otherwise.
				if (s == null)
					series.LegendText += " (nicht berechenbar " + (double.IsNaN(value) || double.IsInfinity(value) ? double.NaN.ToString() : "<=0") + ")";
				else
				{
					var valuesforyear = s.Values;
					for (int i = 0; i < valuesforyear.Length; i++)
					{
						double temp = valuesforyear[i];
						int id = series.Points.AddXY(i + 1, temp);
						// Values are fractions, so 0.1234 is labelled "12.3 %".
						series.Points[id].Label = string.Format("{0} %", Math.Round(temp * 100, 1));
					}
				}
				series.XValueType = ChartValueType.Double;
				series.YValueType = ChartValueType.Double;
				series.CustomProperties = "DrawingStyle=Cylinder";
				ca.AxisX.IsLabelAutoFit = false;
				ca.AxisX.IsMarginVisible = true;
				ca.AxisY.Crossing = 0;
				ca.AxisX.IsMarksNextToAxis = false;
				ca.AxisX.LabelStyle.IsStaggered = true;
				chart.Series.Add(series);
				chart.AntiAliasing = AntiAliasingStyles.All;
				chart.TextAntiAliasingQuality = TextAntiAliasingQuality.High;
			}

			for (int i = 0; i < interval.Length; i++)
			{
				var label = new CustomLabel();
				// Scenario i is plotted at X = i+1, so a label from i+0.5 to i+1.5 is centred
				// under its column group.
				label.FromPosition = (double)i + 0.5;
				label.Text = interval[i];
				label.ToPosition = (double)i + 1.5;
				ca.AxisX.CustomLabels.Add(label);
			}

			ca.AxisY.LabelStyle.Format = "0.0%";
			ca.AxisY.MajorGrid.LineColor = Color.LightGray;
			f.MainTitle(title);
			f.Chart.Legends.Add("Default");
			f.Chart.Legends["Default"].LegendStyle = LegendStyle.Row;
			f.Chart.Legends["Default"].Docking = Docking.Bottom;
			f.Chart.Legends["Default"].Alignment = StringAlignment.Center;
			// Overrides the text that MainTitle set on the first title.
			f.Chart.Titles[0].Text = "Sensitivitätsanalyse";
			return chart;
		}

		public override void SetData(RenderInfo cr, IReadonlyDoc doc)
		{
			CreateFormat(doc.Culture());
			// Each period gives one point, labelled with the two-digit year of its reporting date
			// and valued with memberitem.
			var data = from JE in ((teldarel.uprofil.data.JAManager)(doc.JAManager())).AllPeriods
					   select new Evdavik.Elements.Chart.DataPoint() { label = JE.Stichtag.ToString("yy"), yvalue = JE[memberitem] };
			(cr as RenderLineChart).SetData(data.ToArray(), alternative);
		}
	}
}
