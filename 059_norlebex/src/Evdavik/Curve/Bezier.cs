/*
 * Samples a cubic Bézier curve, defined by the first four array entries, into a polyline by
 * evaluating its cubic polynomial in t with Horner's scheme; the one-argument overload uses 100
 * steps.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Evdavik.Curve
{
	/// <summary>
	/// http://de.wikipedia.org/wiki/B%C3%A9zierkurve
	/// </summary>
	public class Bezier
	{

		public static PointF[] ToPolygon(PointF[] points)
		{
			return ToPolygon(points, 100);
		}

		public static PointF[] ToPolygon(PointF[] points, int steps)
		{
			PointF P0 = points[0];
			SizeF X0 = new SizeF(points[0]);
			SizeF X1 = new SizeF(points[1]).Mul(3);
			SizeF X2 = new SizeF(points[2]).Mul(3);
			SizeF X3 = new SizeF(points[3]);

			SizeF s1 = X1 - X0.Mul(3);
			SizeF s2 = X2 - X1 - s1;
			SizeF s3 = X3 - X2 + X1 - X0;
			List<PointF> pl = new List<PointF>(steps);
			pl.Add(P0);
			float t = 1F / steps;

			for (float i = 0; i <= 1; i += t)
			{
				pl.Add(new PointF(P0.X + ((s3.Width * i + s2.Width) * i + s1.Width) * i, P0.Y + ((s3.Height * i + s2.Height) * i + s1.Height) * i));
			}
			// Adding t repeatedly accumulates float error, so the last sample may fall just short
			// of 1 or the loop may skip i = 1. Appending points[3] makes the polygon always end
			// exactly at the curve's endpoint.
			pl.Add(points[3]);
			return pl.ToArray();
		}
	}
}
