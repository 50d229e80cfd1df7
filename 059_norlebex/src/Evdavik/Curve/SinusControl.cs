/*
 * Draws a sine wave between lines at plus and minus amplitude, and lets the user set phase and
 * cycle length by dragging two markers along the x axis. The markers sit on consecutive zero
 * crossings of the wave. Both the property setters and the drag callbacks update the fields, but
 * only a finished drag raises PropertyChanged, once for Cycle and once for Phase.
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
	public partial class SinusControl : ChartControl, INotifyPropertyChanged
	{
		private float phase;
		private float amplitude = 30;
		private float cycle = 50;

		public event PropertyChangedEventHandler PropertyChanged;

		public SinusControl()
		{
			InitializeComponent();

			SetMarkers(new ChartMarker[] { 
				new ChartMarker(){ Color =  Color.Blue, 
					PropertyToLocation = PhaseToLocation, 
					LocationToProperty = LocationToPhase, 
					ToolTipText = "Phasenverschiebung"},
				new CycleChartMarker(this){ Color =  Color.Green,
					PropertyToLocation = CycleToLocation, 
					LocationToProperty = LocationToCycle,
					ToolTipText = "Zykluslänge"}});
		}

		public float Phase
		{
			get
			{
				return phase;
			}
			set
			{
				phase = value;
				InvalidatePoints();
			}
		}
		public float Amplitude
		{
			get
			{
				return amplitude;
			}
			set
			{
				amplitude = value;
				InvalidatePoints();
			}
		}
		public float Cycle
		{
			get
			{
				return cycle;
			}
			set
			{
				cycle = value;
				InvalidatePoints();
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// Screen y grows downward, so CenterY plus amplitude is the lower line, and the sine
			// is multiplied by -amplitude so positive values rise.
			int plusAmplitude = (int)(amplitude + CenterY);
			int minusAmplitude = (int)(-amplitude + CenterY);
			//Linie für Amplituden
			e.Graphics.DrawLine(Pens.LightGray, new Point(chart.Left, plusAmplitude), new Point(chart.Right, plusAmplitude));
			e.Graphics.DrawLine(Pens.LightGray, new Point(chart.Left, minusAmplitude), new Point(chart.Right, minusAmplitude));
			//Marker für Amplituden
			e.Graphics.DrawLine(Pens.Black, new Point(chart.Left - 2, plusAmplitude), new Point(chart.Left + 2, plusAmplitude));
			e.Graphics.DrawLine(Pens.Black, new Point(chart.Left - 2, minusAmplitude), new Point(chart.Left + 2, minusAmplitude));
			//sinus
			PointF[] sinus = new PointF[chart.Width];
			for (int i = 0; i < chart.Width; i++)
			{
				// Zero crossings lie cycle*periodwidth pixels apart; cycle 2 with periodwidth 10
				// gives a crossing every 20 px and a full wave every 40 px, and phase/2 shifts the
				// wave by that many crossing spans.
				float x = (i / (cycle * periodwidth)) - phase / 2;
				sinus[i] = new PointF(i + chart.Left, (float)Math.Sin(x * Math.PI) * -amplitude + CenterY);
			}
			e.Graphics.DrawLines(Pens.Green, sinus);
			DrawMarkers(e);
		}

		#region interaction

		/// <summary>
		/// Marker position for cycle
		/// </summary>
		protected internal GPoint CycleToLocation(int nMarker)
		{
			// One crossing span right of the phase marker; for negative phase both markers move
			// one span further right.
			return new GPoint(
				cycle * periodwidth * ((phase / 2) + (phase < 0 ? 2 : 1)), 0);
		}

		/// <summary>
		/// Marker position for phase
		/// </summary>
		protected internal GPoint PhaseToLocation(int nMarker)
		{
			return new GPoint(
				cycle * periodwidth * ((phase / 2) + (phase < 0 ? 1 : 0)), 0);
		}

		private void LocationToCycle(int index, GPoint pt)
		{
			float val = pt.X;
			// Cycle is accepted only from 2 periods up to the chart width and is the marker X in
			// periods, so X 30 with periodwidth 10 gives cycle 3.
			if (val >= 2.0 * periodwidth && val <= chart.Width)
			{
				cycle = val / periodwidth;
				// Writes the field instead of the setter, then Update paints at once so the wave
				// follows the drag.
				m_pointsValid = false;
				this.Invalidate(false);
				this.Update();
			}
		}

		private void LocationToPhase(int index, GPoint pt)
		{
			float val = pt.X;
			if (val >= 0 && val <= chart.Width)
			{
				// Inverse of PhaseToLocation for non-negative phase: with cycle 2 and periodwidth
				// 10, X 30 gives phase 3.
				phase = val / cycle / periodwidth * 2;
				m_pointsValid = false;
				this.Invalidate(false);
				this.Update();
			}
		}
		protected override void EndMove()
		{
			if (PropertyChanged != null)
			{
				// Raised only when the drag ends, not for each mouse step.
				PropertyChanged(this, new PropertyChangedEventArgs("Cycle"));
				PropertyChanged(this, new PropertyChangedEventArgs("Phase"));
			}
		}
		#endregion
	}
}
