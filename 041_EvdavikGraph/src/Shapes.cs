/*
 * Defines node outlines for a graph editor: a cylinder built from two ellipses and a rectangle,
 * and a family of polygons whose corners and anchor spots are fractions of the node's bounding
 * rectangle. PolygonShape scales those unit corners into the node's AbsoluteRectangle to build a
 * GraphicsPath, and its subclasses only fill m_corners and m_AnchorSpots in their constructors.
 * Round builds a closed outline of Bezier curves around polygon corners. LineStyles and AreaStyles
 * read and write straight through to one shared VisualStyles object, so setting a property through
 * them changes that object.
 */
using System;
using Evdavik.StyleEditor;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Evdavik.Graph
{
	public class CylinderShape:NodeShape
	{

		public CylinderShape():base("Cylinder")
		{
			// Besides the edge midpoints and the centre, four spots lie on the ellipse inscribed
			// in the unit square at 45 degree steps, with sin giving x and cos giving y. For 225
			// degrees both are -0.7071, halved to -0.354, so the spot is about (0.146, 0.146), the
			// upper left of the ellipse.
			m_AnchorSpots=new PointF[] {
				new PointF(0.5f+(float)Math.Sin((45+180)/180.0*Math.PI)/2,0.5f+(float)Math.Cos((45+180)/180.0*Math.PI)/2),
				new PointF(0.5f,0),
				new PointF(0.5f+(float)Math.Sin((45+90)/180.0*Math.PI)/2,0.5f+(float)Math.Cos((45+90)/180.0*Math.PI)/2),
				new PointF(0,0.5f),
				new PointF(0.5f,0.5f),
				new PointF(1,0.5f),
				new PointF(0.5f+(float)Math.Sin((45+270)/180.0*Math.PI)/2,0.5f+(float)Math.Cos((45+270)/180.0*Math.PI)/2),
				new PointF(0.5f,1),
				new PointF(0.5f+(float)Math.Sin((45)/180.0*Math.PI)/2,0.5f+(float)Math.Cos((45)/180.0*Math.PI)/2)
			};
		}
		public override void Draw(VisualStyles styles,NodeObj node,DrawInfo di)
		{
			RectangleF rect=node.AbsoluteRectangle;
			Brush brush=CreateBrush(styles,di.m_alpha,rect); 
			// Element 0 of the transform matrix is its horizontal scale factor, which is passed on
			// to CreatePen.
			Pen pen=CreatePen(styles,di.m_alpha,di.m_graphics.Transform.Elements[0]);
			// Order matters: the bottom ellipse is drawn first and the body rectangle then covers
			// its upper half, leaving only the lower arc visible. The top ellipse is drawn last
			// and stays whole. For a height of 100, the bottom ellipse spans 80 to 100, the body
			// 10 to 90 and the top 0 to 20.
			di.m_graphics.FillEllipse(brush,new RectangleF(rect.Left,rect.Top+rect.Height*0.8f,rect.Width,rect.Height*0.2f));
			di.m_graphics.DrawEllipse(pen,new RectangleF(rect.Left,rect.Top+rect.Height*0.8f,rect.Width,rect.Height*0.2f));
			di.m_graphics.FillRectangle(brush,new RectangleF(rect.Left,rect.Top+rect.Height*0.1f,rect.Width,rect.Height*0.8f));
			di.m_graphics.FillEllipse(brush,new RectangleF(rect.Left,rect.Top,rect.Width,rect.Height*0.2f));
			di.m_graphics.DrawEllipse(pen,new RectangleF(rect.Left,rect.Top,rect.Width,rect.Height*0.2f));
			// The filled body has no outline, so these two lines draw the side walls from 10% to
			// 90% of the height, where the ellipse centres lie.
			di.m_graphics.DrawLine(pen,rect.Left,rect.Top+rect.Height*0.1f,rect.Left,rect.Top+rect.Height*0.9f);
			di.m_graphics.DrawLine(pen,rect.Right,rect.Top+rect.Height*0.1f,rect.Right,rect.Top+rect.Height*0.9f);
		}
		public override System.Drawing.Drawing2D.GraphicsPath Path(VisualStyles styles,NodeObj node)
		{
			System.Drawing.Drawing2D.GraphicsPath path=new GraphicsPath();
			RectangleF rect=node.AbsoluteRectangle;
			// Winding fill makes the overlapping ellipses and rectangle fill as one union. With
			// the alternate fill mode, the overlaps would become holes.
			path.FillMode=FillMode.Winding;
			path.AddEllipse(new RectangleF(rect.Left,rect.Top+rect.Height*0.8f,rect.Width,rect.Height*0.2f));
			path.AddRectangle(new RectangleF(rect.Left,rect.Top+rect.Height*0.1f,rect.Width,rect.Height*0.8f));
			path.AddEllipse(new RectangleF(rect.Left,rect.Top,rect.Width,rect.Height*0.2f));
			return path;
		}
	}
	public class PolygonShape:NodeShape
	{
		/// <summary>
		/// Corner coordinates run from 0 to 1 relative to the node rectangle. The array stays null
		/// until a subclass constructor sets it, and AbsoluteCorners dereferences it.
		/// </summary>
		protected PointF[] m_corners;
		public PolygonShape(string name):base(name)
		{

		}
		/// <summary>
		/// Maps each unit corner into the node's absolute rectangle. For example, corner (0.5, 0)
		/// in a rectangle at (10, 20) sized 100 by 40 becomes (60, 20).
		/// </summary>
		protected PointF[] AbsoluteCorners(NodeObj node)
		{
			PointF[] res=new PointF[m_corners.Length];
			RectangleF rect=node.AbsoluteRectangle;
			for (int i=0;i<m_corners.Length;i++)
			{
				res[i]=new PointF(rect.Left+m_corners[i].X*rect.Width,rect.Top+m_corners[i].Y*rect.Height); 
			}
			return res;
		}
		public override System.Drawing.Drawing2D.GraphicsPath Path(VisualStyles styles,NodeObj node)
		{
			System.Drawing.Drawing2D.GraphicsPath path=new GraphicsPath();
			path.AddPolygon(AbsoluteCorners(node));
			return path;
		}
	};
	/// <summary>
	/// A diamond with its corners at the edge midpoints; anchors sit on its four vertices and the
	/// four midpoints of its sides.
	/// </summary>
	public class CaroShape:PolygonShape
	{
		public CaroShape():base("Caro")
		{
			m_corners=new PointF[] {
									   new PointF(0,0.5f),
									   new PointF(0.5f,0),
									   new PointF(1,0.5f),
									   new PointF(0.5f,1)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0,0.5f),
										   new PointF(0.25f,0.25f),
										   new PointF(0.5f,0),
										   new PointF(0.75f,0.25f),
										   new PointF(1,0.5f),
										   new PointF(0.75f,0.75f),
										   new PointF(0.25f,0.75f),
										   new PointF(0.5f,1)
									   };
		}
	}
	public class TriangleTipUpShape:PolygonShape
	{
		public TriangleTipUpShape():base("TriangleTipUp")
		{
			m_corners=new PointF[] {
									   new PointF(0,1),
									   new PointF(0.5f,0),
									   new PointF(1,1)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0,1),
										   new PointF(0.25f,0.5f),
										   new PointF(0.5f,0),
										   new PointF(0.75f,0.5f),
										   new PointF(1,1),
										   new PointF(0.5f,1),
									   };
		}
	}
	public class TriangleTipDownShape:PolygonShape
	{
		public TriangleTipDownShape():base("TriangleTipDown")
		{
			m_corners=new PointF[] {
									   new PointF(0,0),
									   new PointF(1,0),
									   new PointF(0.5f,1)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0,0),
										   new PointF(0.5f,0),
										   new PointF(1,0),
										   new PointF(0.75f,.5f),
										   new PointF(0.5f,1),
										   new PointF(0.25f,.5f)
									   };
		}
	}
	/// <summary>
	/// The pointed end is on the left, and that tip is the only anchor.
	/// </summary>
	public class TipLeftRectShape:PolygonShape
	{
		public TipLeftRectShape():base("TipLeftRect")
		{
			m_corners=new PointF[] {
									   new PointF(0.25f,0),
									   new PointF(1,0),
									   new PointF(1,1),
									   new PointF(0.25f,1),
									   new PointF(0,0.5f)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0,0.5f)
									   };
		}
	}
	public class TipRightRectShape:PolygonShape
	{
		public TipRightRectShape():base("TipRightRect")
		{
			m_corners=new PointF[] {
									   new PointF(0,0),
									   new PointF(0.75f,0),
									   new PointF(1,0.5f),
									   new PointF(0.75f,1),
									   new PointF(0,1)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(1,0.5f)
									   };
		}
	}

	public class TipDownRectShape:PolygonShape
	{
		public TipDownRectShape():base("TipDownRect")
		{
			m_corners=new PointF[] {
									   new PointF(0,0),
									   new PointF(1,0),
									   new PointF(1,0.75f),
									   new PointF(0.5f,1),
									   new PointF(0,0.75f)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0.5f,1)
									   };
		}
	}

	public class TipUpRectShape:PolygonShape
	{
		public TipUpRectShape():base("TipUpRect")
		{
			m_corners=new PointF[] {
									   new PointF(0,0.25f),
									   new PointF(0.5f,0),
									   new PointF(1,0.25f),
									   new PointF(1,1),
									   new PointF(0,1)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(0.5f,0)
									   };
		}
		/// <summary>
		/// The getter returns the array itself, so changing its elements changes this shape's
		/// anchors.
		/// </summary>
		public PointF[] AnchorSpots
		{
			get{return m_AnchorSpots;}
			set
			{
				m_AnchorSpots=value;
			}
		}
	}
	/// <summary>
	/// A chevron with its notch at (0.25, 0.5); anchors sit at the tip and at the two back corners.
	/// </summary>
	public class RightArrowShape:PolygonShape
	{
		public RightArrowShape():base("RightArrow")
		{
			m_corners=new PointF[] {
									   new PointF(0,0),
									   new PointF(0.75f,0),
									   new PointF(1,0.5f),
									   new PointF(0.75f,1),
									   new PointF(0,1),
									   new PointF(0.25f,0.5f)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(1,0.5f),
										   new PointF(0,0),
										   new PointF(0,1)
									   };
		}
	}
	public class LeftArrowShape:PolygonShape
	{
		public LeftArrowShape():base("LeftArrow")
		{
			m_corners=new PointF[] {
									   new PointF(0.25f,0),
									   new PointF(1,0),
									   new PointF(0.75f,0.5f),
									   new PointF(1,1),
									   new PointF(0.25f,1),
									   new PointF(0,0.5f)
								   };
			m_AnchorSpots=new PointF[] {
										   new PointF(1,0),
										   new PointF(1,1),
										   new PointF(0,0.5f)
									   };
		}
	}
	/// <summary>
	/// Sets its name by assigning Name after the parameterless base constructor runs, instead of
	/// passing it to the base.
	/// </summary>
	public class Lager:RectangleShape
	{
		public Lager()
		{
			Name="Lager";
		}
		public override void Draw(VisualStyles styles,NodeObj node,DrawInfo di)
		{
			base.Draw (styles,node,di);
			if ((di.m_parts&DrawInfo.DrawParts.fill)!=0)
			{
				RectangleF r=node.AbsoluteRectangle;
			}
		}
	}
	internal static class Round
	{
		/// <summary>
		/// Moves pt1 and pt3 to points at distance len from the corner pt2, along the incoming and
		/// outgoing edges. The two control points lie halfway between each of those points and the
		/// corner, so the curve is tangent to both edges. Example: with (0,0), (10,0), (10,10) and
		/// len 2, the curve starts at (8,0), has controls (9,0) and (10,1), and ends at (10,2).
		/// Consecutive points must differ, or the division yields non-finite coordinates.
		/// </summary>
		public static PointF[] RoundCorner(PointF pt1,PointF pt2,PointF pt3,float len)
		{
			double dx1=pt2.X-pt1.X;
			double dy1=pt2.Y-pt1.Y;
			double dx2=pt3.X-pt2.X;
			double dy2=pt3.Y-pt2.Y;
			double d=len/Math.Sqrt(dx1*dx1+dy1*dy1);
			pt1=new PointF((float)(pt2.X-d*dx1),(float)(pt2.Y-d*dy1));
			d=len/Math.Sqrt(dx2*dx2+dy2*dy2);
			pt3=new PointF((float)(pt2.X+d*dx2),(float)(pt2.Y+d*dy2));
			return new PointF[] {pt1,
									new PointF(pt1.X+0.5f*(pt2.X-pt1.X),pt1.Y+0.5f*(pt2.Y-pt1.Y)),
									new PointF(pt2.X+0.5f*(pt3.X-pt2.X),pt2.Y+0.5f*(pt3.Y-pt2.Y)),
									pt3
								};
		}
		/// <summary>
		/// Adds one Bezier per vertex. The loop rounds vertices 1 to n-2, and the two calls after
		/// it wrap around to round vertex n-1 and then vertex 0. The path joins each curve to the
		/// next with a straight line, which forms the straight edges, and CloseFigure draws the
		/// last edge back to the first curve. Fewer than two points make the indexing throw.
		/// </summary>
		public static GraphicsPath RoundPolygon(PointF[] lines,float radius)
		{
			GraphicsPath path=new GraphicsPath();
			PointF[] corner;
			for (int i=2;i<lines.Length;i++)
			{
				corner=RoundCorner(lines[i-2],lines[i-1],lines[i],radius);
				path.AddBezier(corner[0],corner[1],corner[2],corner[3]);
			}
			corner=RoundCorner(lines[lines.Length-2],lines[lines.Length-1],lines[0],radius);
			path.AddBezier(corner[0],corner[1],corner[2],corner[3]);
			corner=RoundCorner(lines[lines.Length-1],lines[0],lines[1],radius);
			path.AddBezier(corner[0],corner[1],corner[2],corner[3]);
			path.CloseFigure();
			return path;
		}

		/// <summary>
		/// The corners are listed clockwise from the top left, so all four are rounded, and the
		/// first curve is at the top right.
		/// </summary>
		public static GraphicsPath RoundPolygon(RectangleF rect,float radius)
		{
			return Round.RoundPolygon(new PointF[] {new PointF(rect.Left,rect.Top),new PointF(rect.Right,rect.Top),new PointF(rect.Right,rect.Bottom),new PointF(rect.Left,rect.Bottom)},radius);
		}
		
	}
	/// <summary>
	/// Keeps only a reference to the VisualStyles object, so each property reads and writes that
	/// object directly and the values are not copied.
	/// </summary>
	public class LineStyles
	{
		protected VisualStyles ss;
		public LineStyles(VisualStyles ss)
		{
			this.ss=ss;
		}
		public float LineWidth
		{
			get{return ss.LineWidth;}
			set{ss.LineWidth=value;}
		}
		public Color LineColor
		{
			get {return ss.LineColor;}
			set {ss.LineColor=value;}
		}
		public Color TextColor
		{
			get {return ss.TextColor;}
			set {ss.TextColor=value;}
		}
		public Font Font
		{
			get {return ss.Font;}
			set{ss.Font=value;}
		}
	}
	/// <summary>
	/// Adds text alignment, fill colour and background image to the same VisualStyles object passed
	/// through the base constructor.
	/// </summary>
	public class AreaStyles:LineStyles
	{
		public AreaStyles(VisualStyles ss):base(ss)
		{
		}
		public StringAlignment HorzAlignment
		{
			get {return ss.HorzAlignment;}
			set {ss.HorzAlignment=value;}
		}
		public StringAlignment VertAlignment
		{
			get{return ss.VertAlignment;}
			set {ss.VertAlignment=value;}
		}
		public Color FillColor
		{
			get{return ss.FillColor;}
			set	{ss.FillColor=value;}
		}
		public Bitmap Background
		{
			get {return ss.Background;}
			set {ss.Background=value;}
		}
	}
}
