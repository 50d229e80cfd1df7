using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Linq;
using Evdavik.Elements.Table;
using Evdavik.Formatting;

namespace Evdavik.Elements.Chart
{
	/// <summary>
	/// A rectangular piece of a chart (title, axis, legend): render sets its size, Paint draws it at Location.
	/// </summary>
	public abstract class ChartArea
	{
		public SizeF size { get; set; }
		public float width => size.Width;
		public float height => size.Height;
		public PointF Location { get; set; }
		/// <summary>The area's rectangle in chart coordinates (Location and size).</summary>
		public RectangleF Bounds => new RectangleF(Location, size);
		public Margins Overlap = new Margins(0, 0, 0, 0);
		public Margins Padding = new Margins(0, 0, 0, 0);

		protected abstract void Draw(Graphics g);

		/// <summary>Draws the area translated to its Location.</summary>
		public void Paint(Graphics g)
		{
			GraphicsState gs = g.Save();
			g.TranslateTransform(Location.X, Location.Y);
			Draw(g);
			g.Restore(gs);
		}
	}

	/// <summary>Legend of a chart: a table drawn on the right of the chart area.</summary>
	public class ChartLegend : ChartArea
	{
		public TableDef Table { get; set; }
		public void render(Graphics g) => size = Table == null ? SizeF.Empty : (SizeF)Table.Render(g);
		protected override void Draw(Graphics g) => Table?.Draw(g, Point.Empty);
	}

	/// <summary>One value of a chart row; label is used for category axes.</summary>
	public struct DataPoint
	{
		public string label;
		public double yvalue;
		public double xvalue;
		public DataPoint(string label, double yvalue, double xvalue)
		{
			this.label = label;
			this.yvalue = yvalue;
			this.xvalue = xvalue;
		}
	}

	/// <summary>Maps values to pixel positions inside the chart rectangle.</summary>
	public class ChartScale
	{
		public readonly XAxisDef x;
		public readonly YAxisDef y;
		public readonly RectangleF rect;
		public ChartScale(XAxisDef x, YAxisDef y, RectangleF rect)
		{
			this.x = x;
			this.y = y;
			this.rect = rect;
		}
		public double ScaleX(double value) => rect.Left + x.ScaleValue((float)value);
		public double ScaleY(double value) => rect.Top + y.ScaleValue((float)value);
	}

	/// <summary>A data series of a chart.</summary>
	public abstract class ChartRow
	{
		public DataPoint[] points = new DataPoint[0];

		public virtual int Length
		{
			get => points.Length;
			set => Array.Resize(ref points, value);
		}

		/// <summary>Appends a point.</summary>
		public void Add(double x, double y, string label)
		{
			Length = Length + 1;
			points[Length - 1] = new DataPoint(label, y, x);
		}

		public PointF this[int index]
		{
			get => new PointF((float)points[index].xvalue, (float)points[index].yvalue);
			set { points[index].xvalue = value.X; points[index].yvalue = value.Y; }
		}

		/// <summary>The points' labels by index (Text(i) in VB: read and write DataPoint.label).</summary>
		public PointLabels Text => new PointLabels(this);

		public class PointLabels
		{
			readonly ChartRow m_row;
			internal PointLabels(ChartRow row) { m_row = row; }
			public string this[int index] { get => m_row.points[index].label; set => m_row.points[index].label = value; }
		}

		float Extreme(Func<DataPoint, double> v, bool max)
		{
			float r = float.NaN;
			foreach (DataPoint p in points)
			{
				float f = (float)v(p);
				if (!f.IsValid()) continue;
				if (float.IsNaN(r) || (max ? f > r : f < r)) r = f;
			}
			return r;
		}
		public float MaxY => Extreme(p => p.yvalue, true);
		public float MinY => Extreme(p => p.yvalue, false);
		public float MaxX => Extreme(p => p.xvalue, true);
		public float MinX => Extreme(p => p.xvalue, false);

		public abstract void Draw(Graphics g, ChartScale c);
	}

