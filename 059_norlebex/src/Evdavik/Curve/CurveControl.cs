/*
 * Draws a curve chart: gray grid lines and ticks, a blue line, and a translucent green band around
 * it. The blue line follows the Bezier polygon of the curve's points, plus an optional sine term,
 * one value per pixel column. The band's half-width comes from the quantile sequence scaled by
 * EpsilonMax. A change to any property of the current curve triggers a repaint. Assigning a new
 * curve moves the PropertyChanged subscription to it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using Evdavik;
using Evdavik.Controls;
using Evdavik.Algebra;

namespace Evdavik.Curve
{
	public class CurveControl : ChartControl
	{
		private Curve m_curve;
		private System.ComponentModel.IContainer components;

		public CurveControl()
		{
			InitializeComponent();

			m_curve	=	new Curve();
			m_curve.PropertyChanged += m_curve_PropertyChanged;
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
		}

		[Category("Sinuserweiterung"),Description("")]	
		public Curve Curve
		{
			get { return m_curve; }
			set	{
				if (m_curve != value)
				{
					if (m_curve != null) m_curve.PropertyChanged -= m_curve_PropertyChanged;
					m_curve = value;
					if (m_curve != null) m_curve.PropertyChanged += m_curve_PropertyChanged;
					Invalidate();
				}
			}
		}

		private void m_curve_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			Invalidate();
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint(e);
			try
			{
				// The step is at least 1, so the loops always end even when the chart is under 10
				// pixels high; for example, a height of 95 gives a step of 9.
				int step = Math.Max(1, chart.Height / 10);
				// Lines start half a height above CenterY, so one of them falls exactly on
				// CenterY, and the gray pass skips that one.
				int y = CenterY - chart.Height / 2;
				while (y <= chart.Bottom)
				{
					if (y != CenterY) e.Graphics.DrawLine(Pens.LightGray,new Point(chart.Left,y),new Point(chart.Right,y));
					y += step;
				}
				y = CenterY - chart.Height / 2;
				while (y <= chart.Bottom)
				{
					e.Graphics.DrawLine(Pens.Black,new Point(chart.Left - 2,y),new Point(chart.Left + 2,y));
					y += step;
				}

				float max = Math.Max(m_curve.BezierMax,Math.Max(m_curve.EpsilonMax,m_curve.Amplitude));
				// fakt maps the value max to half the chart height; for example, a height of 200
				// and a max of 2 give 50 pixels per unit.
				float fakt = chart.Height / 2f / max;
				// Maxima up to 1 are labelled as a percentage, and larger ones with one decimal
				// place.
				e.Graphics.DrawString(max.ToString(max <= 1d ? "0%" : "0.0"),Font,Brushes.Black,new PointF(chart.Left,chart.Top));

				PointF[]
					line = new PointF[chart.Width],
					top = new PointF[chart.Width],
					bottom = new PointF[chart.Width];

				PointF[] points = m_curve.Point.ToArray();
				// The value is negative because screen Y grows downward, so positive curve values
				// are drawn above CenterY.
				float y_max = -m_curve.BezierMax * m_curve.BezierMax / max * fakt;
				for (int n = 0; n < points.Length; n++)
				{
					points[n].X *= periodwidth;
					points[n].X += chart.Left;
					points[n].Y *= y_max;
					points[n].Y += CenterY;
				}
				PointF[] polygon = Bezier.ToPolygon(points);
				List<PointF> grach_lpoints = new List<PointF>();
				var qs = this.Curve.CreateQuantilSequenz();

				for(int x = 0; x < chart.Width; x++)
				{
					line[x]= new PointF(x + chart.Left,0);
					bool found = false;
					// Takes the Y of the first polygon vertex to the right of this column; if none
					// is found, the last vertex is used.
					for(int j = 0; j < polygon.Length - 1; j++)
					{
						if (polygon[j].X > line[x].X)
						{ 
							line[x].Y += polygon[j].Y;
							found = true;
							break;
						}
					}
					if (!found) line[x].Y += polygon.Last().Y;
					if (m_curve.Cycle > 0)
					{
						// One unit of t spans Cycle times periodwidth pixels, and a full sine
						// period spans two units; subtracting the value at x = 0 makes the sine
						// term start at zero on the left edge.
						double t = x / (m_curve.Cycle * periodwidth)  - m_curve.Phase / 2f;
						line[x].Y -= (float)(( Math.Sin(t * Math.PI) - Math.Sin(-m_curve.Phase / 2f * Math.PI)) * m_curve.Amplitude * fakt);
					}
			
					top[x] = line[x];
					bottom[x] = line[x];

					if (m_curve.Sigma > 0)
					{
						// The band half-width is the quantile at this column's period position,
						// scaled by EpsilonMax and fakt.
						float eps = (float)qs.Quantil((double)x / (double)periodwidth) * m_curve.EpsilonMax * fakt;
						top[x].Y -= eps;
						bottom[x].Y += eps;
					}
			
					// A NaN stops painting before the band or the line is drawn.
					if (float.IsNaN(top[x].Y) || float.IsNaN(line[x].Y)) return;
					if (x / periodwidth > grach_lpoints.Count) grach_lpoints.Add(line[x]);
				}
				List<PointF> grenze = new List<PointF>();
				// Top points run right to left and bottom points left to right, so together they
				// trace one closed outline for the filled polygon.
				grenze.AddRange(Enumerable.Reverse(top));
				grenze.AddRange(bottom);
				e.Graphics.DrawLines(Pens.Green,grenze.ToArray());
				using (SolidBrush brush = new SolidBrush(Color.FromArgb(50, Color.Green))) e.Graphics.FillPolygon(brush, grenze.ToArray());
				e.Graphics.DrawLines(Pens.Blue,line);
			}
			catch(Exception ) {}
		}
		#region Vom Komponenten-Designer generierter Code

		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// AggregateControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "AggregateControl";
			this.Size = new System.Drawing.Size(553, 408);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
