using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.StyleEditor
{
	/// <summary>Puts the arrow of a CustomLineCaps value on the start or end of a pen.</summary>
	public static class Cap
	{
		/// <summary>
		/// Solid leaves a plain (flat) end; the arrows are sized in pen widths, so they grow with the line.
		/// The arrows keep at least 4 screen pixels at small zoom (zoom = document to screen scale).
		/// </summary>
		public static void Adapt(Pen pen, CustomLineCaps cap, bool start, float zoom)
		{
			float size;
			bool filled;
			switch (cap)
			{
				case CustomLineCaps.SmallArrow: size = 3; filled = false; break;
				case CustomLineCaps.BigArrow: size = 5; filled = false; break;
				case CustomLineCaps.SmallArrowFilled: size = 3; filled = true; break;
				case CustomLineCaps.BigArrowFilled: size = 5; filled = true; break;
				default:
					if (start) pen.StartCap = LineCap.Flat; else pen.EndCap = LineCap.Flat;
					return;
			}
			float screenwidth = pen.Width * (zoom <= 0 ? 1 : zoom);
			if (screenwidth * size < 4) size = 4 / System.Math.Max(screenwidth, 0.01f);
			var arrow = new AdjustableArrowCap(size, size, filled);
			if (start) pen.CustomStartCap = arrow; else pen.CustomEndCap = arrow;
		}
	}
}