	/// <summary>Bars from zero to each value, one slot of one x unit per point.</summary>
	public class BarChartRow : ChartRow
	{
		public Brush brush { get; set; } = Brushes.Blue;
		public override void Draw(Graphics g, ChartScale c)
		{
			for (int i = 0; i < Length; i++)
			{
				PointF p = this[i];
				if (!p.IsValid()) continue;
				float left = (float)c.ScaleX(p.X), right = (float)c.ScaleX(p.X + 1);
				float gap = (right - left) / 10;
				RectangleF r = RectangleF.FromLTRB(left + gap, (float)c.ScaleY(Math.Max(0, p.Y)), right - gap, (float)c.ScaleY(Math.Min(0, p.Y)));
				if (!r.IsEmpty) g.FillRectangle(brush, r);
			}
		}
	}

	/// <summary>Draws each point as a ball.</summary>
	public class BallChartRow : ChartRow
	{
		public Ball ball { get; set; } = new Ball(Color.LightBlue, Color.Blue);
		public override void Draw(Graphics g, ChartScale c)
		{
			for (int i = 0; i < Length; i++)
				if (this[i].IsValid())
					ball.Draw(g, new PointF((float)c.ScaleX(this[i].X), (float)c.ScaleY(this[i].Y)));
		}
	}

	/// <summary>A labelled vertical marker line at an x value (e.g. mean or quantile in a histogram).</summary>
	public class BarChartLine
	{
		public string Text { get; set; }
		public float Value { get; set; }
		public Pen Color { get; set; } = Pens.Black;
		public BarChartLine(string text, float value)
		{
			Text = text;
			Value = value;
		}
		public void Draw(Graphics g, ChartScale c, Font font)
		{
			if (!Value.IsValid() || Value < c.x.minvalue || Value > c.x.maxvalue) return;
			float x = (float)c.ScaleX(Value);
			g.DrawLine(Color, x, c.rect.Top, x, c.rect.Bottom);
			g.DrawString(Text, font, Brushes.Black, x + 2, c.rect.Top);
		}
	}

	public class BarChartLines : List<BarChartLine>
	{
		public BarChartLines() { }
		public BarChartLines(IEnumerable<BarChartLine> lines) : base(lines) { }
		public void Draw(Graphics g, ChartScale c, Font font)
		{
			foreach (BarChartLine l in this) l.Draw(g, c, font);
		}
	}

	/// <summary>
	/// The model of a whole chart: title, axes, legend and data rows. render lays the parts out, Draw paints them.
	/// </summary>
	public class ChartDef
	{
		public delegate void AreaChangedEventHandler(RectangleF area);
		public event AreaChangedEventHandler AreaChanged;

		readonly List<ChartRow> rows = new List<ChartRow>();
		/// <summary>The rows, for charts that draw them themselves (025).</summary>
		protected IReadOnlyList<ChartRow> m_chartrows => rows;
		XAxisDef m_xaxis;
		YAxisDef m_yaxis;
		TitelDef m_titel;
		Color m_background = Color.White;
		protected RectangleF m_ChartRect;

		public ChartLegend Legende { get; } = new ChartLegend();
		/// <summary>The extent of the laid out title, axes and legend.</summary>
		public SizeF size => new SizeF(YAxis.width + XAxis.width + Legende.width, Math.Max(titel.height + YAxis.height + XAxis.height, Legende.height));
		public BarChartLines Lines { get; set; }

		public ChartDef() : this(new TitelDef(), new XAxisDef(), new YAxisDef(), Color.White) { }
		public ChartDef(TitelDef titel, XAxisDef XAxis, YAxisDef YAxis, Color chartbackground)
		{
			this.titel = titel ?? new TitelDef();
			this.XAxis = XAxis ?? new XAxisDef();
			this.YAxis = YAxis ?? new YAxisDef();
			m_background = chartbackground;
		}

		void OnChanged(object sender) => AreaChanged?.Invoke(new RectangleF(PointF.Empty, size));

