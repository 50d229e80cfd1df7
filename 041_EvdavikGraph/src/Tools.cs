/*
 * Defines the Tool base class and the concrete tools that turn mouse gestures on a GraphControl
 * into graph edits. A gesture starts with BeginTool, which returns a ToolInfo holding the drag
 * state, or null to ignore the drag. MoveTool is then called with that info, and EndTool commits
 * the edit to the manager's undo stack and clears the caller's info through its ref parameter. The
 * rectangle and line tools draw rubber bands with reversible frames in screen coordinates, so
 * every frame drawn must be drawn again in the same place to erase it. PointerTool selects, moves
 * and reconnects objects, RectTool inserts nodes, ZoomTool sets the visible area and LineTool
 * inserts edges between permitted anchors.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Evdavik.Undo;
using Evdavik.Basics;
using Evdavik.Commands;

namespace Evdavik.Graph
{
    #region ToolInfo
	/// <summary>
	/// A plain segment in document coordinates, shown while an edge end is dragged.
	/// </summary>
	public class LineDragObject:IDrawable
	{
		public PointF start;
		public PointF end;

        public void Draw(Evdavik.Graph.DrawInfo di)
        {
            di.m_graphics.DrawLine(Pens.Black, start, end);
        }

        public RectangleF Rectangle
        {
            get{return RectangleF.FromLTRB(start.X,start.Y,end.X,end.Y);}
        }


        public GraphicsPath Path {
            get{
                GraphicsPath path=new GraphicsPath();
                path.AddLine(start,end);
                // Widening with a 3-unit pen turns the zero-width line into a band, so the path
                // encloses an area around the segment.
                using(Pen pen=new Pen(Color.Black,3))
                    path.Widen(pen);
                return path;
            }
        }

	}

	/// <summary>
	/// Keeps the last frame drawn, in screen coordinates, so that it can be erased.
	/// </summary>
	public class ToolRectInfo:ToolInfo
	{
		protected Rectangle DrawLast;

		public ToolRectInfo(Tool tool,GraphControl control,Point DocumentDragStart):base(tool,control,DocumentDragStart)
		{
			DrawLast=Rectangle.Empty;
		}

		public void DrawReversible(Graphics g,Point e)
		{
			// Reversible frames invert the screen, so redrawing the previous frame erases it
			// before the new one is drawn. Rectangle.IsEmpty is true only when location and size
			// are all zero, so in practice this test skips just the initial Rectangle.Empty.
			if(!DrawLast.IsEmpty)
				ControlPaint.DrawReversibleFrame(DrawLast,Color.White,FrameStyle.Dashed);	
			// The width or height goes negative when the pointer is left of or above the start.
			// For example, start (100,100) and pointer (60,80) give width -40 and height -20.
			DrawLast= Rectangle.FromLTRB(DragStart.X,DragStart.Y,e.X,e.Y);
			if(!DrawLast.IsEmpty)
        		ControlPaint.DrawReversibleFrame(DrawLast,Color.White,FrameStyle.Dashed);		
		}

		public void RemoveLast(Graphics g)
		{
			if(!DrawLast.IsEmpty)
				ControlPaint.DrawReversibleFrame(DrawLast,Color.White,FrameStyle.Dashed);		
		}

		/// <summary>
		/// Normalises the frame to a positive size. For example, DrawLast (100,100,-40,-20) yields
		/// (60,80,40,20).
		/// </summary>
		public Rectangle Last
		{
			get{return new Rectangle(Math.Min(DrawLast.Left,DrawLast.Left+DrawLast.Width),
									Math.Min(DrawLast.Top,DrawLast.Top+DrawLast.Height),
									Math.Abs(DrawLast.Width),
									Math.Abs(DrawLast.Height)
										);}
		}
	}


	public class ToolLineInfo:ToolInfo
	{
		protected Point dragEndLast;
		public AnchorPoint m_start;

		public ToolLineInfo(Tool tool,GraphControl control,AnchorPoint start):base(tool,control,new Point())
		{
		    m_start = start;
			// The line starts at the anchor's spot converted to screen coordinates, not at the
			// click point. This overwrites the empty Point given to the base constructor.
			DragStart=control.DocToScreen(m_start.Spot);
			dragEndLast = DragStart;
		}

		public void DrawReversibleLine(Graphics g,Point ptEnd)
		{
			// Erase-then-draw as in ToolRectInfo. A zero-length line is skipped both when drawing
			// and when erasing, so the two stay paired.
			if(DragStart!=dragEndLast)
				ControlPaint.DrawReversibleLine(DragStart,dragEndLast,Color.White);		
			dragEndLast = ptEnd;
			if(DragStart!=dragEndLast)
				ControlPaint.DrawReversibleLine(DragStart,dragEndLast,Color.White);		
		}

		public void RemoveLast(Graphics g)
		{
			if(DragStart!=dragEndLast)
				ControlPaint.DrawReversibleLine(DragStart,dragEndLast,Color.White);		
		}
	}
    #endregion
    #region Tools
	public abstract class Tool
	{
		protected string m_CursorResource;
		protected Cursor m_Cursor;

		protected string m_name;

		protected ToolManager m_manager;

		/// <summary>
		/// Bit mask of the levels at which the tool is hidden. The two-argument constructor leaves
		/// it 0, which means the tool is never hidden.
		/// </summary>
		protected int m_HideInLevel;

		public abstract ToolInfo BeginTool(GraphControl c,Point dragStart);
		public abstract void MoveTool(ToolInfo info,Point drag);
		public abstract void EndTool(ref ToolInfo info,Point drag);


		public Tool(ToolManager manager,string name)
		{
			m_name = name;
			m_manager = manager;
		}

		public Tool(ToolManager manager,string name,int HideInLevel)
		{
			m_name = name;
			m_manager = manager;
			m_HideInLevel = HideInLevel;
		}

		[System.ComponentModel.Browsable(false)]
		public string Name{get{return m_name;}}

		public bool HideInLevel(int level)
		{
			// For example, mask 6 (binary 110) at level 1 gives 6&2, which is not 0, so the tool
			// is hidden. At level 0 it is shown. C# masks an int shift count to 5 bits, so level
			// 32 acts like level 0.
			return (m_HideInLevel&(1<<level))!=0;
		}

		public Cursor Cursor
		{
			get
			{
				// The cursor is loaded lazily from a resource found relative to ToolManager's
				// type. Tools that set m_Cursor in their constructor never load one.
				if(m_Cursor==null)
					m_Cursor=new Cursor(typeof(ToolManager),m_CursorResource);
				return m_Cursor;
			}
		}

		protected void OnActivateHandler(object sender,EventArgs e)
		{
			// Goes through Current's setter, so the previous tool is reset and the check marks are
			// updated.
			m_manager.Current = this;
		}

		public EventHandler ActivateHandler()
		{
			return new EventHandler(OnActivateHandler);
		}

		public virtual void HoverTool(GraphControl c,Point drag)
		{
		}

		public virtual void ResetTool()
		{
		}
	}


	public class PointerTool:Tool
	{
        /// <summary>
        /// Passed to AppendixHover handlers, which fill in tip and showtip. HoverTool reads them
        /// back after the event.
        /// </summary>
        public class AppendixToolTip
        {
            public NodeObj node;
            public NodeAppendix appendix;
            public string tip;
            public bool showtip;
            public AppendixToolTip(NodeObj node, NodeAppendix appendix)
            {
                this.node = node;
                this.appendix = appendix;
            }
        }

        public delegate void AppendixClickedHandler(NodeObj node,NodeAppendix appendix);
        public event AppendixClickedHandler AppendixClicked;
        
        public delegate void AppendixHooverHandler(AppendixToolTip att);
        public event AppendixHooverHandler AppendixHover;


        public PointerTool(ToolManager manager,string name):base(manager,name)
		{
			m_CursorResource=string.Empty;
			m_Cursor=Cursors.Arrow;
		}

		/// <summary>
		/// Assigning null through the properties hides any markers still showing.
		/// </summary>
		public override void ResetTool()
		{
			VisibleAnchor = null;
			VisibleLine = null;
		}

		public override ToolInfo BeginTool(GraphControl c,Point dragStart)
		{
            if (c.Layer == null)
                return null;
			// Only fill, appendix and drag areas are hit-tested. Anchors are left to the line
			// tools.
			HitTestInfo hti=new HitTestInfo(c.ControlToDoc(dragStart),c.Transform,
				HitAreas.FillArea|HitAreas.Appendix|HitAreas.Drag,0);
			c.Layer.HitTest(hti);
			if(hti.ResultCount>0)
			{
				hti.Sort();
				NodeAppendix appendix=null;
				GraphObject result=hti.Results[0].Result;
				HitAreas area=hti.Results[0].Area;
                // The event fires before selection and regardless of modifier keys. The appendix
                // is recorded only when a handler is attached; without one, the hit is handled as
                // a plain node drag.
                if ((area & HitAreas.Appendix) != 0 && AppendixClicked!=null)
                {
                    appendix = ((NodeObj)result).Appendixes[hti.Results[0].Param];
                    AppendixClicked((NodeObj)result, appendix);
                }
				// Shift toggles the selection and starts no drag. Any other modifier combination
				// neither selects nor drags.
				if(Control.ModifierKeys==Keys.Shift)
					c.Layer.Select(result,SelectMode.toggle);
				else if(Control.ModifierKeys==Keys.None)
				{
					c.Layer.Select(result,SelectMode.replace);
					// Any node hit starts a drag. Other objects drag only when an appendix or drag
					// area was hit; otherwise they are just selected.
					if(result is NodeObj || (area&(HitAreas.Appendix|HitAreas.Drag))!=0)
					{
						// Capture keeps mouse messages coming while the pointer is outside the
						// control.
						c.Capture=true;
						DragInfo info;
						if(result is NodeObj)
						{
							info=new NodeDragInfo(this,c,dragStart,result as NodeObj);
							((NodeDragInfo)info).appendix=appendix;
						}
						else
							info=new DragInfo(this,c,dragStart,result);
						info.HandleIndex=hti.Results[0].Param;
						if(result is NodeObj)
							info.commands = (result as NodeObj).DragCommands();
						if(result is EdgeObj)
						{
							EdgeObj e=(EdgeObj)result;
							// Edge end handles get no commands. Instead, a preview line is shown
							// and EndTool later reconnects the edge.
							if(!e.IsEndHandle((hti.Results[0].Param)))
								info.commands=e.DragCommands();
							else
							{
								 LineDragObject ldo =new LineDragObject();
								 // The preview runs from the fixed end to the dragged end. When
								 // dragging the target (Param 2), start is the source spot and end
								 // is the target spot; when dragging the source (Param 0), the two
								 // are reversed.
								 ldo.start=(hti.Results[0].Param==2?
								 	            e.SourceAnchorPoint:
								 	            e.TargetAnchorPoint
								 	            ).Spot;
								  ldo.end=(hti.Results[0].Param==0?
								 	            e.SourceAnchorPoint:
								 	            e.TargetAnchorPoint
								 	            ).Spot;
								VisibleLine=new VisibleDragLine(ldo,c);
								c.Invalidate();
							}
						}
						return info;
					}
				}
			}
			else
			{
				c.Layer.UnSelectAll(true);
			}
			return null;
		}

		public override void MoveTool(ToolInfo info,Point drag)
		{
			DragInfo di=(DragInfo)info;
			if(di.DragObject is NodeObj)
			{
				// While an appendix is held the node stays put; EndTool decides what happens to
				// the appendix.
				if(((NodeDragInfo)info).appendix==null)
				{
    				NodeObj n=(NodeObj)di.DragObject;
				    // Moves by the increment since the last call, converted to document units. For
				    // example, DragLast (10,10) and drag (14,7) give a delta of (4,-3).
				    n.Drag(di.HandleIndex,
    				   info.control.ControlToDoc(new SizeF(drag.X-di.DragLast.X,drag.Y-di.DragLast.Y)),info.control);
    				((NodeDragInfo)info).ModifyBounds(n.AbsoluteRectangle);
				}
			}
			else if(di.DragObject is EdgeObj)
			{
				EdgeObj e=(EdgeObj)di.DragObject;
				if(e.IsEndHandle(di.HandleIndex))
				{
					HitTestInfo hti=new HitTestInfo(info.control.ControlToDoc(drag),info.control.Transform,HitAreas.Anchor,0);
					info.control.Layer.HitTest(hti);
					if(hti.ResultCount>0)
					{
						// Looks for the LineTool of the edge's species to reuse its connection
						// rules. If several match the last one wins; if none matches, no anchor is
						// offered.
						LineTool resTool=null;
						foreach(Tool tool in m_manager)
							if(tool is LineTool && (tool as LineTool).SpeciesName ==e.SpeciesName)
								resTool = tool as LineTool;
						if(resTool!=null)
							for(int i=0;i<hti.ResultCount;i++)
					{
						GraphObject src;
						GraphObject trg;
						// For handle 0 the hit object becomes the new source and the target is
						// kept; otherwise the hit object becomes the new target.
						if(di.HandleIndex==0)
						{
							src=hti.Results[i].Result;
							trg=e.Target;
						}
						else
						{
							trg=hti.Results[i].Result;
							src=e.Source;
						}
						if(src!=null && resTool.CanConnect(src,trg))
						{
							// The first acceptable anchor is marked, and EndTool reconnects the
							// edge to it.
							VisibleAnchor = 
									new VisibleAnchorPoint(new AnchorPoint(hti.Results[i]),info.control);
							break;
						}
						else
							VisibleAnchor = null;
					}
					}
					else
					{
						VisibleAnchor = null;
					}
					// VisibleLine exists here because BeginTool created it for end-handle drags.
					VisibleLine.MoveEnd(info.control.ControlToDoc(drag));
				}
				else
    				e.Drag(info.control.ControlToDoc(new SizeF(drag.X-di.DragLast.X,drag.Y-di.DragLast.Y)),di.HandleIndex);
			}
			di.DragLast=drag;
		}

		public override void HoverTool(GraphControl c,Point drag)
		{
            if (c.Layer != null)
            {
                HitTestInfo info = new HitTestInfo(c.ControlToDoc(drag), c.Transform,
                    HitAreas.FillArea | HitAreas.Appendix | HitAreas.Drag, 0);
                c.Layer.HitTest(info);
                // Nothing is under the pointer: clear the hover object, restore the current tool's
                // cursor and hide the tooltip.
                if (info.ResultCount == 0)
                {
                    c.HoverObject = null;
                    c.Cursor = m_manager.Current.Cursor;
                    c.ToolTip.Active = false;
                    return;
                }
                info.Sort();
                if ((info.Results[0].Area & HitAreas.Appendix) != 0)
                {
                    if (AppendixHover != null)
                    {
                        NodeObj n = (NodeObj)info.Results[0].Result;
                        AppendixToolTip att = new AppendixToolTip(n, n.Appendixes[info.Results[0].Param]);
                        AppendixHover(att);
                        // The assignment inside the condition sets Active from showtip. The tip
                        // appears 20 pixels below the pointer only when showtip is true.
                        if (c.ToolTip.Active = att.showtip)
                            c.ToolTip.Show(att.tip, c, new Point(drag.X, drag.Y + 20));
                    }
                }
                else
                {
                    c.ToolTip.Active = false;
                    c.HoverObject = info.Results[0].Result;
                    // A hit result may carry its own cursor; otherwise the pointer tool's arrow is
                    // used.
                    if (info.Results[0].Cursor == null)
                        c.Cursor = Cursor;
                    else
                        c.Cursor = info.Results[0].Cursor;
                }
            }
        }

		public override void EndTool(ref ToolInfo info,Point drag)
		{
			info.control.Capture=false;
			DragInfo di=(DragInfo)info;
			bool appendixDelete=false;
			// Releasing more than 80 pixels from the press point removes the appendix. For
			// example, dx 60 and dy 60 give about 84.9, which removes it. In either case nothing
			// is moved and no undo record is made.
			if(di is NodeDragInfo && ((NodeDragInfo)di).appendix!=null)
			{
				appendixDelete=true;
				int dx=drag.X-info.DragStart.X;
				int dy=drag.Y-info.DragStart.Y;
				if(Math.Sqrt(dx*dx+dy*dy)>80)
				{
				    ((NodeObj)di.DragObject).RemoveAppendix(((NodeDragInfo)di).appendix);
					info.control.Invalidate();
				}
			}

			if(!appendixDelete)
			{
				if(di.commands!=null)
				{
					// Only node drags and drags of edge handle 1 are recorded. Edge end handles
					// have no commands and take the else branch.
					if(di.DragObject is NodeObj || 
						(di.DragObject is EdgeObj && di.HandleIndex==1))
					{
						CommandRecord cmd=new CommandRecord("Drag",true);
						foreach(TargetedCommand tc in di.commands)
						{
							// The drag already applied the changes. InitFromExecuted prepares each
							// command from that executed state, and commands returning false are
							// left out, so the record goes through AddExecutedCommand.
							if(tc.InitFromExecuted())
								cmd.AddCommand(tc);
						}
						if(!cmd.IsEmpty)
							m_manager.undo.AddExecutedCommand(cmd);
					}
				}
				else
				{
					// The edge is reconnected only if a valid anchor is shown at release;
					// releasing elsewhere leaves it unchanged.
					if(di.DragObject is EdgeObj && VisibleAnchor!=null)
					{
						CommandRecord cr=new CommandRecord("Drag");
						EdgeObj e=(EdgeObj)di.DragObject;
						if(di.HandleIndex==0)
						{
							// Only changed values become ValueCommands, so dropping on the same
							// anchor leaves the record empty and nothing is added.
							if(VisibleAnchor.Point.grph as NodeObj !=e.Source)
								cr.AddCommand(new ValueCommand<GraphObject>(
												e,"Source",e.Source,VisibleAnchor.Point.grph));
							if(VisibleAnchor.Point.anchor!=e.SourceAnchor)
								cr.AddCommand(new ValueCommand<int>(
												e,"SourceAnchor",e.SourceAnchor,VisibleAnchor.Point.anchor));
						}
						if(di.HandleIndex==2)
						{
							if(VisibleAnchor.Point.grph!=e.Target)
								cr.AddCommand(new ValueCommand<GraphObject>(
												e,"Target",e.Target,VisibleAnchor.Point.grph));
							if(VisibleAnchor.Point.anchor!=e.TargetAnchor)
								cr.AddCommand(new ValueCommand<int>(
												e,"TargetAnchor",e.TargetAnchor,VisibleAnchor.Point.anchor));
						}
						if(!cr.IsEmpty)
							m_manager.undo.AddCommand(cr);
						di.control.Invalidate();
					}
				}
			}
			// Clearing the markers and the caller's info ends the gesture.
			VisibleLine = null;
			VisibleAnchor = null;
			info = null;
		}

		/// <summary>
		/// The setter hides the old marker and shows the new one. It does not compare them, so
		/// assigning the same marker hides it and shows it again.
		/// </summary>
		protected VisibleAnchorPoint VisibleAnchor
		{
			get{return m_VisibleAnchor;}
			set{
				if(m_VisibleAnchor!=null)
					m_VisibleAnchor.Hide();
				m_VisibleAnchor=value;
				if(m_VisibleAnchor!=null)
					m_VisibleAnchor.Show();
				}
		}

		protected VisibleDragLine VisibleLine
		{
			get{return m_VisibleLine;}
			set{
				if(m_VisibleLine!=null)
					m_VisibleLine.Hide();
				m_VisibleLine=value;
				if(m_VisibleLine!=null)
					m_VisibleLine.Show();
				}
		}

		private VisibleAnchorPoint m_VisibleAnchor;
		private VisibleDragLine m_VisibleLine;
	}


	public class RectTool:SpeciesBasedTool
	{
		public RectTool(ToolManager manager,string name,string SpeciesName): base(manager,name,SpeciesName)
		{
			m_CursorResource="Cursors.RECT.CUR";
		}

		public RectTool(ToolManager manager,string name,string SpeciesName,int HideInLevel):this(manager,name,SpeciesName)
		{
			m_HideInLevel=HideInLevel;
		}

		public override ToolInfo BeginTool(GraphControl c,Point dragStart)
		{
			c.Capture=true;
			// The drag start is stored in screen coordinates because the reversible frame is drawn
			// in screen space.
			return new ToolRectInfo(this,c,c.PointToScreen(dragStart));
		}

		public override void MoveTool(ToolInfo info,Point drag)
		{
			drag=info.control.PointToScreen(drag);
			Graphics g=info.control.CreateGraphics();
			((ToolRectInfo)info).DrawReversible(g,drag);
			g.Dispose();
		}
		public override void EndTool(ref ToolInfo info,Point drag)
		{
			ToolRectInfo rectInfo=(ToolRectInfo)info;
			Rectangle sizeLast=rectInfo.Last;
			// A click without movement leaves Last all zero, so the node is placed at the click
			// point with zero size.
			if(sizeLast.IsEmpty)
				sizeLast.Location=rectInfo.DragStart;
			info.control.Capture=false;
			// The caller's info is cleared here, while rectInfo keeps the reference for the rest
			// of the method.
			info = null;
			Graphics g=rectInfo.control.CreateGraphics();
			rectInfo.RemoveLast(g);
			g.Dispose();
			// The screen corner is converted back to client and then to document coordinates.
			Point start = rectInfo.control.PointToClient(sizeLast.Location);
			NodeObj node=new NodeObj(((ISpeciesProvider)m_manager.Template.species)[m_SpeciesName]);
			// A member the data configuration marks DefaultCreate gets an empty value of its own, so
			// the property pane edits the node's value rather than one it made for a null.
			foreach(Evdavik.Properties.PropertyValueTemplate pvt in node.Template.GetTemplates())
				if(pvt.GetAttribute<bool>(Evdavik.Algebra.Attributes.AttributeRegister<Evdavik.Properties.Prop>.IDOf<bool>("DefaultCreate")))
					node.SetObject(pvt.Name, Activator.CreateInstance(pvt.DataType));

			node.Location=rectInfo.control.ControlToDoc(start);
			node.Size = rectInfo.control.ControlToDoc(sizeLast.Size);
			int deepness=node.Styles.Deepness;
			NodeObj after=null;

            // If the last node is deeper than the new one, the scan walks back past the trailing
            // run of deeper nodes, and after becomes the first node of that run. For example, with
            // depths [1,3,5] and a new depth of 2, after is the node of depth 3. Otherwise after
            // stays null.
            GraphObjectList<NodeObj> nl = rectInfo.control.Layer.NodeList;
			if(nl.Count>0)
			{
				if(nl[nl.Count-1].Styles.Deepness>deepness)
				{
					int i=nl.Count-2;
					while(i>=0 && nl[i].Styles.Deepness>deepness)
						i--;
					if(i==-1)
						after = nl[0];
					else
						after=nl[i+1];
				}
			}

			// The insert goes through the undo stack under a name labelled with the species.
			m_manager.undo.AddCommand(new CommandName("InsertNode",new SpeciesLabel(m_manager.Template,m_SpeciesName)),
				new ObjectInsertCommand<NodeObj>(nl,node,after)
				);
			rectInfo.control.Layer.Select(node);
		}
	}

	public class ZoomTool:Tool
	{
		
		public ZoomTool(ToolManager manager,string name) : base(manager,name)
		{
			m_CursorResource="Cursors.ZOOM.CUR";
		}

		public override ToolInfo BeginTool(GraphControl c,Point dragStart)
		{
			c.Capture=true;
			return new ToolRectInfo(this,c,c.PointToScreen(dragStart));
		}

		public override void MoveTool(ToolInfo info,Point drag)
		{
			drag=info.control.PointToScreen(drag);
			Graphics g=info.control.CreateGraphics();
			((ToolRectInfo)info).DrawReversible(g,drag);
			g.Dispose();
		}
		public override void EndTool(ref ToolInfo info,Point drag)
		{
			ToolRectInfo rectInfo=(ToolRectInfo)info;
			Rectangle sizeLast=rectInfo.Last;
			info.control.Capture=false;
			Graphics g=info.control.CreateGraphics();
			rectInfo.RemoveLast(g);
			g.Dispose();
			Point start = info.control.PointToClient(sizeLast.Location);
			// The zoom changes only when the frame has a positive width and height, so a click or
			// a straight-line drag leaves it unchanged.
			if(sizeLast.Width>0 && sizeLast.Height>0)
				((IZoomable)info.control).CurrentArea = new ZoomArea(info.control.ControlToDoc(new RectangleF(start,sizeLast.Size)));
			info = null;
		}

	}	

	public abstract class SpeciesBasedTool:Tool
	{
		protected string m_SpeciesName;

		public SpeciesBasedTool(ToolManager manager,string name,string SpeciesName):base(manager,name) 
		{
			m_SpeciesName=SpeciesName;
		}

		public string SpeciesName{get{return m_SpeciesName;}}
	}

	public class LineTool:SpeciesBasedTool
	{
		/// <summary>
		/// Species names at which an edge may start or end, compared case-insensitively. Null
		/// allows none.
		/// </summary>
		protected string[] m_CanStartAt;
		protected string[] m_CanEndAt;

		public delegate bool CanConnectDelegate(GraphObject source,GraphObject target);
		public static CanConnectDelegate CanConnectHandler;

		public LineTool(ToolManager manager,string name,string SpeciesName): base(manager,name,SpeciesName)
		{
			m_CursorResource="Cursors.EDGE.CUR";
		}

		public LineTool(ToolManager manager,string name,string SpeciesName,int HideInLevel,string[] CanStartAt,string[] CanEndAt): this(manager,name,SpeciesName)
		{
			m_HideInLevel=HideInLevel;
			m_CanStartAt=CanStartAt;
			m_CanEndAt=CanEndAt;
		}

		protected VisibleAnchorPoint VisibleAnchor
		{
			get{return m_VisibleAnchor;}
			set{
				// Reassigning the same instance does nothing.
				if(value!=m_VisibleAnchor)
				{
					if(m_VisibleAnchor!=null)
						m_VisibleAnchor.Hide();
					m_VisibleAnchor = value;
					if(m_VisibleAnchor!=null)
						m_VisibleAnchor.Show();
				}
				}
		}

		private VisibleAnchorPoint m_VisibleAnchor;

		public override ToolInfo BeginTool(GraphControl c,Point dragStart)
		{
			// A line starts only when hovering already marked a startable anchor. That anchor
			// becomes the line's start, and the marker is cleared so it can mark the end.
			if(VisibleAnchor!=null)
			{
				c.Capture=true;
				ToolLineInfo ti=new ToolLineInfo(this,c,VisibleAnchor.Point);
				VisibleAnchor = null;
				return ti;
			}
			return null;
		}

		public override void ResetTool()
		{
			VisibleAnchor = null;
		}

		public override void HoverTool(GraphControl c,Point drag)
		{
            if (c.Layer == null)
                return;
            bool match = false;
			HitTestInfo info=new HitTestInfo(c.ControlToDoc(drag),c.Transform,HitAreas.Anchor,0);
			c.Layer.HitTest(info);
			if(info.ResultCount>0)
				for(int i=0;i<info.Results.Count;i++)
				{
					// The first anchor whose object may start an edge is marked; if none
					// qualifies, the marker is cleared.
					if(CanStartAt(info.Results[i].Result))
					{
						VisibleAnchor=new VisibleAnchorPoint(
							new AnchorPoint(info.Results[i]),
							c);
						match = true;
						break;
					}
				}
			if(!match)
				ResetTool();
		}
	
		protected bool CanStartAt(GraphObject obj)
		{
			if(m_CanStartAt==null) return false;
            foreach (string s in m_CanStartAt)
                if (string.Equals(s,obj.SpeciesName, StringComparison.OrdinalIgnoreCase))
                    return true;
			return false;
		}

		protected bool CanEndAt(GraphObject obj)
		{
			if(m_CanEndAt==null) return false;
            foreach (string s in m_CanEndAt)
                if (string.Equals(s,obj.SpeciesName, StringComparison.OrdinalIgnoreCase))
                    return true;
			return false;
		}

		public bool CanConnect(GraphObject source, GraphObject target)
		{
			// Source and target must differ, so an edge from an object to itself is refused.
			return CanStartAt(source) && CanEndAt(target) && source!=target;
		}

		protected void TryConnect(GraphControl gc,GraphObject startnode, Point drag)
		{
			HitTestInfo info=new HitTestInfo(gc.ControlToDoc(drag),gc.Transform,HitAreas.Anchor,0);
			gc.Layer.HitTest(info);
            bool match = false;
			if(info.ResultCount>0)
			{
				for(int i=0;i<info.ResultCount;i++)
				{
					if(CanConnect(startnode,info.Results[i].Result))
					{
						VisibleAnchor = new VisibleAnchorPoint(new AnchorPoint(info.Results[i]),gc);
						match = true;
						break;
					}
				}
			}
			if(!match)
				VisibleAnchor = null;
		}


		public override void MoveTool(ToolInfo info,Point drag)
		{
			if(info.control.ClientRectangle.Contains(drag))
			{
				TryConnect(info.control,((ToolLineInfo)info).m_start.grph,drag);
			}
			else
			{
				// Outside the control, the code climbs to the top-level parent, then descends
				// through the children under the screen point until it reaches a GraphControl, so
				// an edge can end in another graph view.
				Point pt=info.control.PointToScreen(drag);
                Control c = info.control;
                while(c.Parent!=null)
                    c=c.Parent;
                Point drag2;
                Control childAtPoint = c;
                do
				{						
					drag2=childAtPoint.PointToClient(pt);
					// GetChildAtPoint returns only direct children, hence the loop one level at a
					// time. It stops at null when no child is there.
					childAtPoint=childAtPoint.GetChildAtPoint(drag2);
				}
				while(childAtPoint!=null && !((childAtPoint is GraphControl)));
				if(childAtPoint!=null)
					TryConnect((childAtPoint as GraphControl),((ToolLineInfo)info).m_start.grph,childAtPoint.PointToClient(pt));
			}

			// The line is drawn in screen coordinates, so it can extend beyond the control.
			drag=info.control.PointToScreen(drag);
			Graphics g=info.control.CreateGraphics();
			((ToolLineInfo)info).DrawReversibleLine(g,drag);
			g.Dispose();
		}

		public override void EndTool(ref ToolInfo info,Point drag)
		{
			info.control.Capture=false;
			Graphics g=info.control.CreateGraphics();
			ToolLineInfo li=(ToolLineInfo)info;
			li.RemoveLast(g);
			g.Dispose();
			if(VisibleAnchor!=null)
			{
                // The new edge runs from the start anchor to the marked anchor. It is created only
                // if an anchor is marked at release.
                EdgeObj edge=new EdgeObj(li.m_start,VisibleAnchor.Point,m_manager.Template.species.species[m_SpeciesName]);
                if (m_SpeciesName == "Alternative")
                {
                    edge.Points = new ControlPoint[2];
                    edge.Points[0].X = 0;
                    edge.Points[0].Y = 0.5f;
                    edge.Points[1].X = 1;
                    edge.Points[1].Y = 0.5f;

                }
				// A null after is passed, unlike RectTool's depth-based position.
				m_manager.undo.AddCommand(new CommandName("InsertLine",new SpeciesLabel(m_manager.Template,m_SpeciesName)),
					new ObjectInsertCommand<EdgeObj>(info.control.Layer.EdgeList,edge,null)
					);
				info.control.Layer.Select(edge);
			}
			VisibleAnchor = null;
			info = null;
		}
	}
    #endregion
}
