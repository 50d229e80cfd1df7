using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Render;

namespace Evdavik.Aggr.Charts
{
	/// <summary>
	/// Content of one chart of a position (memberitem) for one alternative: as MS chart for the
	/// screen and, through CreateChart/SetData, as render statement for reports.
	/// </summary>
	public abstract class ChartContent
	{
		protected string memberitem;
		protected int alternative;
		/// <summary>Chart title: the label of the position (set by CreateFormat).</summary>
		protected string m_title;
		public virtual string title => m_title;
		/// <summary>Number format of the values: the position's (after CreateFormat).</summary>
		public virtual INumberFormat<double> format => labels?.PositionFormatter(memberitem, FormatGrading.Full);
		/// <summary>Caption of the y axis.</summary>
		public virtual string yaxis => string.Empty;
		/// <summary>Number format of the position (axis labels and tool tips).</summary>
		protected string formatstyle = "N0";
		protected IResultPositionLabel labels;

		protected ChartContent(string member, int alternative)
		{
			memberitem = member;
			this.alternative = alternative;
			m_title = member;
		}

		/// <summary>Takes label and number format of the position from the document's culture.</summary>
		public void CreateFormat(IResultPositionLabel culture)
		{
			labels = culture;
			if (culture == null || string.IsNullOrEmpty(memberitem)) return;
			m_title = culture.PositionLabel(memberitem, FormatGrading.Full) ?? memberitem;
		}

		public virtual RenderInfo CreateChart()
		{
			if (string.IsNullOrEmpty(memberitem)) return new EmptyRenderInfo();
			return new RenderLineChart(title, yaxis, format, false);
		}

		public abstract Chart CreateMSChart(IReadonlyDoc doc);

		public virtual void SetData(RenderInfo cr, IReadonlyDoc doc) { }
	}

	/// <summary>Placeholder statement that takes no space (e.g. the empty right slot of a chart row).</summary>
	public class EmptyRenderInfo : RenderInfo
	{
		public override SizeF size => SizeF.Empty;
		public override void Draw(Graphics g, int page, bool print) { }
		public override void render(RenderLayoutArgs r) { }
	}

	/// <summary>An MS chart as render statement: drawn as a picture of the chart's size.</summary>
	public class MSChartRenderInfo : RenderInfo
	{
		readonly Chart m_chart;
		public MSChartRenderInfo(Chart chart) { m_chart = chart; }
		public Chart Chart => m_chart;
		public override SizeF size => m_chart == null ? SizeF.Empty : (SizeF)m_chart.Size;
		public override void render(RenderLayoutArgs r) { }
		public override void Draw(Graphics g, int page, bool print)
		{
			if (m_chart == null) return;
			using (var bmp = new Bitmap(m_chart.Width, m_chart.Height))
			{
				m_chart.DrawToBitmap(bmp, new Rectangle(Point.Empty, m_chart.Size));
				g.DrawImage(bmp, 0, 0);
			}
		}
	}

	/// <summary>Common look of the MS charts: frame, background, titles, series of dated values.</summary>
	public class ChartFormatter
	{
		readonly IFormatProvider m_format;

		public ChartFormatter(IFormatProvider format)
		{
			m_format = format;
			Chart = new Chart { Size = new Size(400, 300), BackColor = Color.White };
		}

		/// <summary>Formats a given chart.</summary>
		public ChartFormatter(Chart chart, IFormatProvider format)
		{
			m_format = format;
			Chart = chart;
		}

		/// <summary>Infinite values become NaN (empty points).</summary>
		protected static double InfToNan(double v) => double.IsInfinity(v) ? double.NaN : v;

		public Chart Chart { get; }

		public void BorderAndFrame()
		{
			Chart.BorderlineColor = Color.Gray;
			Chart.BorderlineDashStyle = ChartDashStyle.Solid;
			Chart.BorderlineWidth = 1;
		}

		public void AreaBackground(ChartArea area)
		{
			area.BackColor = Color.White;
			area.AxisX.MajorGrid.LineColor = Color.LightGray;
			area.AxisY.MajorGrid.LineColor = Color.LightGray;
		}

		public virtual void Axis(ChartArea area)
		{
			area.AxisX.LabelStyle.Format = "yyyy";
			area.AxisX.IntervalType = DateTimeIntervalType.Years;
		}

