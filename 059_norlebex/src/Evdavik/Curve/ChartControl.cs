/*
 * Draws a chart area inset from the control's edges, with a vertical axis, a horizontal center
 * line and period ticks, and lets the user drag markers on it. Marker locations are cached:
 * InvalidatePoints clears m_pointsValid, and the next OnPaint recomputes them through
 * PointsUpdate. Chart coordinates run right from the chart's left edge and up from CenterY, and
 * the conversion helpers map between them and control pixels. A press on a marker starts a drag
 * and captures the mouse, moves feed it shifted positions, and release stops it and calls EndMove.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Curve
{
	public class ChartControl : UserControl
	{

		protected internal Rectangle chart { get; private set; }
		protected internal int CenterY { get; private set; }
		protected internal float periodwidth { get; private set; }

		private IContainer components;
		private ToolTip toolTip1;

		protected ChartMarker[] m_markers;
		protected ChartMarker m_moving;

		protected bool m_pointsValid;

		protected SizeF moveOffset;

		public ChartControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Each marker gets its array position as Index, the same position PointsUpdate later
		/// passes to PropertyToLocation.
		/// </summary>
		protected void SetMarkers(params ChartMarker[] markers)
		{
			for (int i = 0; i < markers.Length; i++)
			{
				markers[i].Index = i;
			}
			m_markers = markers;
		}

		protected override void OnLocationChanged(EventArgs e)
		{
			base.OnLocationChanged(e);
			UpdateChartRect();
		}

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			UpdateChartRect();
		}

		private void UpdateChartRect()
		{
			var rect = this.ClientRectangle;
			// Shrinks the client area by 10 pixels per side: a 320x220 client gives a 300x200
			// chart at (10,10), CenterY 110 and periodwidth 10.
			rect.Inflate(-10, -10);
			CenterY = rect.Top + rect.Height / 2;
			this.periodwidth = rect.Width / 30f;
			this.chart = rect;
		}

		/// <summary>
		/// Only marks the cached locations stale and asks for a repaint; the recomputation happens
		/// lazily at the start of OnPaint.
		/// </summary>
		protected void InvalidatePoints()
		{
			m_pointsValid = false;
			this.Invalidate();
		}

		protected void PointsUpdate()
		{
			if (m_markers != null)
			{
				for (int i = 0; i < m_markers.Length; i++)
				{
					m_markers[i].Location = m_markers[i].PropertyToLocation(i);
				}
			}
			m_pointsValid = true;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (!m_pointsValid)
				PointsUpdate();

			base.OnPaint(e);

			e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

			e.Graphics.DrawLine(Pens.Black, chart.Left, chart.Top, chart.Left, chart.Bottom);
			e.Graphics.DrawLine(Pens.Black, chart.Left, CenterY, chart.Right, CenterY);

			for (int i = 1; i <= Curve.periods; i++)
			{
				// All operands are int, so x is truncated; with a 300-pixel chart, i = 10 gives
				// Left + 100. Every tenth period gets a long tick, other even periods a short one,
				// odd periods none.
				float x = chart.Left + i * chart.Width / Curve.periods;
				if (i % 10 == 0)
					e.Graphics.DrawLine(Pens.Black, x, CenterY - 5, x, CenterY + 5);
				else if (i % 2 == 0)
					e.Graphics.DrawLine(Pens.Black, x, CenterY - 2, x, CenterY + 2);
			}
		}

		protected virtual void DrawMarkers(PaintEventArgs e)
		{
			if (m_markers != null)
			{
				for (int i = 0; i < m_markers.Length; i++)
				{
					using (SolidBrush brush = new SolidBrush(m_markers[i].Color))
					{
						GRect rec = m_markers[i].DrawRectangle;

						// Chart y grows upward, so the rectangle's Y is subtracted from CenterY.
						e.Graphics.FillRectangle(brush, rec.X + chart.Left, CenterY - rec.Y, rec.WidthAndHeight, rec.WidthAndHeight);
					}
				}
			}
		}

		protected PointF GCoordinatesToControlLocation(GPoint location)
		{
			return new PointF(location.X + chart.Left, CenterY - location.Y);
		}

		/// <summary>
		/// Inverse of GCoordinatesToControlLocation.
		/// </summary>
		protected GPoint ControlLocationToCoordinates(Point location)
		{
			return new GPoint(location.X - chart.Left, CenterY - location.Y);
		}

		protected GPoint MoveLocationToCoordinates(Point location)
		{
			// Also removes moveOffset, recorded at mouse-down from the press point and the grabbed
			// marker's location.
			return new GPoint(location.X - chart.Left - moveOffset.Width, CenterY - location.Y - moveOffset.Height);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// Ends any drag still running from an earlier press before looking for a new hit.
			if (this.Capture || m_moving != null)
			{
				m_moving = null;
				this.Capture = false;
			}
			if (m_markers != null)
			{
				GPoint location = ControlLocationToCoordinates(e.Location);
				for (int i = 0; i < m_markers.Length; i++)
				{
					// The loop does not stop at the first hit, so where markers overlap, the last
					// one in the array becomes the moving marker.
					if (m_markers[i].MouseHit(location))
					{
						moveOffset = SZExt.Sub(location, m_markers[i].Location);
						m_moving = m_markers[i];
						m_moving.Start(location);
						this.Capture = true;
					}
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			// While a drag runs, only the moving marker receives positions and no tooltip is
			// shown.
			m_moving?.Move(MoveLocationToCoordinates(e.Location));
			if (m_moving == null && m_markers != null)
			{
				GPoint location = ControlLocationToCoordinates(e.Location);
				for (int i = 0; i < m_markers.Length; i++)
				{
					if (m_markers[i].MouseHit(location))
					{
						toolTip1.Show(m_markers[i].ToolTipText, this, e.Location, 1000);
					}
				}
			}
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			if (m_moving != null)
			{
				m_moving.Stop(MoveLocationToCoordinates(e.Location));
				m_moving = null;
				EndMove();
			}
			// Released even when no drag was running.
			this.Capture = false;
		}

		/// <summary>
		/// Runs after the moving marker has been stopped and cleared; the base does nothing.
		/// </summary>
		protected virtual void EndMove()
		{ }

		#region Component Designer generated code

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// ChartControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "ChartControl";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