		public XAxisDef XAxis
		{
			get => m_xaxis;
			set
			{
				if (m_xaxis != null) m_xaxis.AxisChanged -= OnChanged;
				m_xaxis = value;
				if (m_xaxis != null) m_xaxis.AxisChanged += OnChanged;
				OnChanged(this);
			}
		}
		public YAxisDef YAxis
		{
			get => m_yaxis;
			set
			{
				if (m_yaxis != null) m_yaxis.AxisChanged -= OnChanged;
				m_yaxis = value;
				if (m_yaxis != null) m_yaxis.AxisChanged += OnChanged;
				OnChanged(this);
			}
		}
		public TitelDef titel
		{
			get => m_titel;
			set
			{
				if (m_titel != null) { m_titel.TextChanged -= OnChanged; m_titel.FontChanged -= OnChanged; }
				m_titel = value;
				if (m_titel != null) { m_titel.TextChanged += OnChanged; m_titel.FontChanged += OnChanged; }
				OnChanged(this);
			}
		}
		public Color ChartBackground
		{
			get => m_background;
			set { m_background = value; OnChanged(this); }
		}
		public RectangleF chartrect => m_ChartRect;

		public int RowCount => rows.Count;
		public ChartRow Row(int index) => this[index];
		/// <summary>Setting the index one past the end appends; a null value leaves the row as it is.</summary>
		public ChartRow this[int index]
		{
			get
			{
				if (index == rows.Count) AddRow(CreateRow());
				return rows[index];
			}
			set
			{
				if (value == null) return;
				if (index == rows.Count) rows.Add(value); else rows[index] = value;
				OnChanged(this);
			}
		}
		public virtual ChartRow CreateRow() => new LineChartRow();
		public void AddRow(ChartRow row)
		{
			rows.Add(row);
			OnChanged(this);
		}
		public void ClearRows() => rows.Clear();

		public void SetXScale(float min, float max, float tick)
		{
			XAxis.minvalue = min;
			XAxis.maxvalue = max;
			XAxis.majortick = tick;
			AutoLabels(XAxis);
		}
		public void SetYScale(float min, float max, float tick)
		{
			YAxis.minvalue = min;
			YAxis.maxvalue = max;
			YAxis.majortick = tick;
			AutoLabels(YAxis);
		}

		/// <summary>Scales an axis to the valid values of all rows and writes a label per step.</summary>
		static void ScaleAxis(AxisDef axis, float mn, float mx)
		{
			if (axis.fixedscale) return;
			if (float.IsNaN(mn)) { mn = 0; mx = 0; }
			if (axis.includezero) { mn = Math.Min(0, mn); mx = Math.Max(0, mx); }
			axis.ticklabels.Clear();
			if (mn == mx)
			{
				axis.minvalue = mn;
				axis.maxvalue = mx;
				axis.majortick = 0;
				return;
			}
			INumberFormat<double> format = axis.numberformat;
			AxisDef.ComputeSteps(mn, mx, out double step, out int steps, ref format);
			axis.minvalue = (float)(Math.Floor(mn / step) * step);
			axis.maxvalue = (float)(Math.Ceiling(mx / step) * step);
			axis.majortick = (float)step;
			for (int i = 0; i <= steps; i++)
			{
				double v = axis.minvalue + i * step;
				if (v > axis.maxvalue + step / 2) break;
				axis.ticklabels.Add(v, format.Format(v, false));
			}
		}
		/// <summary>Writes a label in the axis' number format at every major tick of its current range.</summary>
		protected static void AutoLabels(AxisDef axis)
		{
			if (axis.majortick <= 0) return;
			axis.ticklabels.Clear();
			for (double v = axis.minvalue; v <= axis.maxvalue + axis.majortick / 2; v += axis.majortick)
				axis.ticklabels.Add(v, axis.numberformat != null ? axis.numberformat.Format(v, false) : v.ToString());
		}
		IEnumerable<float> Values(Func<ChartRow, float> f) => rows.Select(f).Where(v => v.IsValid());
		public virtual void ScaleYAxis()
		{
			var mx = Values(r => r.MaxY).DefaultIfEmpty(float.NaN).Max();
			var mn = Values(r => r.MinY).DefaultIfEmpty(float.NaN).Min();
			ScaleAxis(YAxis, mn, mx);
		}
		public virtual void ScaleXAxis()
		{
			var mx = Values(r => r.MaxX).DefaultIfEmpty(float.NaN).Max();
			var mn = Values(r => r.MinX).DefaultIfEmpty(float.NaN).Min();
			ScaleAxis(XAxis, mn, mx);
		}

