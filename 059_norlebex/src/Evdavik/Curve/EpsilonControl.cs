/*
 * Draws a widening band from the Curve's quantile sequence and lets the user edit its Sigma and
 * growth by dragging two markers. m_quantile holds both values. The public properties set them and
 * repaint. The drag callbacks set them directly, and PropertyChanged is raised for both names only
 * once the move ends. The growth marker has a fixed period, and G turns its dragged height back
 * into a growth rate.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
// using Evdavik.Binding;
// using Evdavik.Binding.Basics;

namespace Evdavik.Curve
{
	/// <summary>
	/// This class allows input/output access
	/// </summary>
	public partial class EpsilonControl : ChartControl, INotifyPropertyChanged
	{
		private Curve.QuantilSequenz m_quantile;

		/// <summary>
		/// Period where the growth marker sits; its height is the band half-width at that period.
		/// </summary>
		private const int GrowthDisplayPeriod = 3;

		public event PropertyChangedEventHandler PropertyChanged;

		public EpsilonControl()
		{
			InitializeComponent();
			m_quantile = new Curve.QuantilSequenz(Curve.periods)
								{
									Sigma = 10,
									SigmaGrowth = 0.2f
								};
			SetMarkers(new ChartMarker[] { 
				new ChartMarker(){ Color =  Color.Blue, 
					PropertyToLocation = SigmaToLocation, 
					LocationToProperty = LocationToSigma, 
					ToolTipText = "Streuung"},
				new ChartMarker(){ Color =  Color.Green,
					PropertyToLocation = GrowthToLocation, 
					LocationToProperty = LocationToGrowth,
					ToolTipText = "Wachstum"}});

		}

		public float Sigma
		{
			get
			{
				return m_quantile.Sigma;
			}
			set
			{
				m_quantile.Sigma = value;
				this.Invalidate();
			}
		}

		public float Growth
		{
			get
			{
				return m_quantile.SigmaGrowth;
			}
			set
			{
				m_quantile.SigmaGrowth = value;
				this.Invalidate();
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			//outer area
			base.OnPaint(e);
			//grid
			for (int y = CenterY - chart.Height / 10 * 5; y <= chart.Bottom; y += chart.Height / 10)
			{
				// Grid lines lie a tenth of the chart height apart, starting five tenths above
				// CenterY; the centre line itself gets only a tick mark.
				if (y != CenterY)
                {
					e.Graphics.DrawLine(Pens.LightGray, new Point(chart.Left, y), new Point(chart.Right, y));
                }
				e.Graphics.DrawLine(Pens.Black, new Point(chart.Left - 2, y), new Point(chart.Left + 2, y));
			}
			//quantile
			PointF[] quantil = new PointF[Curve.periods * 2];

			// The upper edge fills the array from the front and the mirrored lower edge fills it
			// from the back, so the points run once around the band for FillPolygon; with 4
			// periods, period 0 lands at indexes 0 and 7.
			int rigth = quantil.Length - 1;
			for (int i = 0; i < Curve.periods; i++)
			{
				GPoint d = new GPoint(i * periodwidth, (float)Quantil(i));
				quantil[i] = GCoordinatesToControlLocation(d);
				d.Y = -d.Y;
				quantil[rigth - i] = GCoordinatesToControlLocation(d);
			}

			e.Graphics.DrawLines(Pens.Green, quantil);
			using (SolidBrush bandBrush = new SolidBrush(Color.FromArgb(50, Color.Green)))
			{
				e.Graphics.FillPolygon(bandBrush, quantil);
			}

			DrawMarkers(e);
		}		

		#region Interaction
		/// <summary>
		/// Position of growth marker
		/// </summary>
		protected internal GPoint GrowthToLocation(int nMarker)
		{
			// Drawn on the band's upper edge, so the marker height is the quantile at that period.
			return new GPoint(GrowthDisplayPeriod * periodwidth, (float)Quantil(GrowthDisplayPeriod));
		}
		/// <summary>
		/// Position of the Sigma marker
		/// </summary>
		protected internal GPoint SigmaToLocation(int nMarker)
		{
			// The cast truncates Sigma, so the marker sits on a whole unit.
			return new GPoint(0, (int)m_quantile.Sigma);
		}
		/// <summary>
		/// change of the growth 
		/// </summary>
		private void LocationToGrowth(int index, GPoint pt)
		{
			float newSigmaGrowth = pt.Y;
			// The drag is ignored unless the marker stays above Sigma; a ratio of exactly 1 would
			// give growth 0 in G.
			if (newSigmaGrowth > m_quantile.Sigma)
			{
				m_quantile.SigmaGrowth = (float)G(newSigmaGrowth, m_quantile.Sigma);
				InvalidatePoints();
			}
		}

		/// <summary>
		/// change of the sigma 
		/// </summary>
		private void LocationToSigma(int index, GPoint pt)
		{
			float s = pt.Y;
			// Zero or negative Sigma is rejected and the old value kept.
			if (s > 0)
			{
				m_quantile.Sigma = s;
				InvalidatePoints();
			}

		}

		protected override void EndMove()
		{
			// Both names are raised whichever marker moved.
			if (PropertyChanged != null)
			{
				PropertyChanged(this, new PropertyChangedEventArgs("Sigma"));
				PropertyChanged(this, new PropertyChangedEventArgs("Growth"));
			}
		}

		#endregion

		protected Double Quantil(int t)
		{
			return m_quantile.Quantil(t);
		}

		/// <summary>
		/// Maps the ratio x of the marker height to Sigma onto a growth rate: x = 1 gives u = 4 and
		/// growth 0, and x = 2 gives u ≈ 8.90 and growth ≈ 1.0; Math.Max turns a negative radicand
		/// into 0.
		/// </summary>
		protected static double G(float q3, float sigma)
		{
			double x = q3 / sigma;
			double x2 = x * x;
			double x4 = x2 * x2;

			double u = Math.Pow(-80 + 108 * x2 + 12 * Math.Sqrt(48 - 120 * x2 + 81 * x4), 1.0 / 3.0);

			return Math.Sqrt(Math.Max(0, u * (u * u - 8 - 2 * u) / 6)) / u;
		}
	}
}