		public void EmptyPointStyle(Series series)
		{
			series.EmptyPointStyle.Color = Color.Transparent;
			series.EmptyPointStyle.BorderWidth = 0;
		}

		public void MainTitle(string title)
		{
			Chart.Titles.Clear();
			Chart.Titles.Add(new Title(title ?? string.Empty, Docking.Top, new Font(FontFamily.GenericSansSerif, 10f, FontStyle.Bold), Color.Black));
		}

		/// <summary>Adds a line series of values over dates; infinite values become empty points.</summary>
		public Series CreateSeries(string name, string legend, INumberFormat<double> format, IEnumerable<DateTime> x, IEnumerable<double> y, Color color, bool dashed)
		{
			var s = new Series(string.IsNullOrEmpty(name) ? "S" + Chart.Series.Count : name)
			{
				ChartType = SeriesChartType.Line,
				XValueType = ChartValueType.Date,
				LegendText = legend,
				BorderWidth = 2,
				BorderDashStyle = dashed ? ChartDashStyle.Dash : ChartDashStyle.Solid
			};
			if (!color.IsEmpty) s.Color = color;
			foreach (var p in x.Zip(y, (d, v) => new { d, v }))
			{
				var i = s.Points.AddXY(p.d, double.IsInfinity(p.v) || double.IsNaN(p.v) ? 0 : p.v);
				if (double.IsInfinity(p.v) || double.IsNaN(p.v)) s.Points[i].IsEmpty = true;
				else s.Points[i].ToolTip = string.Format(m_format, "{0:N0}", p.v);
			}
			EmptyPointStyle(s);
			if (Chart.ChartAreas.Count > 0) s.ChartArea = Chart.ChartAreas[0].Name;
			Chart.Series.Add(s);
			return s;
		}
	}

	/// <summary>
	/// Shows several MS charts in a grid of Columns columns; prints them as one paragraph and copies
	/// them as pictures.
	/// </summary>
	public class MultiChartControl : TableLayoutPanel
	{
		readonly List<Chart> m_charts = new List<Chart>();

		public MultiChartControl()
		{
			AutoScroll = true;
			BackColor = Color.White;
			Dock = DockStyle.Fill;
		}

		public int Columns
		{
			get { return ColumnCount; }
			set { ColumnCount = Math.Max(1, value); }
		}

		public IReadOnlyList<Chart> Charts => m_charts;

		public void Clear()
		{
			foreach (var c in m_charts) c.Dispose();
			m_charts.Clear();
			Controls.Clear();
		}

		public void AddChart(Chart chart)
		{
			m_charts.Add(chart);
			Controls.Add(chart, (m_charts.Count - 1) % Columns, (m_charts.Count - 1) / Columns);
		}

		public Paragraph CreateParagraph() => new Paragraph(m_charts.Select(c => (RenderInfo)new MSChartRenderInfo(c)).ToArray(), null);

		public DataObject GetCopyDataObject()
		{
			var d = new DataObject();
			if (m_charts.Count == 0) return d;
			var w = m_charts.Take(Columns).Sum(c => c.Width);
			var rows = (m_charts.Count + Columns - 1) / Columns;
			var h = m_charts.Max(c => c.Height) * rows;
			var bmp = new Bitmap(Math.Max(1, w), Math.Max(1, h));
			var y = 0;
			for (int i = 0; i < m_charts.Count; i += Columns)
			{
				var x = 0;
				foreach (var c in m_charts.Skip(i).Take(Columns))
				{
					c.DrawToBitmap(bmp, new Rectangle(x, y, c.Width, c.Height));
					x += c.Width;
				}
				y += m_charts.Skip(i).Take(Columns).Max(c => c.Height);
			}
			d.SetImage(bmp);
			return d;
		}
	}

	/// <summary>The trend charts page: the chart grid (Charts1) with the user's settings.</summary>
	public class TrendChartControl : MultiChartControl
	{
		public MultiChartControl Charts1 => this;
		public Evdavik.Framework.Infrastructure.IUserSettings Settings { get; set; }
	}
}

namespace Evdavik.Aggr.Charts
{
	/// <summary>Distribution of the financial rating over the rating classes 1..5; notes are the class letters.</summary>
	public static class RenderFinanzratingVerteilung
	{
		public static readonly string[] notes = { "A", "B", "C", "D", "E" };
	}
}
