/*
 * Identifies one anchor of a graph object by pairing the object with an anchor index, and draws it
 * as two red circles of fixed screen size. VisibleAnchorPoint shows such a point by adding it to
 * the control layer's draw-on-top list and invalidating its screen area, and hides it the same way
 * in reverse.
 */
using System.Xml.Serialization;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Evdavik.Boxes;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;
	public class AnchorPoint : IDrawable
	{
		public static float AnchorDiameter = 21;
		public GraphObject grph;
		public int anchor;

        public AnchorPoint(GraphObject grph, int anchor)
        {
            this.grph = grph;
            this.anchor = anchor;
        }
		public AnchorPoint(HitTestResult htr)
		{
			grph = htr.Result;
			anchor = htr.Param;
		}

		public PointF Spot
		{
			get
			{
				return grph.AnchorSpot(anchor);
			}
		}

		/// <summary>
		/// Returns a square of side width centred on the anchor spot, in document units.
		/// </summary>
		public RectangleF Rectangle(float width)
		{
			PointF center = Spot;
			return new RectangleF(center.X-width/2, center.Y-width/2, width, width);
		}

		public void Draw(DrawInfo di)
		{
			// Drawing happens under an identity transform so the circles keep AnchorDiameter
			// pixels at any zoom. Sizes are divided by the scale in Elements[0] and then mapped
			// back: at scale 2, 10.5 document units become 21 pixels.
			Matrix current = di.m_graphics.Transform;
			Matrix transformation = current.Clone();
			current.Dispose();
			Matrix nonTransformation = di.m_graphics.Transform;
			nonTransformation.Reset();
			di.m_graphics.Transform = nonTransformation;
            using (Pen pen = new Pen(Color.Red, 2))
                di.m_graphics.DrawEllipse(pen, NodeObj.TransformRectangle(transformation, Rectangle(AnchorDiameter/2 / transformation.Elements[0])));
            di.m_graphics.DrawEllipse(Pens.Red, NodeObj.TransformRectangle(transformation, Rectangle(AnchorDiameter / transformation.Elements[0])));
			// The original transform is restored before the copies are disposed.
			di.m_graphics.Transform = transformation;
			transformation.Dispose();
			nonTransformation.Dispose();
		}
		/// <summary>
		/// Hashes the same values that Equals compares, so equal anchor points hash alike.
		/// </summary>
		public override int GetHashCode()
		{
			return (grph == null ? 0 : grph.GetHashCode()) ^ anchor;
		}
		public override bool Equals(object obj)
		{
			return obj is AnchorPoint && (obj as AnchorPoint).grph == grph && (obj as AnchorPoint).anchor == anchor;
		}
	}
	public class VisibleAnchorPoint
	{
		protected AnchorPoint m_point;
		protected GraphControl m_control;

		public VisibleAnchorPoint(AnchorPoint point, GraphControl control)
		{
			m_point = point;
			m_control = control;
		}
		
		public void Show()
		{
			// The point is added before invalidating so the repaint includes it, while Hide
			// removes it only after invalidating.
			m_control.Layer.m_drawontop.Add(m_point);
			Rectangle r = Rectangle.Ceiling(m_control.DocToControl(m_point.Rectangle(AnchorPoint.AnchorDiameter/m_control.Transform.Elements[0])));
			r.Inflate(1, 1);
            m_control.Invalidate(r);
		}
		public void Hide()
		{
			Rectangle r = Rectangle.Ceiling(m_control.DocToControl(m_point.Rectangle(AnchorPoint.AnchorDiameter/m_control.Transform.Elements[0])));
			r.Inflate(1, 1);
            m_control.Invalidate(r);
			m_control.Layer.m_drawontop.Remove(m_point);
		}
		public AnchorPoint Point { get { return m_point; } }
	}
}
