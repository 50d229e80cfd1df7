/*
 * Builds a rectangle outline as a GDI+ path in which each corner can be rounded and each side
 * included or left out by flags. Path goes clockwise from the top-left corner. It adds an arc for
 * each corner whose Round flag is set and a line for each side whose Edge flag is set. Each line
 * is shortened by the radius at a rounded end so that it meets the arc there.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik
{
	public class RoundRectangle
	{
		public RoundRectangle()
		{
			Rounds = Round.All;
			Edges = Edge.All;

			Radius = 5f;
		}

		public Edge Edges { get; set; }
		public Round Rounds { get; set; }
		public float Radius { get; set; }

		[Flags]
		public enum Edge { Left = 1, Top = 2, Right = 4, Bottom = 8, None = 0, All = Left | Top | Right | Bottom }
		[Flags]
		public enum Round { LeftTop = 1, RightTop = 2, LeftBottom = 4, RightBottom = 8, None = 0, All = LeftTop | RightTop | LeftBottom | RightBottom }

		public GraphicsPath Path(RectangleF Rect)
		{

			// The radius is capped so that a corner's diameter stays under Width/1.1 and
			// Height/1.1, which keeps opposite arcs apart. For example, a 10×40 rectangle with
			// Radius 5 uses min(4.55, 5, 18.2) = 4.55.
			float Radius = Math.Min(Rect.Width / 2.2f, Math.Min(this.Radius, Rect.Height / 2.2f));

			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			if (Rounds.HasFlag(Round.LeftTop))
				gp.AddArc(Rect.Left, Rect.Top, Radius * 2, Radius * 2, 180, 90);

			if (Edges.HasFlag(Edge.Top))
				gp.AddLine(Rect.Left + (Rounds.HasFlag(Round.LeftTop) ? Radius : 0), Rect.Top, Rect.Right - (Rounds.HasFlag(Round.RightTop) ? Radius : 0), Rect.Top);

			if (Rounds.HasFlag(Round.RightTop))
				gp.AddArc(Rect.Right - 1 * 2 * Radius, Rect.Top, Radius * 2, Radius * 2, 270, 90);

			if (Edges.HasFlag(Edge.Right))
				gp.AddLine(Rect.Right, Rect.Top + (Rounds.HasFlag(Round.RightTop) ? Radius : 0), Rect.Right, Rect.Bottom - (Rounds.HasFlag(Round.RightBottom) ? Radius : 0));

			if (Rounds.HasFlag(Round.RightBottom))
				gp.AddArc(Rect.Right - 1 * 2 * Radius, Rect.Bottom - 1 * 2 * Radius, Radius * 2, Radius * 2, 0, 90);

			if (Edges.HasFlag(Edge.Bottom))
				gp.AddLine(Rect.Right - (Rounds.HasFlag(Round.RightBottom) ? Radius : 0), Rect.Bottom, Rect.Left + (Rounds.HasFlag(Round.LeftBottom) ? Radius : 0), Rect.Bottom);

			if (Rounds.HasFlag(Round.LeftBottom))
				gp.AddArc(Rect.Left, Rect.Bottom - 1 * 2 * Radius, Radius * 2, Radius * 2, 90, 90);

			if (Edges.HasFlag(Edge.Left))
				gp.AddLine(Rect.Left, Rect.Bottom - (Rounds.HasFlag(Round.LeftBottom) ? Radius : 0), Rect.Left, Rect.Top + (Rounds.HasFlag(Round.LeftTop) ? Radius : 0));


			// Each call returns a new path, which the caller must dispose.
			return gp;
		}

	}

}
