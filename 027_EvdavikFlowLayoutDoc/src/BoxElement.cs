/*
 * Wraps one element in a frame drawn on the sides chosen by BoxSide flags, with optional double
 * lines and dash styles. The constructor reserves frame space per side from the flags. Layout lays
 * out the inner element and lets the base class size the box from that space. Draw paints the
 * background, the inner element, then the lines around the full element rectangle.
 */
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
	/// <summary>
	/// A Element that is surrounded by Borders
	/// </summary>
	public class BoxElement : FrameElement
	{
		public BoxElement(IFlowElement inside, BoxSide sides)
			: base(inside)
		{
			m_sides = sides;
			// Each framed side takes 1 unit, or 3 with a double line so the inner line drawn 2
			// units in has room; unframed sides take 0.
			m_framespace = new Padding()
			{
				left = PadWidth(BoxSide.left),
				top = PadWidth(BoxSide.top),
				right = PadWidth(BoxSide.right),
				bottom = PadWidth(BoxSide.bottom)
			};

		}
		protected float PadWidth(BoxSide flag)
		{
			if (m_sides.HasFlag(flag))
			{
				if (m_sides.HasFlag(BoxSide.doubleline))
				{
					return 3f;
				}
				return 1f;
			}
			return 0f;
		}
		/// <summary>
		/// Where the neighboring side has no frame, the inner line of a double frame is extended by
		/// 2 so it reaches the end of the outer line instead of stopping at the inset corner.
		/// </summary>
		protected float Inset(BoxSide neighbor)
		{
			if (!m_sides.HasFlag(neighbor))
				return 2f;
			return 0f;
		}
		override public void Layout(FlowLayout l)
		{
			m_inside.Layout(l);
			// SetSize comes after the inner layout because the box size is derived from the inner
			// size plus the reserved frame space.
			SetSize();
		}




		private BoxSide m_sides;

		override public void Draw(Graphics g)
		{
			DrawBackground(g);
			m_inside.Draw(g);
			RectangleF r = new RectangleF(Location, Size);
			// The stock black pen is cloned because its caps and dash style are changed below; the
			// clone is disposed at the end.
			Pen penblack = (Pen)Pens.Black.Clone();
			penblack.StartCap = System.Drawing.Drawing2D.LineCap.Round;//Line style round
			penblack.EndCap = System.Drawing.Drawing2D.LineCap.Round;//Line style round
			penblack.DashCap = System.Drawing.Drawing2D.DashCap.Round;//Line style round
			if (m_sides.HasFlag(BoxSide.Dash))
			{
				penblack.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
			}
			if (m_sides.HasFlag(BoxSide.DashDot))
			{
				penblack.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot;
			}
			if (m_sides.HasFlag(BoxSide.DashDotDot))
			{
				penblack.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot;
			}
			if (m_sides.HasFlag(BoxSide.Dot) && !m_sides.HasFlag(BoxSide.DashDot))
			{
				// The dash checks run in order and the last matching flag wins, so Dot overrides
				// the other dash flags, except when its bit is part of DashDot.
				penblack.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
			}
			// True only when every side bit in all is set, and then the frame is drawn as one
			// rectangle.
			if (m_sides.HasFlag(BoxSide.all))
			{
				g.DrawRectangle(penblack, r.Left, r.Top, r.Width, r.Height);
				if (m_sides.HasFlag(BoxSide.doubleline))
				{
					r.Inflate(-2, -2);
					g.DrawRectangle(penblack, r.Left, r.Top, r.Width, r.Height);
				}
			}
			else
			{

				if (m_sides.HasFlag(BoxSide.left))
					g.DrawLine(penblack, r.Left, r.Top, r.Left, r.Bottom);
				if (m_sides.HasFlag(BoxSide.top))
					g.DrawLine(penblack, r.Left, r.Top, r.Right, r.Top);
				if (m_sides.HasFlag(BoxSide.right))
					g.DrawLine(penblack, r.Right, r.Top, r.Right, r.Bottom);
				if (m_sides.HasFlag(BoxSide.bottom))
					g.DrawLine(penblack, r.Left, r.Bottom, r.Right, r.Bottom);
				//now draw double lines
				if (m_sides.HasFlag(BoxSide.doubleline))
				{
					// Shrinks the rectangle by 2 on each side to place the inner lines of the
					// double frame.
					r.Inflate(-2, -2);
					if (m_sides.HasFlag(BoxSide.left))
						g.DrawLine(penblack, r.Left, r.Top - Inset(BoxSide.top), r.Left, r.Bottom + Inset(BoxSide.bottom));
					if (m_sides.HasFlag(BoxSide.top))
						g.DrawLine(penblack, r.Left - Inset(BoxSide.left), r.Top, r.Right + Inset(BoxSide.right), r.Top);
					if (m_sides.HasFlag(BoxSide.right))
						g.DrawLine(penblack, r.Right, r.Top - Inset(BoxSide.top), r.Right, r.Bottom + Inset(BoxSide.bottom));
					if (m_sides.HasFlag(BoxSide.bottom))
						g.DrawLine(penblack, r.Left - Inset(BoxSide.left), r.Bottom, r.Right + Inset(BoxSide.right), r.Bottom);
				}

			}
			penblack.Dispose();
		}
	}



}
