/*
 * A control point stores offsets in units and turns them into a drawing position by scaling and
 * rotating them around a source point.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Boxes;

namespace Evdavik.Graph
{
		public struct ControlPoint
		{
			[XmlAttribute("X")]
			public float X;
			[XmlAttribute("Y")]
			public float Y;
            private const double pi_halbe = Math.PI / 2;

            public PointF Position(PointF source, double unit, double angle)
            {
                // Example with angle 0 and unit 10: X=1 gives source+(0,10), and Y=1 gives
                // source+(10,0).
                double x = X*unit;
                double y = Y*unit;
                return new PointF(source.X + (float)(x * Math.Sin(angle) + y * Math.Sin(angle + pi_halbe))
                                 ,source.Y + (float)(x * Math.Cos(angle) + y * Math.Cos(angle + pi_halbe)));
            }
		}
}
