/*
 * Holds one rectangle together with the coordinate system it is expressed in and the TableView it
 * belongs to, and converts it on demand into document, scrolled window, scrolled-and-zoomed window
 * or cell coordinates. Each conversion reads the view's zoom and AutoScrollPosition at the moment
 * it is called, so a value can give different results after the view scrolls or zooms. Cell
 * indices map to document space through the matrix's column and row ItemLeft and GetSpanWidth, and
 * back through ItemFromPos. Document and cell rectangles reach window space by going through
 * DocumentRect first.
 */
using System.Drawing;
using System.ComponentModel;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// A structure encapsulating all the formats coordinates could be expressed in
	/// </summary>
	public struct tableRect
	{
		/// <summary>
		/// Every conversion property switches on this value to decide how to read rc.
		/// </summary>
		public enum coType
		{
			document, // m*cells junction point
			windowscrolled, // m*cells, AutoScrolled
			windowscrolledzoomed, // m*cells, Zoomed and AutoScrolled
			cells,	// relating to the matrix (integral cell numbers!)
		};
		Rectangle rc; TableView tc; coType type;
		public tableRect(TableView t,Rectangle r,coType c) {tc=t; rc=r; type=c;}
		/// <summary>
		/// The float rectangle is rounded to whole units, so fractional positions are lost.
		/// </summary>
		public tableRect(TableView t,RectangleF r,coType c) {tc=t; rc=Rectangle.Round(r); type=c;}
		public tableRect(TableView t,Point pt) {tc=t; rc=new Rectangle(pt,new Size(1,1)); type=coType.cells;}
		public tableRect(TableView t,cellPoint pt) {tc=t; rc=new Rectangle(pt.cell,new Size(1,1)); type=coType.cells;}
		public tableRect(TableView t,cellRectangle r) {tc=t; rc=r.cells; type=coType.cells;}
		public bool IsEmpty {get {return rc.IsEmpty;}}
		public RectangleF DocumentRect
		{
			get
			{
				switch (type)
				{
					case coType.document:
						return rc;
					case coType.windowscrolledzoomed:
					{
						RectangleF r=rc;
						// The scroll offset is removed before dividing by zoom, so here it counts
						// in zoomed pixels: X=150, AutoScrollPosition.X=-50, zoom 2 gives
						// (150+50)/2=100.
						r.Offset(-tc.AutoScrollPosition.X,-tc.AutoScrollPosition.Y);
						r.Width/=tc.zoom;
						r.Height/=tc.zoom;
						r.Y/=tc.zoom;
						r.X/=tc.zoom;
						return r;
					}
					case coType.windowscrolled:
					{
						RectangleF r=rc;
						// Here rc is unzoomed, so the scroll offset is divided by zoom before it
						// is removed.
						r.Offset(-tc.AutoScrollPosition.X/tc.zoom,-tc.AutoScrollPosition.Y/tc.zoom);
						return r;
					}
					case coType.cells:
						// The left edge comes from the first index's ItemLeft, and the width is
						// the span of Width consecutive items.
						return new RectangleF(tc.matrix.Column.ItemLeft(rc.X),
							tc.matrix.Row.ItemLeft(rc.Y),
							tc.matrix.Column.GetSpanWidth(rc.X,rc.Width),
							tc.matrix.Row.GetSpanWidth(rc.Y,rc.Height));
					default:
						throw new InvalidEnumArgumentException();
				}
			}
		}

		public RectangleF WindowRectScrolled
		{
			get
			{
				switch (type)
				{
					case coType.windowscrolled:
						return rc;
					case coType.windowscrolledzoomed:
						return new RectangleF((float)rc.X/tc.zoom,(float)rc.Y/tc.zoom,(float)rc.Width/tc.zoom,(float)rc.Height/tc.zoom);
					case coType.document:
					case coType.cells:
					{
						RectangleF r=DocumentRect;
						r.Offset(tc.AutoScrollPosition.X/tc.zoom,tc.AutoScrollPosition.Y/tc.zoom);
						return r;
					}
					default:
						throw new InvalidEnumArgumentException();
				}
			}
		}
		public RectangleF WindowRectScrolledZoomed
		{
			get
			{
				switch (type)
				{
					case coType.windowscrolledzoomed:
						return rc;
					case coType.windowscrolled:
					{
						// The scroll offset is already included here, so scaling alone gives the
						// zoomed window coordinates.
						RectangleF r=rc;
						r.X*=tc.zoom;
						r.Y*=tc.zoom;
						r.Height*=tc.zoom;
						r.Width*=tc.zoom;
						return r;
					}
					case coType.document:
					case coType.cells:
					{
						RectangleF r=DocumentRect;
						r.X*=tc.zoom;
						r.Y*=tc.zoom;
						r.Height*=tc.zoom;
						r.Width*=tc.zoom;
						// Scaling comes first, then the raw scroll offset is added, because that
						// offset is in zoomed pixels.
						r.Offset(tc.AutoScrollPosition.X,tc.AutoScrollPosition.Y);
						return r;
					}
					default:
						throw new InvalidEnumArgumentException();
				}
			}
		}
		public cellRectangle CellRect
		{
			get
			{
				switch(type)
				{
					case coType.windowscrolled:
					case coType.document:
					case coType.windowscrolledzoomed:
					{
						RectangleF docrect=DocumentRect;
						int nTop=tc.matrix.Row.ItemFromPos(docrect.Top);
						int nLeft=tc.matrix.Column.ItemFromPos(docrect.Left);	// any of these may return negative
						// Uses the last position inside the rectangle rather than its exclusive
						// Bottom or Right edge.
						int nBottom=tc.matrix.Row.ItemFromPos(docrect.Bottom-1);	// valid to -1, rounding errors...
						int nRight=tc.matrix.Column.ItemFromPos(docrect.Right-1);	// any of these may return negative
						// A negative bottom or right index is set to the last row or column, so -1
						// with 10 rows becomes 9; top and left are left unchanged and may stay
						// negative.
						if (nBottom<0) nBottom=tc.matrix.Row.Count-1;
						if (nRight<0) nRight=tc.matrix.Column.Count-1;

						return new cellRectangle(new Rectangle(nLeft,nTop,nRight-nLeft+1,nBottom-nTop+1));
					}
					case coType.cells:
						return new cellRectangle(rc);
					default:
						throw new InvalidEnumArgumentException();
				}
			}
		}
	}
}
