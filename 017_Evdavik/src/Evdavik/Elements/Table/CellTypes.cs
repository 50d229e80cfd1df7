using System;
using System.Drawing;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// Structure encapsulating a single cell (it will be easy to use record numbers here later!)
	/// </summary>
	public struct cellPoint
	{
		/// <summary>
		/// Column goes in X and row in Y; a negative X or Y marks an empty cell.
		/// </summary>
		Point c;
		public cellPoint(int col,int row)
		{
			c=new Point(col,row);
		}
		public cellPoint(Point pt)
		{
			c=pt;
		}
		public Point cell
		{
			get {return c;}
		}
		/// <summary>
		/// Use this instead of struct equality!
		/// </summary>
		public bool IsEmpty
		{
			get {return c.X<0 || c.Y<0;}
			// Setting false moves the cell to (0,0) and sets nothing else to a value of the
			// caller's choosing.
			set {if (value) c.X=c.Y=-1; else c.X=c.Y=0;}
		}
		public int X
		{
			get {return c.X;}
		}
		public int Y
		{
			get {return c.Y;}
		}
		/// <summary>
		/// Bounding box of this cell and pt.
		/// </summary>
		public cellRectangle Union(cellPoint pt)
		{
			// Inclusive bounds, so both cells end up inside: (2,5) with (4,3) gives X=2, Y=3,
			// width 3, height 3.
			return new cellRectangle(new Rectangle(Math.Min(c.X,pt.X),Math.Min(c.Y,pt.Y),Math.Abs(c.X-pt.X)+1,Math.Abs(c.Y-pt.Y)+1));
		}
		/// <summary>
		/// Called by the control when navigating the table by keys
		/// </summary>
		public void Shift(int cx,int cy,int maxx,int maxy)
		{
			// The result is clamped to 0..maxx and 0..maxy, so moving past an edge stops on the
			// last cell.
			c.X+=cx;
			c.Y+=cy;
			if (c.X<0) c.X=0;
			if (c.X>maxx) c.X=maxx;
			if (c.Y<0) c.Y=0;
			if (c.Y>maxy) c.Y=maxy;
		}
	}
	/// <summary>
	/// Structure encapsulating selection set.
	/// </summary>
	public struct cellRectangle
	{
		Rectangle r;
		public cellRectangle(Rectangle rc) {r=rc;}
		public cellRectangle(Point pt) {r=new Rectangle(pt,new Size(1,1));}
		public cellRectangle(cellPoint pt) {r=new Rectangle(pt.cell,new Size(1,1));}

		/// <summary>
		/// The actual rectangle as a Rectangle struct, using cell coordinates
		/// </summary>
		public Rectangle cells {get { return r; }}
		public bool Contains(cellPoint pt)
		{
			return r.Contains(pt.cell);
		}
		public bool IsEmpty
		{
			get {return r.IsEmpty;}
		}
		public static cellRectangle Empty
		{
			get {return new cellRectangle();}
		}
		public cellPoint Location
		{
			get {return new cellPoint(r.Location);}
		}
		/// <summary>
		/// Expands to at least a width*height rectangle.
		/// </summary>
		public void Union(int width,int height)
		{
			// The union always includes the origin, so the result starts at (0,0) or above it.
			r=Rectangle.Union(r,new Rectangle(0,0,width,height)); 
		}
		/// <summary>
		/// Intersects with a width*height rectangle. Used internally.
		/// </summary>
		public void Intersect(int width,int height)
		{
			r.Intersect(new Rectangle(0,0,width,height));
			// A rectangle of zero width or height is made fully empty, so IsEmpty holds
			// afterwards.
			if (r.Width==0 || r.Height==0) r=Rectangle.Empty;
		}
	}
	/// <summary>
	/// Arguments for mouse events on a cell
	/// </summary>
	public class MouseOnCellArgs
	{
		/// <summary>
		/// The actual MouseDown/Double eventargs.
		/// </summary>
		public System.Windows.Forms.MouseEventArgs e;
		/// <summary>
		/// The cell (or a bogus empty one) that was double-clicked on!
		/// </summary>
		public Point cell;
		/// <summary>
		/// Set to cancel further processing and hide the table editor.
		/// </summary>
		public bool cancel;
		/// <summary>
		/// Passed in by the control; the handler reads it and only changes cancel.
		/// </summary>
		public bool editing;

		public MouseOnCellArgs(System.Windows.Forms.MouseEventArgs e,Point cell,bool editing)
		{
			this.e=e;
			this.cell=cell;
			this.editing=editing;
			cancel=false;
		}
	}
	public class LocalMenuArgs
	{
		/// <summary>
		/// Focused cell
		/// </summary>
		public Point focus;
		/// <summary>
		/// Rectangular selection
		/// </summary>
		public Rectangle selection;
		/// <summary>
		/// The menu requested by the current cell's type.
		/// </summary>
		public System.Windows.Forms.ContextMenu menu;
		public LocalMenuArgs(Point focus,Rectangle selection,System.Windows.Forms.ContextMenu menu)
		{
			this.focus=focus;
			this.selection=selection;
			this.menu=menu;
		}
	}
}
