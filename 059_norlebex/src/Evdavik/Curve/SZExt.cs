/*
 * Extensions for size arithmetic: scaling a SizeF by a factor, and subtracting two points into the
 * offset between them.
 */
using System.Drawing;

namespace Evdavik.Curve
{
	public static class SZExt
	{
		public static SizeF Mul(this SizeF sz, float t)
		{
			return new SizeF(t * sz.Width, t * sz.Height);
		}

		public static Size Sub(this Point org, Point pt)
		{
			return new Size(org.X - pt.X, org.Y - pt.Y);
		}

		public static SizeF Sub(this GPoint org, GPoint pt)
		{
			return new SizeF(org.X - pt.X, org.Y - pt.Y);
		}
	}
}