		/// <summary>
		/// Lays out title, axes and legend for the given page width; the y axis takes the height left of firstpageheight.
		/// </summary>
		public virtual void render(Graphics g, float pagewidth, float firstpageheight, float defaultpageheight, bool printing = false)
		{
			Legende.render(g);
			YAxis.render(g, 0);
			titel.render(g, pagewidth - YAxis.width - Legende.width, false);
			XAxis.render(g, pagewidth - YAxis.width - Legende.width);
			YAxis.render(g, Math.Max(20, firstpageheight - titel.height - XAxis.height));
			LayOut();
		}
		void LayOut()
		{
			m_ChartRect = new RectangleF(YAxis.width, titel.height, XAxis.width, YAxis.height);
			titel.Location = new PointF(YAxis.width, 0);
			YAxis.Location = new PointF(0, titel.height);
			XAxis.Location = new PointF(YAxis.width, titel.height + YAxis.height);
			XAxis.axisposition = YAxis.ScaleValue(YAxis.axiscross) - YAxis.height;
			YAxis.axisposition = XAxis.ScaleValue(XAxis.axiscross);
			Legende.Location = new PointF(chartrect.Right, 0);
		}
		/// <summary>Stretches the y axis so the whole chart is the given height.</summary>
		public void SetFullHeight(float height)
		{
			float axis = height - titel.height - XAxis.height;
			if (axis <= 0 || axis == YAxis.height) return;
			YAxis.size = new SizeF(YAxis.width, axis);
			LayOut();
		}

		public virtual void Draw(Graphics g)
		{
			using (Brush b = new SolidBrush(ChartBackground))
				g.FillRectangle(b, new RectangleF(PointF.Empty, size));
			titel.Paint(g);
			DrawChart(g);
			Lines?.Draw(g, Scale, XAxis.tickfont); // over the rows of any chart (a BarChart draws its bars itself)
			YAxis.Paint(g);
			XAxis.Paint(g);
			Legende.Paint(g);
			DrawChartOnTop(g);
		}

		protected ChartScale Scale => new ChartScale(XAxis, YAxis, chartrect);

		protected virtual void DrawChart(Graphics g)
		{
			DrawChartBackground(g);
			HorzGrid(g);
			VertGrid(g);
			ChartScale c = Scale;
			GraphicsState gs = g.Save();
			g.SetClip(chartrect);
			foreach (ChartRow r in rows) r.Draw(g, c);
			g.Restore(gs);
		}
		protected virtual void DrawChartBackground(Graphics g) { }
		protected virtual void DrawChartOnTop(Graphics g) { }

		/// <summary>Horizontal grid lines at the y tick labels.</summary>
		protected virtual void HorzGrid(Graphics g)
		{
			if (!YAxis.ShowGrid) return;
			foreach (var t in YAxis.ticklabels)
			{
				float y = chartrect.Top + YAxis.ScaleValue((float)t.Key);
				g.DrawLine(Pens.LightGray, chartrect.Left, y, chartrect.Right, y);
			}
		}
		/// <summary>Vertical grid lines at the x tick labels.</summary>
		protected virtual void VertGrid(Graphics g)
		{
			if (!XAxis.ShowGrid) return;
			foreach (var t in XAxis.ticklabels)
			{
				float x = chartrect.Left + XAxis.ScaleValue((float)t.Key);
				g.DrawLine(Pens.LightGray, x, chartrect.Top, x, chartrect.Bottom);
			}
		}
	}

	public class LineChart : ChartDef
	{
		public LineChart() { }
		public LineChart(TitelDef titel, XAxisDef XAxis, YAxisDef YAxis, Color chartbackground) : base(titel, XAxis, YAxis, chartbackground) { }
	}

	/// <summary>Chart control showing a line chart.</summary>
	public class LineChartControl : BaseChartControl
	{
		public LineChartControl() => m_charttype = Charttypes.lines;
	}
}
