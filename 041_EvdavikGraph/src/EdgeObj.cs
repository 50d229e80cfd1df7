using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using Evdavik.Undo;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;
    [XmlType("Edge")]
    public class EdgeObj : GraphObject
    {
        #region constructors and destructors and xml-support stuff
        /// <summary>
        /// Only the ids below are written to XML, so the source and target objects have to be
        /// relinked through EstablishNodes after loading.
        /// </summary>
        protected GraphObject m_source;		//pointer to source, not persistent
        protected GraphObject m_target;		//pointer to target, not persistent
        protected string m_sourceid;		//only source id is serialized
        protected string m_targetid;		//only target id is serialized
        protected int m_sourceanchor;		//Source anchor point
        protected int m_targetanchor;		//Target anchor point

        [XmlElement("Point")]
        public ControlPoint[] Points
        {
            get { return m_points; }
            set { m_points = value; }
        }
        private ControlPoint[] m_points;    // Control points: In intermediate space (s-t) coordinate system. 
                                            // A Point P is defined as: Ps + X*(Unit vector between Ps, Pt) + (rotate Unit Vector 90  C.W)* Y
                                            // Note negative: Y. [Edge.AGF's Y sign.convention: Y +ve is below the source-target line  (the line is (1,0), Y axis increase from top]
        
        // Parameterless constructor - for serialization
        public EdgeObj()
        {
            // A serialized edge always holds at least one control point, and XML can replace the
            // array.
            m_points = new ControlPoint[1];
        }

        public EdgeObj(AnchorPoint source, AnchorPoint target, GraphSpecies species)
        {
            m_points = new ControlPoint[1];
            SourceAnchorPoint = source;
            TargetAnchorPoint = target;
            // X 0.5 with Y 0 puts the single bend halfway along the straight source-target line.
            m_points[0].X = 0.5f;
            Species = species;
        }


		#endregion
        #region theming sttuf
        //Having named the browsable styles as, for example,
        //"edgeLabelColor", we return the typed browsable style class here.
        public override LineStyles BrowsableStyles
        {
            // A new wrapper over Styles is made on every get.
            get { return new LineStyles(Styles); }
        }

        protected EdgeShape Shape
        {
            get
            {
                return (EdgeShape)m_species?.Shape;
            }
        }
        #endregion

        #region basic editable parameters
        [XmlAttribute("source")]
        [Browsable(false)]
        public string sourceid
        {		//used only for serialiation
            // Prefers the linked object's OID, so saving after a relink writes the current id
            // rather than the one loaded from XML.
            get { if (m_source != null)return m_source.OID; else return m_sourceid; }
            set { m_sourceid = value; }
        }

        [XmlAttribute("target")]
        [Browsable(false)]
        public string targetid
        {		//used only for serialiation
            get { if (m_target != null)return m_target.OID; else return m_targetid; }
            set { m_targetid = value; }
        }


        //Establish the actual links between the nodes
        //In --> Nodelist to search through
        //Out --> true, when successfuil, false when unsuccessful.
        public bool EstablishNodes(GraphObjectList<NodeObj> nodes, GraphObjectList<EdgeObj> edges)
        {
            //Find source and target objects within nodes and edge list
            Source = nodes.FindById(m_sourceid);
            Target = nodes.FindById(m_targetid);
            if (Source == null) Source = edges.FindById(m_sourceid);
            if (Target == null) Target = edges.FindById(m_targetid);
            // Both ends are assigned before this check, so a partial link stays in place when
            // false is returned.
            if (Target == null || Source == null)
            {
                return false;
            }
            return true;
        }

        [XmlIgnore]
        [Browsable(false)]
        public AnchorPoint SourceAnchorPoint
        {
            get { return new AnchorPoint(Source, m_sourceanchor); }
            set { Source = value.grph; SourceAnchor = value.anchor; }
        }

        [XmlIgnore]
        [Browsable(false)]
        public AnchorPoint TargetAnchorPoint
        {
            get { return new AnchorPoint(Target, m_targetanchor); }
            set { Target = value.grph; TargetAnchor = value.anchor; }
        }

        [Browsable(false)]
        public int SourceAnchor
        {	// Anchor Position
            get { return m_sourceanchor; }
            set { m_sourceanchor = value; }
        }

        [Browsable(false)]
        public int TargetAnchor
        {	// Anchor Position
            get { return m_targetanchor; }
            set { m_targetanchor = value; }
        }

        [XmlIgnore]
        public ControlPoint Point0
        {
            get
            {
                return m_points[0];
            }
            set

            {
                // Captured before the assignment so the area of both the old and the new curve is
                // invalidated.
                var c = new ModifyItemStruct(this);

                m_points[0] = value;

                OnMovedResized();
                c.InvalidateAfterModify();
            }
        }

        [XmlIgnore]
        [Browsable(false)]
        public GraphObject Source
        {	// Source
            get { return m_source; }
            set
            {
                // Unhooks the old source before switching, so a former end no longer invalidates
                // this edge when it moves. Both the in-progress and the finished move events are
                // followed.
                if (m_source != null)
                {
                    m_source.MovingResizing -= OnNodeMovedResized;
                    m_source.MovedResized -= OnNodeMovedResized;
                }
                m_source = value;
                if (m_source != null)
                {
                    m_source.MovingResizing += OnNodeMovedResized;
                    m_source.MovedResized += OnNodeMovedResized;
                }
            }
        }

        [XmlIgnore]
        [Browsable(false)]
        public GraphObject Target
        {	// Target
            get { return m_target; }
            set
            {
                // Same unhook-then-hook order as Source, so the edge repaints while its target is
                // being dragged and after the drag.
                if (m_target != null)
                {
                    m_target.MovingResizing -= OnNodeMovedResized;
                    m_target.MovedResized -= OnNodeMovedResized;
                }
                m_target = value;
                if (m_target != null)
                {
                    m_target.MovingResizing += OnNodeMovedResized;
                    m_target.MovedResized += OnNodeMovedResized;
                }
            }
        }

        /// <summary>
        /// Given one end point, return the other
        /// </summary>
        /// <param name="thisEnd">Must be either source or target or null.</param>
        /// <returns></returns>
        public GraphObject OtherEnd(GraphObject thisEnd) => thisEnd == m_target ? m_source : m_target;

        #endregion

        #region Union&Intersection functions
        //For Intersection problems we can't put edges on the stack
        //since they don't have their own bounding rect.

        [XmlIgnore]
        [Browsable(false)]
        public override RectangleF BoundingRectangle
        {
            get { using (GraphicsPath gp = BoundingPath) return gp.GetBounds(); }
        }

        [XmlIgnore]
        [Browsable(false)]
        public RectangleF AbsoluteRectangle { get => BoundingRectangle; }

        #endregion


        #region Drawing
        public override void Draw(DrawInfo di)
        {
            PointF[] points = ControlPoints();

            if (points != null)
            {
                Shape.Draw(Styles, points, di);
                Shape.DrawLabel(Styles, points, di, text);

                // Draw the resize handles if active and selected
                if ((di.m_LevelState & DrawInfo.LevelState.active) != 0)
                {
                    if (Selected)
                        DrawResizeHandles(di);
                }
            }
        }

        #endregion


        #region Hit testing
        /// <summary>
        /// Called by Boundary clicked: Return the path within bounding box containing the curve.
        /// </summary>
        [Browsable(false)]
        public override GraphicsPath BoundingPath
        {
            get
            {
                PointF[] points = ControlPoints();
                GraphicsPath gp = Shape.Path(points, Styles, text);
                using (Pen p = Shape.CreatePen(Styles, 255, 1))
                {
                    // Hit area is the pen widened to 10 units when selected and 4 otherwise, plus
                    // the label path when there is text.
                    p.Width = Selected ? 10 : 4;
                    gp.Widen(p);
                }
                if (!string.IsNullOrEmpty(text))
                {
                    Shape.AddTextPath(gp, points, text, Styles);
                };
                return gp;
            }
        }

        protected override GraphicsPath ExactPath(float zoom)
        {
            PointF[] points = ControlPoints();
            GraphicsPath gp = Shape.Path(points, Styles, text);
            using (Pen p = Shape.CreatePen(Styles, 255, zoom))
            {
                // Dividing by zoom keeps the selected hit band at about 7 screen pixels whatever
                // the zoom.
                if (Selected)
                    p.Width = 7 / zoom;
                gp.Widen(p);
            }
            if (!string.IsNullOrEmpty(text))
            {
                Shape.AddTextPath(gp, points, text, Styles);
            };
            return gp;
        }
        #endregion

        #region Resize functions

        #region reshapable behavior
        public void DrawResizeHandles(DrawInfo di)
        {
            // The transform is cloned here and restored at the end, so drawing the handles leaves
            // the caller's transform unchanged.
            Matrix temp = di.m_graphics.Transform.Clone();
            di.m_graphics.Transform.Reset();
            // The handle size is divided by the horizontal scale so that the handles keep a fixed
            // screen size.
            float HandleWidth = 7 / di.m_graphics.Transform.Elements[0];
            PointF[] points = ControlPoints();
            RectangleF[] rects = HandleRects(HandleWidth);
            foreach (RectangleF r in rects)
                ControlPaint.DrawGrabHandle(di.m_graphics, Rectangle.Round(r), true, true);

            di.m_graphics.Transform = temp;
        }

        #endregion

        #region drag

        /// <summary>
        /// Builds the drawn polyline as source spot, then every control point, then target spot, so
        /// the array is always m_points.Length + 2 long. Returns null when either end is unlinked,
        /// and callers that draw skip the edge in that case.
        /// </summary>
        public PointF[] ControlPoints()
        {
            if (Target == null || Source == null)
            {
                return null;
            }
            PointF[] invis = new PointF[m_points.Length + 2];
            int consPoints = 0;

            //First get source and target points
            PointF aa = SourceSpot; PointF ab = TargetSpot;

            //Get the displacement vector
            double x = ab.X - aa.X;
            double y = ab.Y - aa.Y;

            //First orient our edge towards x axis first and then align them,
            //record the distance, distance is the length of basis of s-t space.

            double alpha = Math.Atan2(x, y);
            double rr = Math.Sqrt(y * y + x * x);

            //Than start recording.
            invis[consPoints++] = aa;
            for (int i = 0; i < m_points.Length; i++)
            { //intermediate points
                invis[consPoints++] = m_points[i].Position(aa, rr, alpha);
            }
            invis[consPoints] = ab;

            return invis;
        }

        protected RectangleF[] HandleRects(float width)
        {
            //WARNING: THIS CALLS A VERY EXPENSIVE FUNCTION,
            //WE TRIED AVOIDING IT, BUT SINCE WE RARELY USE THIS
            //IT STILL SHOULD STAY BY THE LATE DEF.
            PointF[] ins = ControlPoints();
            RectangleF[] rects = new RectangleF[ins.Length];
            for (int i = 0; i < ins.Length; i++)
                rects[i] = new RectangleF(
                        ins[i].X - width / 2,
                        ins[i].Y - width / 2,
                        width, width);
            return rects;
        }


        /// <summary>
        /// Call when we click within this edge for hit testing.
        /// </summary>
        /// <param name="hti"></param>
        public override void HitTest(HitTestInfo hti)
        {
            // Handles are tested first and return at once, so a click on a handle of a selected
            // edge is a drag and not a body hit.
            if ((hti.HitSearch & HitAreas.Drag) != 0 && Selected)
            {

                RectangleF[] rects = HandleRects(7 / hti.Transform.Elements[0]);
                for (int i = 0; i < rects.Length; i++)
                    if (rects[i].Contains(hti.DocumentLocation))
                    {
                        hti.AddResult(new HitTestResult(this, HitAreas.Drag, i, Cursors.SizeNWSE));
                        return;
                    }
            }

            // Anchor spots are only tested when the point also lies on the tolerant path of the
            // curve.
            if (((hti.HitSearch & (HitAreas.FillArea | HitAreas.Anchor)) != 0) && TolerantPath(hti.Transform.Elements[0], 4.0f).IsVisible(hti.DocumentLocation))
            {

                if ((hti.HitSearch & HitAreas.Anchor) != 0)
                {
                    PointF z;
                    RectangleF s;
                    // A 5-pixel half-size in screen terms, converted to document units. The extra
                    // 1 makes the box 2*mr+1 wide, centred on the spot.
                    float mr = 5.0f / hti.Transform.Elements[0];
                    for (int i = 0; i < Shape.AnchorSpotCount; i++)
                    {
                        z = AnchorSpot(i);
                        s = new RectangleF(z.X - mr, z.Y - mr, 2 * mr + 1, 2 * mr + 1);
                        if (s.Contains(hti.DocumentLocation))
                        {
                            hti.AddResult(new HitTestResult(this, HitAreas.Anchor, i));
                            return;
                        }
                    }
                }

                if ((hti.HitSearch & HitAreas.FillArea) != 0)
                {
                    hti.AddResult(new HitTestResult(this, HitAreas.FillArea));
                }

            }
        }

        #endregion

        #endregion


        #region Moving and resizing

        public void OnNodeMovedResized(GraphObject sender)
        {
            InvalidateAll();
        }
        #endregion

        #region Source and target spots
        public PointF SourceSpot
        {
            // The getter writes back to m_sourceanchor. It clamps the anchor to the last spot the
            // end's shape offers, so a stored anchor past the range silently moves to the last
            // one. Any source that is not a NodeObj is treated as an EdgeObj.
            get
            {
                if (m_source is NodeObj)
                {
                    m_sourceanchor = Math.Min(
                    m_sourceanchor, (m_source as NodeObj).Shape.AnchorSpotCount - 1);
                }
                else
                {
                    m_sourceanchor = Math.Min(
                        m_sourceanchor, (m_source as EdgeObj).Shape.AnchorSpotCount - 1);
                }
                return m_source.AnchorSpot(m_sourceanchor);
            }
        }

        public PointF TargetSpot
        {
            // Clamps and writes back m_targetanchor in the same way as SourceSpot.
            get
            {
                if (m_target is NodeObj)
                {
                    m_targetanchor = Math.Min(
                       m_targetanchor, (m_target as NodeObj).Shape.AnchorSpotCount - 1);
                }
                else
                {
                    if (m_target != null)
                        m_targetanchor = Math.Min(
                                m_targetanchor, (m_target as EdgeObj).Shape.AnchorSpotCount - 1);
                }
                return m_target.AnchorSpot(m_targetanchor);
            }
        }
        #endregion

        #region Dragging support

        // Handle number where:
        //  0 - start
        //  1..HandleCount-2 - middle handles
        //   HandleCount-1 - end
        public int HandleCount { get => m_points.Length + 2; }

        /// <summary>
        /// Whether this handle is an end rather than an intermediate.
        /// </summary>
        /// <param name="handleindex"></param>
        /// <returns></returns>
        public bool IsEndHandle(int handleindex) => 0 == handleindex || handleindex == m_points.Length + 1;


        /// <summary>
        /// Drag the line handle with the Handle number, from the source to the target
        /// </summary>
        /// <param name="Delta">The displacement amount</param>
        /// <param name="handle">Which handle to move.</param>
        public void Drag(SizeF Delta, int handle)
        {

            // The modify record is taken before the point changes, so invalidation covers both the
            // old and the new shape.
            var c = new ModifyItemStruct(this);


            PointF aa = SourceSpot; PointF ab = TargetSpot;
            double deltaX = ab.X - aa.X;
            double deltaY = ab.Y - aa.Y;
            double alpha = Math.Atan2(deltaX, deltaY);
            double beta = alpha + Math.PI / 2;
            double rr = Math.Sqrt(deltaY * deltaY + deltaX * deltaX);
            // The handle number is shifted by one because handle 0 is the source spot. Only middle
            // handles 1..HandleCount-2 map to control points, so the end handles must not be
            // passed here.
            ControlPoint virt = m_points[handle - 1];

            //Find old virtual point 
            deltaX = (float)(rr * (virt.X * Math.Sin(alpha) + virt.Y * Math.Sin(beta))) + Delta.Width;
            deltaY = (float)(rr * (virt.X * Math.Cos(alpha) + virt.Y * Math.Cos(beta))) + Delta.Height;

            //Get the new angle and distance
            alpha = Math.Atan2(deltaX, deltaY) - alpha;
            // R1 is the new offset length as a fraction of the source-target distance, which keeps
            // the point relative to the edge length.
            double R1 = Math.Sqrt(deltaX * deltaX + deltaY * deltaY) / rr;

            //write dragged point back to array
            m_points[handle - 1].Y = (float)(Math.Sin(alpha) * R1);
            m_points[handle - 1].X = (float)(Math.Cos(alpha) * R1);

            c.InvalidateAfterModify();
        }


        /// <summary>
        /// An undo command corresponding to the current state of this edge.
        /// Only one choice - to undo its drag.
        /// call this before committing to a drag.
        /// </summary>
        /// <returns>an array of one command</returns>
        public TargetedCommand[] DragCommands()
        {

            // Stores the current Point0 as both values. Taken before a drag starts, this lets undo
            // put back control point 0 only.
            return new TargetedCommand[] { new ValueCommand<ControlPoint>(this, "Point0", Point0, Point0, 0) };
        }

        #endregion

        #region anchor spots
        //We are required to set GP as given path by edge style.
        public override PointF AnchorSpot(int nr)
        {
            // Recomputes all control points on every call, and edges that end on this edge call it
            // through SourceSpot and TargetSpot.
            return Shape.AnchorSpots(this, nr, ControlPoints());
        }

        #endregion
    }
}
