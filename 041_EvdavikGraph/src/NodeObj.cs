/*
 * Models a rectangular graph node whose location and size are in document coordinates and whose
 * look comes from its species' NodeShape, with a template rectangle used when there is no shape.
 * Draw paints appendixes first, then shadow, background, outline, fill, strikeout and label, and
 * finally resize handles. HitTest checks the nine handles, then anchor spots, fill area and
 * appendixes, and the handle numbers 1 to 9 it reports are the ones Drag takes. Location and Size
 * route changes through moving/resizing notifications and invalidation.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Undo;
using System.ComponentModel;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;
	[XmlType("Node")]
	public class NodeObj : GraphObject
	{
		#region Member
		protected PointF m_location;        // absolute location
		protected SizeF  m_size;
        /// <summary>
        /// Bit i enables handle i of the 3x3 grid used by HandleRect, DrawResizeHandles and
        /// HitTest, and handle.none hides every handle.
        /// </summary>
        protected handle m_allowedhandles;
		/// <summary>
		/// This is null when the node has no appendixes. BoundingRectangle and ExactPath add height
		/// whenever the list exists, even when it is empty.
		/// </summary>
		protected List<NodeAppendix> m_appendixes;
		/// <summary>
		/// Cursors are indexed by handle position 0 to 8, row by row from the top left. Corners get
		/// diagonal arrows, edges get straight ones, and the centre gets SizeAll.
		/// </summary>
		protected static Cursor[] cursorhandles = new Cursor[]{Cursors.SizeNWSE, Cursors.SizeNS, Cursors.SizeNESW, 
															  Cursors.SizeWE, Cursors.SizeAll, Cursors.SizeWE, 
															  Cursors.SizeNESW, Cursors.SizeNS, Cursors.SizeNWSE};
		#endregion Member
		#region Constructors
		public NodeObj()
		{
            m_allowedhandles = handle.all;
		}
		
		public NodeObj(GraphSpecies species)
		{
            m_allowedhandles = handle.all;
			Species = species;
		}
		#endregion Constructors 
		#region Properties
		public override LineStyles BrowsableStyles 
		{ 
			get { return new AreaStyles(Styles); }
		}
        
		[XmlElement("Appendix")]
		public NodeAppendix[] Appendixes
		{
			get
			{
				if (m_appendixes == null)
					return null;
				else
					return m_appendixes.ToArray();
			}
			set
			{
				if (m_appendixes == null)
				{
					if (value != null)
					{
						m_appendixes = new List<NodeAppendix>();
						m_appendixes.AddRange(value);
					}
				}
				else
				{
                    if (value == null)
                        m_appendixes = null;
                    else
                    {
                        m_appendixes.Clear();
                        m_appendixes.AddRange(value);
                    }
                }
			}
		}
		/// <summary>
		/// Returns null when there is no species or shape, and Draw uses that to fall back to the
		/// template rectangle.
		/// </summary>
		public NodeShape Shape { get { return m_species == null ? null : (NodeShape)m_species.Shape; } }
        /// <summary>
        /// Works like Shape but throws InvalidProgramException naming what is missing, so
        /// AnchorSpot and anchor hit testing fail on a node without a shape.
        /// </summary>
        public NodeShape SafeShape
        {
            get 
            {
                if (m_species == null)
                    throw new InvalidProgramException(string.Format("node has no defined species"));
                if (m_species.Shape == null)
                    throw new InvalidProgramException(string.Format("node species \"{0}\" has no defined shape", m_species.Name));
                return (NodeShape)m_species.Shape;
            }
        }
		#endregion Properties

		#region IDrawable	
		public virtual void DrawBelow(DrawInfo di)
		{
			DrawAppendix(di);
		}
		/// <summary>
		/// Fills the left fraction Strikeout of the node rectangle, clipped to the shape path gp.
		/// For example, Strikeout 0.5 on a 100-wide node covers the left 50. The brush comes from
		/// the first set flag, checked in the order strikeout1, strikeout2, strikeout3.
		/// </summary>
		protected virtual void DrawStrikeOut(DrawInfo di, GraphicsPath gp)
		{
			if ((di.m_LevelState & DrawInfo.LevelState.strikout) != 0 && Strikeout > 0 && StrikeoutMode != State.none)
			{
				RectangleF rcSO = AbsoluteRectangle;
				rcSO.Width *= Strikeout;
				Region region = new Region(rcSO);
				region.Intersect(gp);
				if ((StrikeoutMode & State.strikeout1) != 0)
					di.m_graphics.FillRegion(di.m_strikeOutBrush1, region);
				else if ((StrikeoutMode & State.strikeout2) != 0)
					di.m_graphics.FillRegion(di.m_strikeOutBrush2, region);
				else if ((StrikeoutMode & State.strikeout3) != 0)
					di.m_graphics.FillRegion(di.m_strikeOutBrush3, region);
				region.Dispose();
			}
		}        
		/// <summary>
		/// Lays appendixes out beneath the node and draws each one with a connector line.
		/// HitTestAppendix repeats this layout and must stay in step with it.
		/// </summary>
		public virtual void DrawAppendix(DrawInfo di)
		{
			if (m_appendixes != null)
			{
				float totalwidth = 0;
				float maxheight = 0;
				SizeF sz;
				PointF[] loc = new PointF[m_appendixes.Count];
				RectangleF rc = AbsoluteRectangle;
				
				// The first pass builds one row 4 units below the node, with each x at the item's
				// centre and 3 units between items. maxheight counts only even-indexed items.
				int i = 0;
				foreach (NodeAppendix na in m_appendixes)
				{
					sz = na.Size;
					if((i%2) == 0 && sz.Height > maxheight)
						maxheight = sz.Height;
					loc[i++] = new PointF(rc.Left + totalwidth + 0.5f*sz.Width, rc.Bottom + 4);
					totalwidth += sz.Width + 3;
				}

				// If the row is too wide, even items stay in the first row, packed by leftTotal.
				// Each odd item drops maxheight+3 lower into the gap after the previous even item.
				// For example, on a node of width 50 with item widths 20 and 40, the total is 66,
				// so item 0 stays at Left+10 and item 1 moves to Left+21.5.
				if (totalwidth > rc.Width)
				{
					float leftTotal = 0;
					float rightTotal = 0;
					i=0;
					foreach (NodeAppendix na in m_appendixes)
					{
						sz = na.Size;
						if ((i%2) == 0)
						{
							loc[i++] = new PointF(rc.Left + leftTotal + 0.5f*sz.Width, rc.Bottom + 4);
							leftTotal += sz.Width + 3;
						}
						else
						{
							loc[i++] = new PointF(rc.Left + leftTotal - 2.0f + 0.5f, rc.Bottom + 4 + maxheight + 3);
							rightTotal += sz.Width + 3;
						}
					}
				}

				i=0;
				foreach (NodeAppendix na in m_appendixes)
				{
					// The line runs from the node's vertical middle down to the appendix, so the
					// node, drawn afterwards, covers its upper part.
					di.m_graphics.DrawLine(Pens.Black, 
						loc[i].X, rc.Top + rc.Height/2, 
						loc[i].X, loc[i].Y);
					na.Draw(di, loc[i]);
					++i;
				}
			}
		}

		public void AddAppendix(NodeAppendix na)
		{
			if (m_appendixes == null)
				m_appendixes = new List<NodeAppendix>();
			m_appendixes.Add(na);
		}
		/// <summary>
		/// Needs an existing list: if no appendix was ever set, m_appendixes is null and Remove
		/// throws NullReferenceException.
		/// </summary>
		public void RemoveAppendix(NodeAppendix na)
		{
			m_appendixes.Remove(na);
		}
		/// <summary>
		/// Layers are drawn in order so later ones cover earlier ones: appendixes and OnPaintBelow,
		/// then the shape, then OnPaintOnTop, then the handles.
		/// </summary>
		public override void Draw(DrawInfo di)
		{
			NodeShape sh = Shape;
            DrawBelow(di);
			OnPaintBelow(di);
			// Without a shape, the template Rectangle draws the outline, and draws the fill only
			// when no background image is set. No label is drawn in this case.
			if (sh == null)
			{
				if (Styles.Background != null)
					di.m_graphics.DrawImage(Styles.Background, m_location.X, m_location.Y, m_size.Width, m_size.Height);
                sh = di.m_shapetemplate.nodeshapes["Rectangle"];
                di.m_parts = DrawInfo.DrawParts.lines | (Styles.Background == null ? DrawInfo.DrawParts.fill : DrawInfo.DrawParts.none);
                sh.Draw(Styles, this, di);
				DrawStrikeOut(di, sh.Path(Styles, this));
			}
			else
			{
				// The shadow pass is skipped on transparent levels, and m_parts is reassigned
				// afterwards for the main pass.
				if ((di.m_LevelState & DrawInfo.LevelState.transparent) == 0)
				{
					di.m_parts |= DrawInfo.DrawParts.shadow;
					sh.Draw(Styles, this, di);
				}
				if (Styles.Background != null)
				{
					GraphicsPath gp = sh.Path(Styles, this);
					Region region = di.m_graphics.Clip;
					di.m_graphics.SetClip(gp);
					di.m_graphics.DrawImage(Styles.Background, m_location.X, m_location.Y, m_size.Width, m_size.Height);
					di.m_graphics.Clip = region;
				}
				if ((di.m_LevelState & DrawInfo.LevelState.transparent) != 0)
					di.m_alpha = 64;
				else
					di.m_alpha = 255;
				di.m_parts = DrawInfo.DrawParts.lines | (Styles.Background == null ? DrawInfo.DrawParts.fill : DrawInfo.DrawParts.none);
				sh.Draw(Styles, this, di);
				DrawStrikeOut(di, sh.Path(Styles, this));
				if (!string.IsNullOrEmpty(text))
					sh.DrawLabel(Styles, this, di, text);
			}
			OnPaintOnTop(di);
			// Handles appear only on the active level, for a selected node that allows at least
			// one handle.
			if ((di.m_LevelState & DrawInfo.LevelState.active) != 0 && Selected && m_allowedhandles != handle.none)
				DrawResizeHandles(di);
		}
		
        /// <summary>
        /// Maps only the top-left and bottom-right corners, so the result fits scale and
        /// translation but not rotation or shear.
        /// </summary>
        public static RectangleF TransformRectangle(Matrix transformation, RectangleF org)
        {
            PointF[] pts = new PointF[2];
            pts[0] = new PointF(org.Left, org.Top);
            pts[1] = new PointF(org.Right, org.Bottom);
            transformation.TransformPoints(pts);
            return RectangleF.FromLTRB(pts[0].X, pts[0].Y, pts[1].X, pts[1].Y);
        }
		public void DrawResizeHandles(DrawInfo di)
		{
			// The frame and handles are drawn in device pixels under an identity transform, and
			// the page transform is restored at the end.
			Matrix currentTransform = di.m_graphics.Transform;
			Matrix pageTransform = currentTransform.Clone();
			currentTransform.Reset();
			di.m_graphics.Transform = currentTransform;

            RectangleF rcs = TransformRectangle(pageTransform, new RectangleF(m_location, m_size));
            RectangleF inflatedrcs = rcs;
			inflatedrcs.Inflate(5,5);

			Rectangle r1 = Rectangle.Round(rcs);
			Rectangle r2 = Rectangle.Round(inflatedrcs);
            ControlPaint.DrawSelectionFrame(di.m_graphics, true, r2, r1, Color.LightGray);
			for (int i = 0; i < 9; i++)
			{
				if ((m_allowedhandles & (handle)(1<<i)) != 0)
				{
                    // Dividing 7 pixels by the scale gives the handle width in document units,
                    // which TransformRectangle turns back into about 7 pixels.
                    RectangleF rc = TransformRectangle(pageTransform, HandleRect(i, 7.0f/pageTransform.Elements[0]));
                    ControlPaint.DrawGrabHandle(di.m_graphics, Rectangle.Round(rc), MasterSelected, true);
				}
			}
			di.m_graphics.Transform = pageTransform;
		}

		/// <summary>
		/// Handle i sits in row i/3 and column i%3. Corner and edge handles lie just outside the
		/// node, and middle handles are centred. For example, with i=2 on a node at (0,0) of size
		/// 100x50 and width 7, the handle is at x=100, y=-7.
		/// </summary>
		public RectangleF HandleRect(int HandleIndex, float width)
		{
			float offsety = 0;
			switch (HandleIndex/3)
			{
				case 0: offsety = m_location.Y - width;	break;
				case 1: offsety = m_location.Y + (m_size.Height-width)/2; break;
				case 2: offsety = m_location.Y + m_size.Height; break;
			}
			float offsetx = 0;
			switch (HandleIndex%3)
			{
				case 0: offsetx = m_location.X - width;	break;
				case 1: offsetx = m_location.X + (m_size.Width-width)/2; break;
				case 2: offsetx = m_location.X + m_size.Width; break;
			}
			return new RectangleF(offsetx, offsety, width, width);
		}
        /// <summary>
        /// Numbers 1 to 9 map to column (nr-1)%3 and row (nr-1)/3, so 6 gives the middle of the
        /// right edge.
        /// </summary>
        public PointF HandleSpot(int nr)
        {
            return HandleSpot((nr-1) % 3, (nr-1) / 3);
        }
		public override PointF AnchorSpot(int nr)
		{
            return SafeShape.AnchorSpot(this, nr);
		}
		public PointF HandleSpot(int x, int y)
		{
			float inty = 0;
			switch (y)
			{
				case 0: inty = m_location.Y; break;
				case 1: inty = m_location.Y + m_size.Height/2; break;
				case 2: inty = m_location.Y + m_size.Height; break;
			}
			float intx = 0;
			switch (x)
			{
				case 0: intx = m_location.X; break;
				case 1: intx = m_location.X + m_size.Width/2; break;
				case 2: intx = m_location.X + m_size.Width; break;
			}
			return new PointF(intx, inty);
		}

		public override void MouseEnter(int mode)
		{
		}

		public override void MouseLeave(int mode)
		{
		}
		#endregion IDrawable

		#region Properties
		/// <summary>
		/// X, Y, W and H write the fields directly for XML, without the notifications and
		/// invalidation that Location and Size raise.
		/// </summary>
		[XmlAttribute, Browsable(false)]
		public float X
		{
			get { return m_location.X; }
			set { m_location.X = value; }
		}

		[XmlAttribute, Browsable(false)]
		public float Y
		{
			get { return m_location.Y; }
			set { m_location.Y = value; }
		}

		[XmlAttribute, Browsable(false)]
		public float W
		{
			get { return m_size.Width; }
			set { m_size.Width = value; }
		}

		[XmlAttribute, Browsable(false)]
		public float H
		{
			get { return m_size.Height; }
			set { m_size.Height = value; }
		}

		[XmlIgnore]
		public virtual PointF Location
		{
			get { return m_location; }
			set
			{
                ModifyItemStruct mis = new ModifyItemStruct(this);
                OnMovingResizing();
				m_location = value;
                OnMovedResized();
                mis.InvalidateAfterModify();
			}
		}
		[XmlIgnore]
		public virtual SizeF Size
		{
			get { return m_size; }
			set
			{
                OnMovingResizing();
				ModifyItemStruct mis = new ModifyItemStruct(this);
				m_size = value;
                OnMovedResized();
                mis.InvalidateAfterModify();
			}
		}

        /// <summary>
        /// Maps positions from old parent bounds to new ones as x*Scale + relativePosition, which
        /// equals newX + (x-oldX)*Scale. From old (0,0,100,100) to new (10,20,200,50), the scales
        /// are 2 and 0.5 and the offsets 10 and 20, so x=50 becomes 110. An old width or height of
        /// zero gives an infinite or NaN scale.
        /// </summary>
        public class RescaleF
        {
            public float relativePositionX = 0;
            public float relativePositionY = 0;
            public float ScaleX;
            public float ScaleY;

            public void SetOldParentLocation(RectangleF oldBounds, RectangleF newBounds)
            {
                ScaleX = newBounds.Width / oldBounds.Width;
                ScaleY = newBounds.Height / oldBounds.Height;
                relativePositionX = newBounds.X - oldBounds.X * ScaleX;
                relativePositionY = newBounds.Y - oldBounds.Y * ScaleY;
            }
        }
        /// <summary>
        /// Raises the notifications but creates no ModifyItemStruct, so nothing is invalidated
        /// here.
        /// </summary>
        public void RescaleNoRedraw(RescaleF r)
        {
            OnMovingResizing();
            
            m_location.X = m_location.X * r.ScaleX + r.relativePositionX;
            m_location.Y = m_location.Y * r.ScaleY + r.relativePositionY;
            m_size.Width *= r.ScaleX;
            m_size.Height *= r.ScaleY;
            
            OnMovedResized();
        }
		/// <summary>
		/// Adds all four deltas in one step, with a single invalidation through ii.
		/// </summary>
		public void OffsetBounds(float left, float top, float width, float height, IInvalidatable ii)
		{
            OnMovingResizing();
			ModifyItemStruct mis = new ModifyItemStruct(this, ii);
			m_location += new SizeF(left, top);
			m_size += new SizeF(width, height);
            OnMovedResized();
            mis.InvalidateAfterModify();
		}

		[XmlIgnore, Browsable(false)]
		public virtual RectangleF AbsoluteRectangle
		{
			get { return new RectangleF(m_location, m_size); }
			set
			{
				Location = value.Location;
				Size = value.Size;
			}
		}

		[Browsable(false)]
		public override RectangleF BoundingRectangle
		{
			get
			{
				// Adds a 10-unit margin on each side, plus 20 more height when the appendix list
				// exists. A 100x50 node gives 120x70, or 120x90 with appendixes.
				RectangleF rc = new RectangleF(m_location, m_size);
				rc.Inflate(10,10);
				if (m_appendixes != null)
				{
					rc.Height += 20;
				}
				return rc;
			}
		}
		[Browsable(false)]
		public override GraphicsPath BoundingPath
		{
			get
			{
				GraphicsPath gp = new GraphicsPath();
				gp.AddRectangle(BoundingRectangle);
				return gp;
			}
		}

		/// <summary>
		/// Builds the same box, but the margin is 10/zoom so it stays 10 screen units wide, while
		/// the appendix extra stays 20 document units.
		/// </summary>
		protected override GraphicsPath ExactPath(float zoom)
		{
			RectangleF rc = new RectangleF(m_location, m_size);
			rc.Inflate(10 / zoom, 10 / zoom);
			if (m_appendixes != null)
			{
				rc.Height += 20;
			}
			GraphicsPath gp = new GraphicsPath();
			gp.AddRectangle(rc);
			return gp;
		}
		#endregion Properties

		#region Hit Test/Drag Related Stuff
			/// <summary>
			/// The code tests bit i for handle i, and all sets bits 0 to 9.
			/// </summary>
			[Flags]
		public enum handle	{	none = 0,
                                topleft = 1,
				                topcenter = 2,
				                topright = 4,
				                middleleft = 8,
				                middlecenter = 32,
				                middleright = 64,
				                bottomleft = 128,
				                bottomcenter = 256,
				                botomright = 512,
								all = 1023};

		/// <summary>
		/// When the node is selected, the path is widened by 8 pixels so handles outside it still
		/// hit. The search stops at the first handle or anchor found, while fill area and appendix
		/// hits can both be added.
		/// </summary>
		public override void HitTest(HitTestInfo hti)
		{
			GraphicsPath gp = BoundingPath;
			if (Selected)
			{
				using (Pen pen = new Pen(Color.Red, 8 / hti.Transform.Elements[0]))
					gp.Widen(pen);
			}
			if (gp.IsVisible(hti.DocumentLocation))
			{
				if ((hti.HitSearch & HitAreas.Drag) != 0 && Selected && m_allowedhandles != handle.none)
				{
					// Handles are 7 pixels wide, matching DrawResizeHandles. The result parameter
					// is i+1, the 1-to-9 numbering that Drag uses.
					float width = 7 / hti.Transform.Elements[0];
					for (int i = 0; i < 9; i++)
					{
						if ((m_allowedhandles & (handle)(1<<i)) != 0)
						{
							if (HandleRect(i, width).Contains(hti.DocumentLocation))
							{
								hti.AddResult(new HitTestResult(this, HitAreas.Drag, i+1, cursorhandles[i]));
								return;
							}
						}
					}
				}
				if ((hti.HitSearch & HitAreas.Anchor) != 0)
				{
					// Each anchor hit box reaches 5 pixels around the spot, 2*width+1 across. The
					// result parameter is the anchor index, counted from 0.
					float width = 5 / hti.Transform.Elements[0];
                    for (int i = 0; i < SafeShape.AnchorSpotCount; ++i)
					{
                        PointF anchorspot = AnchorSpot(i);
						RectangleF rcAnchor = new RectangleF(anchorspot.X-width, anchorspot.Y-width, 2*width+1, 2*width+1);
						if (rcAnchor.Contains(hti.DocumentLocation))
						{
							hti.AddResult(new HitTestResult(this, HitAreas.Anchor, i));
							return;
						}
					}
				}
				if ((hti.HitSearch & HitAreas.FillArea) != 0)
				{
					hti.AddResult(new HitTestResult(this, HitAreas.FillArea, Cursors.SizeAll));
				}
				if ((hti.HitSearch & HitAreas.Appendix) != 0)
				{
					HitTestAppendix(hti);
				}
			}
		}

		/// <summary>
		/// Every appendix whose HitTest succeeds is added straight to hti.Results, so overlapping
		/// appendixes are all reported.
		/// </summary>
		public void HitTestAppendix(HitTestInfo hti)
		{
			if (m_appendixes != null)
			{
				float totalwidth = 0;
				float maxheight = 0;
				SizeF sz;
				PointF[] loc = new PointF[m_appendixes.Count];
				RectangleF rc = AbsoluteRectangle;
				
				int i = 0;
				foreach (NodeAppendix na in m_appendixes)
				{
					sz = na.Size;
					if((i%2) == 0 && sz.Height > maxheight)
						maxheight = sz.Height;
					loc[i++] = new PointF(rc.Left + totalwidth + 0.5f*sz.Width, rc.Bottom + 4);
					totalwidth += sz.Width + 3;
				}

				if (totalwidth > rc.Width)
				{
					float leftTotal = 0;
					float rightTotal = 0;
					i=0;
					foreach (NodeAppendix na in m_appendixes)
					{
						sz = na.Size;
						if ((i%2) == 0)
						{
							loc[i++] = new PointF(rc.Left + leftTotal + 0.5f*sz.Width, rc.Bottom + 4);
							leftTotal += sz.Width + 3;
						}
						else
						{
							loc[i++] = new PointF(rc.Left + leftTotal - 2.0f + 0.5f, rc.Bottom + 4 + maxheight + 3);
							rightTotal += sz.Width + 3;
						}
					}
				}
				for (i = 0; i < loc.Length; ++i)
				{
					if (m_appendixes[i].HitTest(loc[i], hti.DocumentLocation))
						hti.Results.Add(new HitTestResult(this, HitAreas.Appendix, i));
				}
			}
		}
		/// <summary>
		/// HandleIndex 0 or 5 moves the node. For the other handles, the dragged sides move and the
		/// opposite sides stay put. For example, handle 3 adds dy to Y and sets the size to W+dx,
		/// H-dy. Each setter call invalidates separately.
		/// </summary>
		public void Drag(int HandleIndex, SizeF Delta)
		{
            switch (HandleIndex)
            {
                case 0:
                case 5:
                    Location = Location + Delta;
                    break;
                case 1:
                    Location = Location + Delta;
                    Size = Size - Delta;
                    break;
                case 2:
                    Location = Location + (new SizeF(0, Delta.Height));
                    Size = Size - (new SizeF(0, Delta.Height));
                    break;
                case 3:
                    Location = Location + (new SizeF(0, Delta.Height));
                    Size = Size - new SizeF(-Delta.Width, Delta.Height);
                    break;
                case 4:
                    Location = Location + (new SizeF(Delta.Width, 0));
                    Size = Size - (new SizeF(Delta.Width, 0));
                    break;
                case 6:
                    Size = Size + (new SizeF(Delta.Width, 0));
                    break;
                case 7:
                    Location = Location + (new SizeF(Delta.Width, 0));
                    Size = Size - new SizeF(Delta.Width, -Delta.Height);
                    break;
                case 8:
                    Size = Size + (new SizeF(0, Delta.Height));
                    break;
                case 9:
                    Size = Size + (new SizeF(Delta.Width, Delta.Height));
                    break;
            }
        }

		/// <summary>
		/// Uses the same mapping as the other overload, done in one OffsetBounds call that
		/// invalidates through transform.
		/// </summary>
		public void Drag(int HandleIndex, SizeF Delta, IInvalidatable transform)
		{
			switch(HandleIndex)
			{
				case 0:		OffsetBounds(Delta.Width, Delta.Height, 0, 0, transform);	break;
				case 1:		OffsetBounds(Delta.Width, Delta.Height, -Delta.Width,-Delta.Height, transform);	break;
				case 2:		OffsetBounds(0, Delta.Height, 0,-Delta.Height, transform);	break;
				case 3:		OffsetBounds(0, Delta.Height, Delta.Width,-Delta.Height, transform);	break;
				case 4:		OffsetBounds(Delta.Width, 0, -Delta.Width,0, transform);	break;

				case 5:		OffsetBounds(Delta.Width, Delta.Height, 0, 0, transform);	break;
				case 6:		OffsetBounds(0, 0, Delta.Width,0, transform);	break;
				case 7:		OffsetBounds(Delta.Width, 0, -Delta.Width, Delta.Height, transform);	break;
				case 8:		OffsetBounds(0, 0, 0, Delta.Height, transform);	break;
				case 9:		OffsetBounds(0, 0, Delta.Width, Delta.Height, transform);	break;
			}
		}

		public TargetedCommand[] DragCommands()
		{
			return new TargetedCommand[] {new ValueCommand<PointF>(this, "Location", Location, Location, 0),
										 new ValueCommand<SizeF>(this, "Size", Size, Size, 0)};
		}
		#endregion Hit Test/Drag Related Stuff
	}
}
