/*
 * Provides a scrollable WinForms canvas that draws a set of graph layers at a zoom factor, sends
 * mouse input to the current tool of a ToolManager, and records selection edits on an undo stack.
 * Document coordinates map to control pixels by multiplying by m_zoom and adding
 * AutoScrollPosition, and all conversions, the paint transform and the scroll size use this one
 * mapping. Zoom changes go through InternalSetZoom, which clamps the value, resizes the scroll
 * area and notifies species and ZoomChanged listeners; callers then fix the scroll position.
 * Painting draws each layer in m_allLayer, marking the one assigned to Layer as active and the
 * others as transparent, while a timer redraws the animated objects directly on top. Keyboard,
 * align, spacing and delete actions work on the active layer's selection and push CommandRecords
 * to UndoStack.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.Commands;
using Evdavik.Undo;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;
	public class GraphControl : ScrollableControl,IZoomable,IInvalidatable
	{
		#region Members
		GraphGrid grid;
		/// <summary>
		/// Current scale from document units to pixels, kept between m_MinZoom and m_MaxZoom by
		/// InternalSetZoom; every coordinate conversion multiplies or divides by it.
		/// </summary>
		float m_zoom;
		CommandStack m_UndoStack;
		
	    /// <summary>
	    /// Active layer: drawn as active in OnPaint and the target of selection, keyboard, align
	    /// and clipboard actions; its events are wired in the Layer setter.
	    /// </summary>
	    protected	GraphLayer m_layer;
		/// <summary>
		/// Layers painted in array order, so later ones draw over earlier ones; also unioned into
		/// the scroll size by UpdateScrollSize.
		/// </summary>
		protected	GraphLayer[] m_allLayer;
		protected	ToolManager m_Manager;
		/// <summary>
		/// Set by a mouse-down that began a tool and used until mouse-up; while set, mouse moves go
		/// to that tool instead of hover handling.
		/// </summary>
		protected	ToolInfo toolInfo;
		protected	GraphObject m_hoverobject;
		protected	float m_MinZoom;
		protected	float m_MaxZoom;
		private ShapeTemplate m_shapetemplate;
		public ZoomArea DocumentHomeArea;
		/// <summary>
		/// When true, zoom changes keep the document point at the top-left corner fixed instead of
		/// the one at the client center.
		/// </summary>
		protected	bool m_KeepFocusTopLeft;
		protected	NamedAreas	m_areas;
		/// <summary>
		/// DrawAnimated does nothing while this list is null.
		/// </summary>
		protected	List<GraphObject> m_animated;
		/// <summary>
		/// Re-entry guard for DrawAnimated.
		/// </summary>
		protected	bool m_drawing;
		/// <summary>
		/// Frame counter copied into DrawInfo.m_DrawTick; reset to 0 when animation starts and
		/// increased after each animated draw.
		/// </summary>
		protected	int m_drawtick;
		/// <summary>
		/// Document size in document units; lower bound of the scroll area and the limit passed to
		/// keyboard Move and Grow.
		/// </summary>
		protected   SizeF m_docSize;
		/// <summary>
		/// When true the scroll area covers only m_docSize; otherwise it grows to include every
		/// layer's bounding rectangle.
		/// </summary>
		protected	bool m_FixedSize;

		protected	ZoomAgent m_ZoomAgent;
		private System.ComponentModel.IContainer components;
		private Timer timer1;
		private ToolTip toolTip1;
		private bool m_NetworkMode;
		private bool m_AnimationMode;
		private bool m_StrikeoutMode;
		#endregion

		public ShapeTemplate ShapeTemplate
		{
			get{return m_shapetemplate; }
			set{ m_shapetemplate=value; }
		}

		#region Constructors
		/// <summary>
		/// Zoom is assigned last, through the interface setter, so InternalSetZoom runs with the
		/// min and max limits already set.
		/// </summary>
		public GraphControl()
		{
			InitializeComponent();
			this.grid = new GraphGrid();

			this.AutoScroll = true;
			this.DoubleBuffered=true;
			m_KeepFocusTopLeft=false;
			m_docSize = new SizeF(300f,200f);

			m_MinZoom=.01f;
			m_MaxZoom=50.0f;
			((IZoomable)this).Zoom=.75f;
		}
		#endregion
		protected virtual void OnSelectionChanged(ISelectedCollection sender, object[] objects)
		{
		}
		public CommandStack UndoStack
		{
			get
			{
				return m_UndoStack;
			}
			set
			{
				m_UndoStack = value;
			}
		}

		#region IZoomable 		
		/// <summary>
		/// "Home" selects DocumentHomeArea; any other name picks the first saved area with that
		/// name, and an unknown name or no saved areas leaves the view unchanged.
		/// </summary>
		void IZoomable.ZoomTo(string name)
		{
			if(name=="Home")
				((IZoomable)this).CurrentArea=this.DocumentHomeArea ;
			else if(m_areas != null)
			{
				foreach(ZoomArea area in m_areas.Areas)
				{
					if(area.Name == name)
					{
						((IZoomable)this).CurrentArea=area;
						break;
					}
				}
			}
		}
		/// <summary>
		/// Clamps first (with default limits 100 becomes 50 and 0.001 becomes 0.01), then resizes
		/// the scroll area before notifying species and ZoomChanged, so listeners see the new size.
		/// It does not move the scroll position; callers do that.
		/// </summary>
		protected void InternalSetZoom(float newzoom)
		{
			m_zoom=Math.Max(m_MinZoom,Math.Min(m_MaxZoom,newzoom));
			if(this.AutoScroll)
				UpdateScrollSize();
			if(m_shapetemplate != null)
				if(m_shapetemplate.species != null)
				{
					foreach(GraphSpecies gs in m_shapetemplate.species.species.Values)
					{
						// Species receive the clamped m_zoom, so they agree with the control.
						gs.OnZoomChanged(m_zoom);
					}
				}
			if(ZoomChanged!=null)
				ZoomChanged(this,EventArgs.Empty);
		}

		
		ZoomArea IZoomable.CurrentArea
		{
			get 
			{
				// The visible client rectangle converted to document units.
				return new ZoomArea(this.ControlToDoc( this.ClientRectangle));
			}
			set
			{
				// Fits the area by the smaller of the two axis ratios so all of it shows: a
				// 400x200 area in an 800x600 client gives ratios 2 and 3, so zoom 2, then its
				// top-left corner is scrolled to the client origin.
				RectangleF r=value.Rect;
				float zoomx=(float)this.ClientSize.Width/r.Width;
				float zoomy=(float)this.ClientSize.Height/r.Height;
				float newzoom=Math.Min(zoomx,zoomy);
				if(newzoom!=m_zoom)
					InternalSetZoom(newzoom);
				// AutoScrollPosition is set with positive offsets and read back as negative ones,
				// which is why ControlToDoc subtracts it. The zoom used here is the clamped one,
				// so the view may not match r exactly.
				this.AutoScrollPosition=new Point((int)Math.Round((double)r.X*m_zoom),(int)Math.Round((double)r.Y*m_zoom));
				this.Invalidate();
			}
		}

	
		/// <summary>
		/// Same fit-and-scroll as assigning CurrentArea.
		/// </summary>
		public void MakeVisible(RectangleF r)
		{
			((IZoomable)this).CurrentArea= new ZoomArea(r);
		}
		public event EventHandler ZoomChanged;

		float IZoomable.Zoom
		{
			get 
			{
				return m_zoom;
			}
			set
			{
				if(value!=m_zoom)
				{
					// Remembers the document point under the anchor (top-left or client center) so
					// it can be put back under the same pixel after the zoom changes.
					PointF oldcenter;
					if(m_KeepFocusTopLeft)
						oldcenter=ControlToDoc(PointF.Empty);
					else
						oldcenter=ControlToDoc(new PointF(this.ClientRectangle.Width/2f,this.ClientRectangle.Height/2f));
					InternalSetZoom(value);
					
					// Offset is the anchor point times the new zoom, minus half the client size in
					// the centered case, capped at the end of the scroll area. Example: center at
					// document (200,100), zoom 2, client 400x300 gives offset (200,50).
					if(m_KeepFocusTopLeft)
						AutoScrollPosition=new Point((int)Math.Round(Math.Min(oldcenter.X*m_zoom,AutoScrollMinSize.Width-this.ClientRectangle.Width )),(int)Math.Round(Math.Min(oldcenter.Y*m_zoom,AutoScrollMinSize.Height-this.ClientRectangle.Height)));
					else
						AutoScrollPosition=new Point((int)Math.Round(Math.Min(oldcenter.X*m_zoom-this.ClientRectangle.Width/2,AutoScrollMinSize.Width-this.ClientRectangle.Width )),(int)Math.Round(Math.Min(oldcenter.Y*m_zoom-this.ClientRectangle.Height/2,AutoScrollMinSize.Height-this.ClientRectangle.Height)));
					this.Invalidate();
				}
			}
		}
		
		NamedAreas IZoomable.NamedAreas
		{
			get 
			{
				if(m_areas == null)
					return null;
				return m_areas;
			}
			set
			{
				m_areas=value;
			}
		}

	
		/// <summary>
		/// Creates the area list on first save; areas are appended, and ZoomTo takes the first one
		/// whose name matches.
		/// </summary>
		void IZoomable.SaveArea(ZoomArea z)
		{
			if(m_areas == null)
				m_areas=new NamedAreas();
			m_areas.Add(z);

		}
		
		#endregion
		/// <summary>
		/// Document-to-control matrix: scale by zoom, then shift by the scroll position, which is
		/// zero or negative; the same mapping as DocToControl(PointF).
		/// </summary>
		public Matrix Transform
		{
			get{
				return new Matrix(m_zoom,0,0,m_zoom,AutoScrollPosition.X,AutoScrollPosition.Y);
			}
		}

		protected GraphGrid Grid
		{
			get
			{
				return grid;
			}
			set
			{
				this.grid = value;
			}
		}

		[
		Browsable(false),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
		]
		public GraphLayer Layer
		{
			get
			{
				return m_layer; 
			}
			set
			{
				// Handlers are detached from the old layer first so it no longer invalidates this
				// control or reports its selection here.
				if(m_layer!=null)
				{
					m_layer.AskInvalidate-=new GraphObject.AskInvalidateDelegate(OnAskLayerInvalidate); 
					m_layer.SelectionChanged-=new SelectionChangedDelegate(OnSelectionChanged); 
				}
				m_layer=value;
				if(m_layer!=null)
				{
					m_layer.AskInvalidate+=new GraphObject.AskInvalidateDelegate(OnAskLayerInvalidate); 
					m_layer.SelectionChanged+=new SelectionChangedDelegate(OnSelectionChanged); 
				}
					
				this.Invalidate ();
			}
		}

		/// <summary>
		/// Replaces the painted layer list and recomputes the scroll area; the active Layer stays
		/// as it is.
		/// </summary>
		public void SetLayer(GraphLayer[] AllLayer)
		{
			this.m_allLayer=AllLayer;
			UpdateScrollSize();
		}
		#region IInvalidatable
		Control IInvalidatable.Control
		{
			get{ return this; }
		}

		float IInvalidatable.Zoom
		{
			get {return m_zoom; }
		}
		#endregion

		#region OnPaint => DrawAnimated() overrides
		protected override void OnPaint(PaintEventArgs pe)
		{
			base.OnPaint (pe);
			try
			{
				pe.Graphics.SmoothingMode=SmoothingMode.AntiAlias;
				pe.Graphics.Transform=this.Transform;
				// Maps the clip rectangle from pixels back to document units with the inverse
				// transform, so layers draw only the exposed part; zoom 2 with scroll position
				// (-100,0) maps clip left 50 to document x 75.
				PointF[] fmp=new PointF[2];
				fmp[0]=pe.ClipRectangle.Location;
				fmp[1]=new PointF(pe.ClipRectangle.Right,pe.ClipRectangle.Bottom);
				pe.Graphics.TransformPoints(CoordinateSpace.World,CoordinateSpace.Device,fmp);
				RectangleF r=RectangleF.FromLTRB(fmp[0].X,fmp[0].Y,fmp[1].X,fmp[1].Y);

				Cursor.Hide();
				// The same state variable carries through the loop, so the active and transparent
				// bits are set and cleared again for each layer.
				DrawInfo.LevelState state = DrawInfo.LevelState.basic;
				if(this.NetworkMode)
					state|=DrawInfo.LevelState.networkmode ;
				if(m_allLayer != null)
				{
					foreach(GraphLayer layer in m_allLayer)
					{
						// Reference comparison: only the instance assigned to Layer is drawn
						// active.
						if(ReferenceEquals(layer,this.m_layer))
						{
							state|=DrawInfo.LevelState.active;
							state &= ~DrawInfo.LevelState.transparent;
						}
						else
						{
							state|=DrawInfo.LevelState.transparent;
							state &= ~DrawInfo.LevelState.active;
						}
						if(m_StrikeoutMode)
							state |= DrawInfo.LevelState.strikout ;

						layer.Draw(pe.Graphics,r,state,m_shapetemplate);
					}
				}
				pe.Graphics.ScaleTransform(1/m_zoom,1/m_zoom);
			
				pe.Graphics.TranslateTransform(AutoScrollPosition.X,AutoScrollPosition.Y);
			}
			catch(Exception exp)
			{
				// On any drawing error the transform is reset and the error message is drawn as
				// text instead of the graph.
				pe.Graphics.Transform=new Matrix();						
				pe.Graphics.DrawString(exp.Message,this.Font,Brushes.Black,AutoScrollPosition);
			}
			finally
			{
                // Runs after errors too, so each Cursor.Hide above is matched.
                Cursor.Show();
			}
		}

		/// <summary>
		/// Draws the animated objects straight onto a new Graphics of the control, outside the
		/// paint cycle, with the same transform as OnPaint and the animation state; the active
		/// layer's OnBeforeDraw runs before each object draws.
		/// </summary>
		protected virtual void DrawAnimated()
		{
			if(m_animated != null && !m_drawing)
			{
				m_drawing=true;
				Graphics g=null;
				try
				{
					g=this.CreateGraphics ();
					g.SmoothingMode=SmoothingMode.AntiAlias;
					g.Transform=this.Transform;
					DrawInfo.LevelState state = DrawInfo.LevelState.animation;
					if(this.NetworkMode)
						state|=DrawInfo.LevelState.networkmode ;
					if(m_StrikeoutMode)
						state |= DrawInfo.LevelState.strikout ;
					DrawInfo di=new DrawInfo(g, this.ClientRectangle,m_shapetemplate);
					di.m_DrawTick=this.m_drawtick;
					di.m_LevelState=state ;
					// Subclasses can adjust the shared DrawInfo before any object draws.
					StartAnimation(di);
					foreach(GraphObject go in this.m_animated)
					{
						di.m_object=go;
                        Layer.OnBeforeDraw(di);
						go.Draw(di);
					}
					g.Dispose();
				}
				finally
				{
					if(g!= null)
						g.Dispose();
					// Cleared in finally so an exception cannot leave the guard set and block
					// every later tick.
					m_drawing=false;
					m_drawtick+=1;
				}
			} 
		}
		#endregion

		public GraphObject HoverObject 
		{
			get{ return m_hoverobject;}
			set{ 
				// Only a change of reference fires MouseLeave on the old object and MouseEnter on
				// the new one; assigning the same object again does nothing.
				if(!ReferenceEquals(m_hoverobject,(GraphObject)value))
				{
					if(m_hoverobject!= null)
						m_hoverobject.MouseLeave(0);
					m_hoverobject=(GraphObject)value;
					if(m_hoverobject!= null)
						m_hoverobject.MouseEnter(0);
				}
			}
		}

		public ToolManager Manager
		{
			get{ return m_Manager; }
			set
			{
				// Unsubscribes from the old manager; for a new one the handler is added and
				// OnToolChanged is called at once, so the cursor matches the current tool.
				if(m_Manager!=null)
				{
					m_Manager.ToolChanged-= new ToolManager.ToolChangedDelegate(OnToolChanged);
				}
				m_Manager=value;
				if(m_Manager!=null)
				{
					m_Manager.ToolChanged+= new ToolManager.ToolChangedDelegate(OnToolChanged);
					OnToolChanged();
				}
			}
		}
		protected void OnToolChanged()
		{
			if(Manager != null && Manager.Current != null)
			{
				this.Cursor = Manager.Current.Cursor;				
			}
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			this.Focus();
			try
			{
				// Starts the current tool at the press point and keeps its ToolInfo for the moves
				// and release that follow. Errors go to the central error handler.
				if(m_Manager != null)
					toolInfo=m_Manager.Current.BeginTool(this,e.Location);
			}
			catch(Exception  exp)
			{
				Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(exp);
			}
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			// EndTool takes the info by ref so the tool can clear or replace it; on error it is
			// dropped. Whatever the outcome, the finally block switches back to the tool named
			// "ToolPointer".
			try
			{
				if(toolInfo != null)
					toolInfo.tool.EndTool(ref toolInfo,e.Location);
			}
			catch(Exception exp)
			{
				toolInfo=null;
				Central.Instance.Get<IErrorHandler>(Sole.ErrorHandler).ReportError(exp);
			}
			finally
			{	if(m_Manager != null)
					m_Manager.Current=m_Manager["ToolPointer"];
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			try
			{
				// While a tool is active, moves go to it; otherwise the current tool gets hover
				// moves. Exceptions here are dropped without a report.
				if(toolInfo != null)
					toolInfo.tool.MoveTool (toolInfo,e.Location);
				else if(m_Manager != null)
                {
                    m_Manager.Current.HoverTool(this, e.Location);
                }
            }
            catch(Exception)
            {
            }
		}

		#region Coordinate Conversions
		/// <summary>
		/// Sizes are only scaled, while points also get the scroll position added; at zoom 0.75
		/// size (300,200) becomes (225,150).
		/// </summary>
		public SizeF DocToControl(SizeF sz)
		{
			return new SizeF(sz.Width*m_zoom,sz.Height*m_zoom);
		}
		public PointF DocToControl(PointF pt)
		{
			return new PointF(pt.X *m_zoom  + AutoScrollPosition.X, pt.Y*m_zoom  + AutoScrollPosition.Y);
		}
		public Point DocToScreen(PointF pt)
		{
			return this.PointToScreen(Point.Round(DocToControl(pt)));
		}

		public RectangleF DocToControl(RectangleF rc)
		{
			return new RectangleF(DocToControl(rc.Location),DocToControl(rc.Size));
		}

		public SizeF ControlToDoc(SizeF sz)
		{
			return new SizeF(sz.Width/m_zoom,sz.Height/m_zoom);
		}

		public PointF ControlToDoc(PointF pt)
		{
			// Inverse of DocToControl(PointF): removes the scroll offset, then divides by the
			// zoom.
			return new PointF((pt.X-AutoScrollPosition.X)/m_zoom, (pt.Y-AutoScrollPosition.Y)/m_zoom );
		}

		public RectangleF ControlToDoc(RectangleF rc)
		{
			// Location goes through the point conversion and size through the size conversion, so
			// the scroll offset moves the rectangle without resizing it.
			return new RectangleF(ControlToDoc(rc.Location),ControlToDoc(rc.Size));
		}
		#endregion

		protected void OnAskLayerInvalidate(List<IInvalidatable> listener)
		{
			// Answers the layer's AskInvalidate by adding this control to the views to repaint.
			listener.Add(this);
		}

		#region Keyboard events

		/// <summary>
		/// Arrow keys act only with a non-empty selection. Plain arrows move it and Shift+arrows
		/// resize it by 3 pixels in document units (4 units at zoom 0.75). A handled key returns
		/// true so the base class does not also use it for focus navigation, and only non-empty
		/// records reach the undo stack.
		/// </summary>
		protected override bool ProcessDialogKey(Keys KeyCode)
		{
			if(!Layer.Selection.IsEmpty)
			{
				CommandRecord com;	
				if(Control.ModifierKeys == Keys.None)
				{
					com=new CommandRecord("MoveByKeyboard");
					if(KeyCode == Keys.Left)
					{
						Layer.Selection.Move(this.ControlToDoc(new SizeF(-3,0)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}
					if(KeyCode == Keys.Right)
					{
						Layer.Selection.Move(this.ControlToDoc(new SizeF(3,0)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}

					if(KeyCode == Keys.Up)
					{
						Layer.Selection.Move(this.ControlToDoc(new SizeF(0,-3)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}
					if(KeyCode == Keys.Down)
					{
						Layer.Selection.Move(this.ControlToDoc(new SizeF(0,3)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}
				}
				else if(Control.ModifierKeys == Keys.Shift)
				{
					com=new CommandRecord("SizeByKeyboard");
					// This flag combination equals Keys.Left | Keys.Shift (1|4|32 is 37, the Left
					// code); the next three equal Shift with Right, Up and Down in the same way.
					if(KeyCode == (Keys.LButton | Keys.MButton | Keys.Space | Keys.Shift))
					{
						Layer.Selection.Grow(this.ControlToDoc(new SizeF(-3,0)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}
					if(KeyCode == (Keys.LButton | Keys.RButton | Keys.MButton | Keys.Space | Keys.Shift))
					{
						Layer.Selection.Grow(this.ControlToDoc(new SizeF(3,0)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}

					if(KeyCode == (Keys.RButton | Keys.MButton | Keys.Space | Keys.Shift))
					{
						Layer.Selection.Grow(this.ControlToDoc(new SizeF(0,-3)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}
					if(KeyCode == (Keys.Back | Keys.Space | Keys.Shift))
					{
						Layer.Selection.Grow(this.ControlToDoc(new SizeF(0,3)), this.m_docSize, com);
						if(! com.IsEmpty)		
							this.UndoStack.AddCommand(com);
						return true;
					}


				}

			}
			return base.ProcessDialogKey (KeyCode);
		}
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// Delete removes the selection through EditDelete and marks the key handled, so the
			// base handler is skipped.
			if(e.KeyCode == Keys.Delete)
			{
				EditDelete(null,null);
				e.Handled=true;
			}
			if(!e.Handled)
				base.OnKeyDown (e);
		}
		#endregion
		protected void UpdateScrollSize()
		{
			if(m_FixedSize)
            {
				this.AutoScrollMinSize=Size.Ceiling(this.DocToControl(m_docSize)); 
            }
			else
			{
				// The document rectangle is unioned with all layer bounds and given a 100-unit
				// margin right and below: a 300x200 document with nothing outside it gives 400x300
				// units, which is 300x225 pixels at zoom 0.75. Fixed size rounds up, this case
				// rounds to nearest.
				RectangleF maxrect=new RectangleF(PointF.Empty,m_docSize);
				if(m_allLayer != null)
				{
					foreach(GraphLayer l in m_allLayer)
					{
						maxrect=RectangleF.Union(maxrect,l.BoundingRectangle);
					}
				}
				this.AutoScrollMinSize=Size.Round( this.DocToControl(new SizeF(maxrect.Right +100 ,maxrect.Bottom +100))); 
			}
		}

		protected override void OnEnter(EventArgs e)
		{
			base.OnEnter (e);
			// Gaining focus makes this control the target of the shared zoom agent, so zoom
			// commands reach the focused view.
			if(m_ZoomAgent!= null)
				m_ZoomAgent.ZoomTarget=this;
		}

		ZoomAgent IZoomable.Agent
		{
			get
			{
				return m_ZoomAgent;	
			}
			set
			{
				this.m_ZoomAgent=value;
			}
		}

		public bool NetworkMode
		{
			get {return m_NetworkMode; }
			set{ m_NetworkMode=value; }
		}

		public bool AnimationMode
		{
			get	{ return m_AnimationMode;	}
			set
			{
				// Turning on rebuilds the animated list, resets the tick and starts the 66 ms
				// timer (about 15 frames a second). Setting true while already on restarts in the
				// same way; setting false while off does nothing.
				if (m_AnimationMode != value)
				{
					m_AnimationMode = value;

					if (m_AnimationMode)
					{
						UpdateAnimatedObjects();

						m_drawtick = 0;
						this.timer1.Interval = 66;
						this.timer1.Start();
					}
					else
					{
						this.timer1.Stop();
					}
				}
				else
				{
					if (!value) return;

					this.timer1.Stop();

					UpdateAnimatedObjects();

					m_drawtick = 0;
					this.timer1.Interval = 66;
					this.timer1.Start();
				}
			}
		}

		public bool StrikeoutMode
		{
			get{ return m_StrikeoutMode; }
			set{ m_StrikeoutMode=value; }
		}

		protected virtual void UpdateAnimatedObjects()
		{}

		private void timer1_Tick(object sender, System.EventArgs e)
		{
			// Errors from a frame are dropped so the timer keeps ticking.
			try
			{
				DrawAnimated();
			}
			catch(Exception )
            { }
		}

		protected virtual void StartAnimation(DrawInfo di)
		{
		}

		#region Convenience Function 
		protected void AlignObjectsLeft(object sender,EventArgs e)
		{
			// Each align and size action collects its changes in a new CommandRecord and pushes it
			// to the undo stack without checking whether it is empty.
			CommandRecord com= new CommandRecord("AlignLeft");
			this.Layer.Selection.AlignObjectsLeft(com);
			this.UndoStack.AddCommand(com);

		}

		protected void AlignObjectsRight(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("AlignRight");
			this.Layer.Selection.AlignObjectsRight(com);
			this.UndoStack.AddCommand(com);
		}

		protected void AlignObjectsTop(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("AlignTop");
			this.Layer.Selection.AlignObjectsTop(com);
			this.UndoStack.AddCommand(com);
		}
		protected void AlignObjectsBottom(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("AlignBottom");
			this.Layer.Selection.AlignObjectsBottom(com);
			this.UndoStack.AddCommand(com);

		}

		protected void AlignObjectsCenter(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("AlignCenter");
			this.Layer.Selection.AlignObjectsCenter(com);
			this.UndoStack.AddCommand(com);

		}
		protected void AlignObjectsMiddle(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("AlignMiddle");
			this.Layer.Selection.AlignObjectsMiddle(com);
			this.UndoStack.AddCommand(com);

		}
		
		protected void MakeSameHeight(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("MakeSameHeight");
			this.Layer.Selection.MakeSameHeight(com);
			this.UndoStack.AddCommand(com);
		}
		protected void MakeSameWidth(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("MakeSameWidth");
			this.Layer.Selection.MakeSameWidth(com);
			this.UndoStack.AddCommand(com);
		}
		protected void MakeSameSize(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("MakeSameSize");
			this.Layer.Selection.MakeSameSize(com);
			this.UndoStack.AddCommand(com);

		}		
		protected void MakeHSpacingEqual(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("HSpacingEqual");
			// The spacing step is 3 pixels converted to document units, so the change looks the
			// same size at any zoom.
			Layer.Selection.MakeHSpacingEqual(com,ControlToDoc(new SizeF(3,3)).Width);
			UndoStack.AddCommand(com);

		}
		protected void MakeHSpacingMore(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("HSpacingMore");
			Layer.Selection.MakeHSpacingMore(com,ControlToDoc(new SizeF(3,3)).Width);
			this.UndoStack.AddCommand(com);

		}
		protected void MakeHSpacingLess(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("HSpacingLess");
			Layer.Selection.MakeHSpacingLess(com,ControlToDoc(new SizeF(3,3)).Width);
			this.UndoStack.AddCommand(com);
		}
		protected void MakeVSpacingEqual(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("VSpacingEqual");
			Layer.Selection.MakeVSpacingEqual(com,ControlToDoc(new SizeF(3,3)).Height);
			UndoStack.AddCommand(com);
		}
		protected void MakeVSpacingMore(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("VSpacingMore");
			Layer.Selection.MakeVSpacingMore(com,ControlToDoc(new SizeF(3,3)).Height);
			this.UndoStack.AddCommand(com);
		}
		protected void MakeVSpacingLess(object sender,EventArgs e)
		{
			CommandRecord com= new CommandRecord("VSpacingLess");
			Layer.Selection.MakeVSpacingLess(com,ControlToDoc(new SizeF(3,3)).Height);
			this.UndoStack.AddCommand(com);
		}
		#endregion

		#region Clipboard
		protected void EditCopy(object sender,EventArgs e)
		{
			// Puts two formats on the clipboard: a bitmap of the visible client area, made by
			// running OnPaint into an image, and the selected objects through GraphClipboard.
			DataObject data=new DataObject();

			Image image=new System.Drawing.Bitmap(this.ClientSize.Width,this.ClientSize.Height);
			Graphics imagegraphics= Graphics.FromImage(image);
			this.OnPaint(new PaintEventArgs(imagegraphics,this.ClientRectangle ));
			imagegraphics.Dispose();
			data.SetImage(image);
			GraphClipboard gc=new GraphClipboard(this.Layer.SelectedObjects);
			gc.ToClipboard(data);

			Clipboard.Clear();
			Clipboard.SetDataObject(data);
		}

		public void DoPaint(PaintEventArgs pe)
		{
			// Lets outside code render the graph into a Graphics supplied by the caller.
			OnPaint(pe);
		}

		protected void EditPaste(object sender,EventArgs e)
		{
		}

		protected void EditCut(object sender,EventArgs e)
		{
			// Copies first, then deletes the selection under the undo name "Cut".
			EditCopy(sender,e);
			this.EditDelete("Cut");
		}

		protected void EditDelete(object sender,EventArgs e)
		{
			EditDelete("Delete");
		}

		protected void EditDelete(string commandname)
		{
			// The layer removes the selection before the record is built, so the record is added
			// with AddExecutedCommand. Each removed node or edge gets a delete command for its
			// list, and an empty deletion leaves the undo stack untouched.
			List<GraphObject> goc=this.Layer.DeleteSelection();
			if(goc.Count>0)
			{
				CommandRecord com=new CommandRecord(commandname,true);
				foreach(GraphObject go in goc)
				{
					if(go is NodeObj)
						com.AddCommand(new ObjectDeleteCommand<NodeObj>(Layer.NodeList,(NodeObj)go));

					if(go is EdgeObj)
						com.AddCommand(new ObjectDeleteCommand<EdgeObj>(this.Layer.EdgeList,(EdgeObj)go));
				}
				this.UndoStack.AddExecutedCommand(com);
			}

		}

		protected void CopyFormat(object sender,EventArgs e)
		{
		}
		#endregion

		public ToolTip ToolTip {
			get{ return toolTip1; }
		}

		public float MinZoom
		{
			// Changing a limit does not clamp the current zoom again; it applies from the next
			// zoom change.
			get{ return m_MinZoom; }
			set{ m_MinZoom=value; }
		}

		public float MaxZoom
		{
			get{ return m_MaxZoom; }
			set{ m_MaxZoom=value; }
		}

 #region Component Designer generated code
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Disposing the container also disposes the timer and tooltip created in
				// InitializeComponent.
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// The timer is created stopped; only the AnimationMode setter starts and stops it.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.timer1 = new System.Windows.Forms.Timer(this.components);
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.SuspendLayout();
			// 
			// timer1
			// 
			this.timer1.Interval = 66;
			this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
			// 
			// GraphControl
			// 
			this.AutoScroll = true;
			this.ResumeLayout(false);

		}
		#endregion

	}
}
