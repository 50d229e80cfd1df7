/*
 * Surrounds one element with brackets on the left, right or both, choosing a bracket font size
 * from the inner element's height. Layout lays out the inner element, converts its pixel height to
 * points, picks the bracket size, reserves bracket width per side and extra top and bottom space
 * when the bracket glyph is taller, then sizes the element. Draw and GetAlignment reuse the size
 * and conversion factor stored by Layout, so Layout must run before them.
 */
using System;
using System.Drawing;

namespace Evdavik.FlowLayoutDoc
{
	public class BracketElement : FrameElement
	{
		private BracketMode m_mode;
		private BracketSide m_side;

		private float m_fontSize;
		private float m_ScreenToFont;

		public BracketElement(BracketMode mode, BracketSide side, IFlowElement inside)
			: base(inside)
		{
			m_inside = inside;
			m_mode = mode;
			m_side = side;
		}

		override public void Layout(FlowLayout l)
		{
			m_inside.Layout(l);

			// Points per pixel; at 96 dpi this is 0.75.
			m_ScreenToFont = 72 / l.g.DpiY;
			float vsize_Font = m_inside.Format.fontsize;
			// Example: a 30 pixel inner height at 0.75 gives 22.5, rounded up to 23; with a 12
			// point text font, 23 lies in (12, 24], so the bracket is drawn at 23 points,
			// otherwise at the text size.
			float vsize_Item = (float)Math.Ceiling(m_inside.Size.Height * m_ScreenToFont);//element height in font units
																						  //iterate sizes
			if ((vsize_Item <= 2 * vsize_Font) && (vsize_Item > vsize_Font))
				m_fontSize = vsize_Item;
			else
				m_fontSize = vsize_Font;

			SizeF brsize = new SizeF(DrawBracket.Width(l.g, m_mode, true, m_fontSize, m_inside.Size.Height, m_ScreenToFont), m_inside.Size.Height);

			m_framespace = new Padding()
			{
				left = ((m_side & BracketSide.left) != 0) ? brsize.Width : 0,
				right = ((m_side & BracketSide.right) != 0) ? brsize.Width : 0,
				top = Math.Max(0, (brsize.Height - m_inside.Size.Height) / 2),
				bottom = Math.Max(0, (brsize.Height - m_inside.Size.Height) / 2)
			};
			// When the bracket font is at least as tall as the content, the opening glyph is
			// measured in Verdana at that size and any excess height is split equally above and
			// below the content.
			if (m_fontSize >= m_inside.Size.Height * m_ScreenToFont)
			{
				float delta;
				using (Font measureFont = new Font("Verdana", m_fontSize))
					delta = l.g.MeasureString(DrawBracket.Open(m_mode), measureFont, PointF.Empty, StringFormat.GenericTypographic).Height;
				if (delta > m_inside.Size.Height)
				{
					m_framespace.top = (delta - m_inside.Size.Height) / 2f;
					m_framespace.bottom = m_framespace.top;
				}
			}

			SetSize();
		}


		override public void GetAlignment(AlignArg arg)
		{

			LineAlignment origin = arg.Origin;
			switch (origin)
			{
				case LineAlignment.Top: arg.Y = 0; break;
				case LineAlignment.Bottom: arg.Y = Size.Height; break;
				case LineAlignment.Center: arg.Y = Size.Height / 2; break;
				case LineAlignment.Base:
					{
						// Repeats the size test of Layout: a bracket stretched to the content
						// takes its baseline from the inner element's font, otherwise the middle
						// of the element is used.
						float vsize_Font = m_inside.Format.fontsize;
						float vsize_Item = (float)Math.Ceiling(m_inside.Size.Height * m_ScreenToFont);
						//iterate bracket sizes
						if ((vsize_Item <= 2 * vsize_Font) && (vsize_Item > vsize_Font))
						{
							//def of base line is the baseline aignment of '1'
							FontMetrics m_bl = new FontMetrics(m_inside.Format.Font);
							m_bl.Update(arg.layout.g);
							arg.Y = m_bl.Baseline;
						}
						else
							arg.Y = Size.Height / 2;

					}; break;
				case LineAlignment.Auto:
				default: arg.Y = float.NaN; break;
			}


		}
		override public LineAlignment PreferedAlignment
		{
			get { return LineAlignment.Center; }
		}

		override public void Draw(Graphics g)
		{
			DrawBackground(g);
			m_inside.Draw(g);
			if ((m_side & BracketSide.left) != 0)
				DrawBracket.Draw(g, new PointF(Location.X, Location.Y), Brushes.Black, m_mode, true, m_fontSize, m_inside.Size.Height, m_ScreenToFont);
			// The right bracket starts after the left bracket space and the inner width.
			if ((m_side & BracketSide.right) != 0)
				DrawBracket.Draw(g, new PointF(Location.X + m_framespace.left + m_inside.Size.Width, Location.Y), Brushes.Black, m_mode, false, m_fontSize, m_inside.Size.Height, m_ScreenToFont);
		}



	}
}
