/*
 * Keeps one Curve and three editor charts in step in both directions, while a binding source feeds
 * three text boxes and an aggregate chart shows the whole curve. The Curve setter moves the
 * PropertyChanged subscription to the new curve and pushes its values into the children. After
 * that, the curve's notifications update single child properties, and the children's events write
 * back into the curve. Bezier Y values and Sigma are rescaled each time they cross between the
 * curve and a chart, and the m_writing flag keeps Bezier point writes from echoing back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
// using Evdavik.Symbols;
// using Evdavik.Binding;
// using Evdavik.Binding.Basics;

namespace Evdavik.Curve
{
	/// <summary>
	/// This control is the main control of this package. It is a composite of other sub controls.
	/// </summary>
	public partial class CurveInputControl : UserControl
	{
		private Curve m_Curve;
		/// <summary>
		/// True only while bezierControl1_PointChanged copies points into the curve, so the "Point"
		/// notifications caused by those writes are not copied back into the control being read.
		/// </summary>
		private bool m_writing;

		/// <summary>
		///  This curve is subject of the presentation. 
		/// </summary>		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Curve Curve
		{
			get
			{
				return m_Curve;
			}
			set
			{
				// Reassigning the same curve does nothing, so the handler is never attached twice
				// to one curve.
				if (m_Curve != value)
				{
					if (m_Curve != null)
					{
						m_Curve.PropertyChanged -= m_Curve_PropertyChanged;
					}

					m_Curve = value;

					if (m_Curve != null)
					{
						m_Curve.PropertyChanged += m_Curve_PropertyChanged;
						ShowCurve();
					}

					// A null curve skips ShowCurve, but the binding source and the aggregate chart
					// still receive the null value.
					bindingSource1.DataSource = value;
					aggregateControl1.Curve = value;
				}
			}
		}
		private void m_Curve_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Each branch compares before assigning, so an unchanged value does not reset or
			// repaint the child.
			if (e.PropertyName == "Phase" && m_Curve.Phase != sinusControl1.Phase)
			{
				sinusControl1.Phase = m_Curve.Phase;
			}
			if (e.PropertyName == "Cycle" && m_Curve.Cycle != sinusControl1.Cycle)
			{
				sinusControl1.Cycle = m_Curve.Cycle;
			}
			if (e.PropertyName == "SigmaGrowth" && m_Curve.SigmaGrowth != epsilonControl1.Growth)
			{
				epsilonControl1.Growth = m_Curve.SigmaGrowth;
			}
			if (e.PropertyName == "Sigma")
			{
				// The curve keeps Sigma relative to the pixel height between the chart top and its
				// centre line; with that height 100, a curve Sigma of 0.1 becomes 10 in the
				// control.
				if (m_Curve.Sigma != epsilonControl1.Sigma / (epsilonControl1.CenterY - epsilonControl1.chart.Top))
				{
					epsilonControl1.Sigma = m_Curve.Sigma * (epsilonControl1.CenterY - epsilonControl1.chart.Top);
				}
			}
			if (e.PropertyName == "Point" && !m_writing)
			{
				for (int i = 0; i < 4; i++)
				{
					PointF pt = m_Curve.Point[i];
					// Curve Y values are multiplied by 100 and rounded for the integer control
					// points, so (7, 0.1) shows as (7, 10); the reverse handler divides by 100.
					bezierControl1.Points[i] = new Point((int)Math.Round(pt.X), (int)Math.Round(pt.Y * 100));
				}
				bezierControl1.Invalidate();
			}

		}

		private void bezierControl1_PointChanged(object sender, int index)
		{
			m_writing = true;			
			// All four points are copied back, whichever index was moved.
			for (int i = 0; i < 4; i++)
			{
				PointF pt = bezierControl1.Points[i];
				m_Curve.Point[i] = new PointF(pt.X, pt.Y / 100);
			}
			m_writing = false;
		}

		private void sinusControl1_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "Phase")
			{
				m_Curve.Phase = sinusControl1.Phase;
			}
			if (e.PropertyName == "Cycle")
			{
				m_Curve.Cycle = sinusControl1.Cycle;
			}
		}

		private void epsilonControl1_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "Sigma")
			{
				m_Curve.Sigma = epsilonControl1.Sigma / (epsilonControl1.CenterY - epsilonControl1.chart.Top);
			}
			if (e.PropertyName == "Growth")
			{
				m_Curve.SigmaGrowth = epsilonControl1.Growth;
			}
		}
		/// <summary>
		///  Initialize the control. 
		/// </summary>		

		public CurveInputControl()
		{
			InitializeComponent();
			this.Curve = new Curve();
			m_Curve.Amplitude = 30f;
			m_Curve.Cycle = 4f;
			m_Curve.Phase = 0f;
			m_Curve.EpsilonMax = 100f;
			m_Curve.Sigma = 0.1f;
			m_Curve.SigmaGrowth = 0f;

			m_Curve.BezierMax = 100f;
			m_Curve.EpsilonMax = 30f;
			m_Curve.Point.Assign(new PointF[] { new PointF(0, 0), new PointF(7, 0.1f), new PointF(15, 0.2f), new PointF(30, 0.3f) });

			//binding objects
			bindingSource1.DataSource = m_Curve;

			// Copies the values set above into the children, including Amplitude, which
			// m_Curve_PropertyChanged never forwards.
			ShowCurve();

			//aggregate presentation
			aggregateControl1.Curve = m_Curve;

			// The children raise these events only from EndMove, that is when a drag finishes.
			epsilonControl1.PropertyChanged += epsilonControl1_PropertyChanged;
			sinusControl1.PropertyChanged += sinusControl1_PropertyChanged;
			bezierControl1.PointChanged += bezierControl1_PointChanged;			
		}

		/// <summary>
		///  Puts the curve's values into the child controls.
		/// </summary>
		private void ShowCurve()
		{
			//bezier control position
			for (int i = 0; i < 4; i++)
			{
				PointF pt = m_Curve.Point[i];
				bezierControl1.Points[i] = new Point((int)Math.Round(pt.X), (int)Math.Round(pt.Y * 100));
			}
			bezierControl1.Invalidate();
			//sinus control position
			sinusControl1.Amplitude = m_Curve.Amplitude;
			sinusControl1.Cycle = m_Curve.Cycle;
			sinusControl1.Phase = m_Curve.Phase;
			//epsilon control position
			epsilonControl1.Sigma = m_Curve.Sigma * (epsilonControl1.CenterY - epsilonControl1.chart.Top);
			epsilonControl1.Growth = m_Curve.SigmaGrowth;
		}
	}
}
