namespace Evdavik.Elements.Chart {
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Base class for all Chart WindowsForm Controls.
	/// </summary>
	/// <example>
	/// The following simple example shows how to use a chart control to create a simple line chart:
	/// <code>
	/// public class ChartTestFrame : Form
	/// {
	///     private Evdavik.Elements.Chart.LineChartControl lineChartControl1;
	///
	///     public ChartTestFrame()
	///     {
	///         lineChartControl1 = new Evdavik.Elements.Chart.LineChartControl();
	///
	///         SuspendLayout();
	///
	///         lineChartControl1.Location = new System.Drawing.Point(8, 8);
	///         lineChartControl1.Size = new System.Drawing.Size(840, 432);
	///         lineChartControl1.TabIndex = 0;
	///
	///         ClientSize = new System.Drawing.Size(856, 446);
	///         Controls.AddRange(new System.Windows.Forms.Control[] { this.lineChartControl1 });
	///         Name = "ChartTestFrame";
	///         Text = "ChartTestFrame";
	///
	///         ResumeLayout(false);
	///     }
    /// }
	/// </code>
	/// </example>
	public class BaseChartControl : Control {
		protected ChartDef m_chart;
		protected Charttypes m_charttype;

		XAxisDef m_xaxis;
		YAxisDef m_yaxis;
		TitelDef m_titel;
		Color m_background=Color.White;
		IContainer components=null;
		public BaseChartControl() {
			InitializeComponent();
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
		}

		/// <summary>
		/// The data of the whole chart, available for advanced use only.
		/// </summary>
		/// <remarks>If you use this property, any subsequent changes to this chartcontrol will be discarded.</remarks>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ChartDef Chart {
			// The chart is built lazily from the current type and the control-level title, axes
			// and background. Each new chart is subscribed to OnAreaChanged so its changes cause a
			// relayout and redraw.
			get {
				if (m_chart == null) {
					// set up default chart
					if (m_charttype == Charttypes.user) {
						// Outside the designer, the user type needs a chart assigned through the
						// setter first. The designer falls back to a line chart so the form still
						// renders.
						if (!DesignMode) throw new System.InvalidOperationException("user defined chart not set to anything");
						m_chart = new LineChart(m_titel, m_xaxis, m_yaxis, m_background);
						m_chart.AreaChanged += new ChartDef.AreaChangedEventHandler(OnAreaChanged);
					}
					if (m_charttype == Charttypes.bars) {
						m_chart = new BarChart(m_titel, m_xaxis, m_yaxis, m_background);
						m_chart.AreaChanged += new ChartDef.AreaChangedEventHandler(OnAreaChanged);
					}
					if (m_charttype == Charttypes.lines) {
						m_chart = new LineChart(m_titel, m_xaxis, m_yaxis, m_background);
						m_chart.AreaChanged += new ChartDef.AreaChangedEventHandler(OnAreaChanged);
					}
				}
				return m_chart;
			}
			set {
				// With no chart yet, only the settings already made on this control are carried
				// over to the assigned chart.
				if (m_chart==null) {
					if (m_yaxis!=null) value.YAxis=m_yaxis;
					if (m_xaxis!=null) value.XAxis=m_xaxis;
					if (m_titel!=null) value.titel=m_titel;
				} else {
					// Unsubscribe first so the replaced chart no longer repaints this control. Its
					// axes, title and element 0 then move to the new chart.
					m_chart.AreaChanged-=new Evdavik.Elements.Chart.ChartDef.AreaChangedEventHandler(OnAreaChanged);
					if (value!=null) {
						value.YAxis=m_chart.YAxis;
						value.XAxis=m_chart.XAxis;
						value[0]=m_chart[0];
						value.titel=m_chart.titel;
					}
				}
				m_chart=value;
				if (m_chart!=null) m_chart.AreaChanged+=new Evdavik.Elements.Chart.ChartDef.AreaChangedEventHandler(OnAreaChanged);
				m_charttype=Charttypes.user;
			}
		}
		/// <summary>
		/// The background color of the chart.
		/// </summary>
		public Color ChartBackground {
			get {return m_background;}
			set {
				m_background = value;
				if (m_chart!=null) {m_chart.ChartBackground = value; PerformLayout();}
			}
		}
		/// <summary>
		/// Chart Type: Lines or Bars
		/// </summary>
		public Charttypes Charttype {
			get {return m_charttype;}
			set {
				if (DesignMode) {m_charttype=value;return;}
				// Clearing m_chart makes the Chart getter below build a chart of the new type.
				// Setting user here outside the designer with an existing chart throws from that
				// getter.
				ChartDef tmp = m_chart;
				m_charttype=value;
				m_chart=null;
				if (tmp!=null) {
					Chart.XAxis=tmp.XAxis;
					Chart.YAxis=tmp.YAxis;
					Chart.titel=tmp.titel;
					Chart.ChartBackground = tmp.ChartBackground;
					Chart[0]=tmp[0];
				}
			}
		}
		/// <summary>
		/// Containes the title of the chart and defines the font.
		/// </summary>
		public TitelDef Titel {
			get {return (m_titel==null)? m_titel=new TitelDef():m_titel;}
			set {
				m_titel=value;
				if (m_chart!=null) {m_chart.titel=value;PerformLayout();}
			}
		}

		public AxisDef XAxis {
			get {return (m_xaxis==null)? m_xaxis=new XAxisDef():m_xaxis;}
			set {
				// The cast throws InvalidCastException for any AxisDef that is not an XAxisDef.
				m_xaxis=(XAxisDef)value;
				if (m_chart!=null) {m_chart.XAxis=(XAxisDef)value;PerformLayout();}
			}
		}
		public YAxisDef YAxis {
			get {return (m_yaxis==null)? m_yaxis = new YAxisDef():m_yaxis;}
			set {
				m_yaxis=value;
				if (m_chart!=null) {m_chart.YAxis=value;PerformLayout();}
			}
		}

		public void OnAreaChanged(RectangleF area) {
			this.PerformLayout();
			// Ceiling rounds each field up, so (1.2, 3.5, 10.1, 4.0) becomes (2, 4, 11, 4).
			this.Invalidate(Rectangle.Ceiling(area));
		}
		protected override void OnLayout(LayoutEventArgs l) {
			base.OnLayout (l);
			if (m_chart!=null) {
				// Repaint the whole control only when rendering changed the chart's size.
				SizeF s = m_chart.size;
				using (Graphics g = CreateGraphics()) {
					m_chart.render(g, Width, Height, Height, false);
					m_chart.SetFullHeight(Height);
				}
				if (!s.Equals(m_chart.size)) Invalidate();
			}
		}
		protected override void OnPaint(PaintEventArgs pe) {
			// Reading Chart may create the chart here, and in user mode may throw.
			if (Chart != null) Chart.Draw(pe.Graphics);
		}
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion
		public enum Charttypes {
			/// <summary>
			/// Line chart
			/// </summary>
			lines,
			LineChart = lines,
			/// <summary>
			/// Bar Chart
			/// </summary>
			bars,
			/// <summary>
			/// User defined chart
			/// </summary>
			user
		}
	}
}
