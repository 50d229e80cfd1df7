/*
 * Provides a chart control for editing one cubic Bézier curve through four draggable markers. Each
 * marker reads its geometry position from the point array through PropertyToLocation and writes
 * drags back through a LocationToProperty delegate. The two end markers move only vertically. The
 * two inner markers also move horizontally, but only between their neighbours. Painting draws a
 * horizontal grid, a sampled polyline of the curve, the GDI+ Bézier and the control polygon, and
 * then the markers. Finishing a drag raises PointChanged.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Curve
{
	public class BezierControl : ChartControl
	{

		private PointF[] m_points;
		public delegate void PointChangedHandler(object sender, int index);
		public event PointChangedHandler PointChanged;

		/// <summary>
		/// Die Handelszeitpunkt Raster Y-Koordinaten
		/// 0,1 [-100.00 ... 100.00]
		/// </summary>
		private PointF[] points
		{
			get { return m_points; }
		}


		public BezierControl() : base()
		{
			InitializeComponent();
			// Holds exactly four points, with X counted in periods and Y in chart units. The
			// marker delegates index this array by marker position, so it must stay at length
			// four.
			m_points = new PointF[] { new PointF(0, 0), new PointF(10, 0), new PointF(20, 0), new PointF(30, 0) };
			SetMarkers(
				new ChartMarker[]{
				new ChartMarker() {
					Color = Color.Blue,
					PropertyToLocation = PropertyToLocation,
					LocationToProperty = LocationToProperty03
				},
				new ChartMarker() {
					Color = Color.Blue,
					PropertyToLocation = PropertyToLocation,
					LocationToProperty = LocationToProperty12
				},
				new ChartMarker() {
					Color = Color.Blue,
					PropertyToLocation = PropertyToLocation,
					LocationToProperty = LocationToProperty12
				},
				new ChartMarker(){
					Color = Color.Blue,
					PropertyToLocation = PropertyToLocation,
					LocationToProperty = LocationToProperty03
				}
			});
		}

		/// <summary>
		/// wir brauchen eine unabhängige Punktdefinition, z.B. für Serialisierungen
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public PointF[] Points
		{
			// Returns the live array rather than a copy, so changes a caller makes to its elements
			// alter the control's curve directly. It is hidden from the designer so the designer
			// never serializes it.
			get { return points; }
		}

		/// <summary>
		/// umrechnen Property in Geometrie
		/// </summary>
		protected internal GPoint PropertyToLocation(int nIndex)
		{
			// Only X is scaled by periodwidth, turning a period count into geometry units; Y
			// passes through unchanged.
			return new GPoint(points[nIndex].X * periodwidth, points[nIndex].Y);
		}

		private void MoveVertical(int index, GPoint pt)
		{
			// A Y outside [-100, 100] leaves the point unchanged, but the points are still
			// invalidated.
			if (pt.Y <= 100 && pt.Y >= -100)
			{
				points[index].Y = pt.Y;
			}
			InvalidatePoints();
		}

		private void LocationToProperty03(int index, GPoint pt)
		{
			MoveVertical(index, pt);
			Update();
		}

		private void LocationToProperty12(int index, GPoint pt)
		{
			MoveVertical(index, pt);
			float val = pt.X / (float)periodwidth;
			// Valid only for indices 1 and 2, since it reads both neighbours. The new X is
			// accepted only if it lies strictly between the neighbouring X values, which keeps the
			// four X values in ascending order. For example, with X values 0, 10, 20, 30, dragging
			// point 1 to 25 is ignored. After the first branch accepts a value, val equals
			// points[index].X, so the second test fails.
			if(points[index].X < val && val < points[index+1].X)
			{
				points[index].X = val;
			}
			if(val < points[index].X && val > points[index-1].X)
			{
				points[index].X = val;
			}
			Update();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// Linien x = const und y = const
			for (int nY = CenterY - chart.Height / 10 * 5; nY <= chart.Bottom; nY++)
			{
				// The centre line is skipped here, but every row still gets a 5-pixel tick at the
				// left edge of the chart.
				if (nY != CenterY)
					e.Graphics.DrawLine(Pens.LightGray, new Point(chart.Left, nY), new Point(chart.Right, nY));
				e.Graphics.DrawLine(Pens.Black, new Point(chart.Left - 2, nY), new Point(chart.Left + 2, nY));
				// Together with nY++, this steps by chart.Height / 10. For example, a height of
				// 200 gives rows at CenterY - 100, CenterY - 80, and so on, down to chart.Bottom.
				nY += chart.Height / 10 - 1;
			}


			PointF[] pts = new PointF[4];
			pts[0] = GCoordinatesToControlLocation(m_markers[0].Location);
			pts[1] = GCoordinatesToControlLocation(m_markers[1].Location);
			pts[2] = GCoordinatesToControlLocation(m_markers[2].Location);
			pts[3] = GCoordinatesToControlLocation(m_markers[3].Location);
			// Beachte, dass y-Achse von oben nach unten verläuft.
			PointF P0;
			SizeF X0, X1, X2, X3, s1, s2, s3;

			P0 = new PointF(pts[0].X, pts[0].Y);
			X0 = new SizeF(pts[0]);
			X1 = new SizeF(pts[1]).Mul(3);
			X2 = new SizeF(pts[2]).Mul(3);
			X3 = new SizeF(pts[3]);

			// This repeats the curve evaluation from Bezier.ToPolygon on screen coordinates, but
			// with a fixed step of 0.1, so it gives about eleven samples.
			s1 = X1 - X0.Mul(3);
			s2 = X2 - X1 - s1;
			s3 = X3 - X2 + X1 - X0;
			List<PointF> pl = new List<PointF>(100);

			pl.Add(P0);

			for (float i = 0; i <= 1; i += 0.1F)
			{
				//Gl. (3)

				pl.Add(new PointF(P0.X + ((s3.Width * i + s2.Width) * i + s1.Width) * i, P0.Y + ((s3.Height * i + s2.Height) * i + s1.Height) * i));
			}
			pl.Add(new PointF(pts[3].X, pts[3].Y));
			using (Pen greenPen = new Pen(Brushes.Green, 3))
			{
				e.Graphics.DrawLines(greenPen, pl.ToArray());
			}
			// The green sampled polyline and the red GDI+ Bézier share the same four points, so
			// any gap between them shows sampling error. The black lines are the control polygon.
			e.Graphics.DrawBeziers(Pens.Red, pts);
			e.Graphics.DrawLines(Pens.Black, pts);
			DrawMarkers(e);
		}

		protected override void EndMove()
		{
			if (this.PointChanged != null)
			{
				// The index passed is always 0, whichever marker was moved.
				PointChanged(this, 0);
			}
		}

		#region Vom Komponenten-Designer generierter Code

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// BezierControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "BezierControl";
			this.Size = new System.Drawing.Size(249, 247);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
