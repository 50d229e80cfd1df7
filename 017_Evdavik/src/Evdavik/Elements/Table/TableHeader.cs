/*
 * Base header control for a table, holding the scroll position, the focused item and the pressed,
 * moving and selecting state for a column collection. Initialize must be called first: until then,
 * Items and Count throw, and ScrollPos and SetProperty do nothing. Derived classes supply
 * hit-testing, item rectangles, divider drawing and left-button-down handling through the virtual
 * methods. The base class handles left-button release, ends a drag by raising EndMoving, and
 * repaints only the items that change. The zoom factor builds up through ScaleCore and is applied
 * to item rectangles before they are invalidated.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
//
namespace Evdavik.Elements.Table
{
	public class TableHeader : UserControl
	{
		/////////////////////////////////////////////
		// externals
		///////////////////////////////////////////
		public event BeginMovingHandler BeginMoving;
		public event ClickItemHandler ClickItem;
		public event MovingHandler Moving;
		public event EndMovingHandler EndMoving;
		
		/// <summary>
		/// The null check means that raising an event with no subscribers does nothing; OnMoving,
		/// OnEndMoving and OnClickItem work the same way.
		/// </summary>
		protected virtual void OnBeginMoving(int item)
		{
			if (BeginMoving != null)
				BeginMoving(item);
		}
		protected virtual void OnMoving(int item, float width)
		{
			if (Moving != null)
				Moving(item, width);
		}
		protected virtual void OnEndMoving(int item)
		{
			if (EndMoving != null)
				EndMoving(item);
		}
		protected virtual void OnClickItem(int item)
		{
			if (ClickItem != null)
				ClickItem(item);
		}

		public delegate void BeginMovingHandler(int item);
		public delegate void ClickItemHandler(int item);
		public delegate void MovingHandler(int item, float width);
		public delegate void EndMovingHandler(int item);

		private Container components = null;
		/////////////////////////////////////////////
		// internals
		///////////////////////////////////////////
		private Rectangle LastClientPaint;
		/// <summary>
		/// Holds -1 when no item has focus; the constructor and OnCountChanged set it that way.
		/// </summary>
		protected int FocusedItem;
		///////////////////////////////////////////
		// items subsystem
		///////////////////////////////////////////
		protected ColumnCollection m_items;
		///////////////////////////////////////////
		private float m_ScrollPos;
		/// <summary>
		/// Index of the first item visible at the current scroll position; the next field holds how
		/// far into that item the view starts. Both are recomputed only in the ScrollPos setter.
		/// </summary>
		private int m_TopScrollItem;
		private float m_TopScrollItemVisibleOffset;

		////////////////////////////////////////////
		// status
		////////////////////////////////////////////
		protected int m_Pressed;		// selected item while mouse pressed
		protected int m_movePos;			// pos while item moving
		protected int m_moveItem;		// item while moving
		protected int m_itemLeft;		// item original left
		protected bool m_Selecting;		// to know if selecting
		/// <summary>
		/// While this is true, a left-button release only ends the selection, and any move or
		/// pressed state stays as it is.
		/// </summary>
		protected bool m_IsSelecting;
		/// <summary>
		/// Uses -1 for "none", as do m_LastSelected, m_Pressed and m_moveItem.
		/// </summary>
		protected int m_FirstSelected;
		protected int m_LastSelected;
		protected CellFormat m_defaultFormat;

		///////////////////////////////////////////
		// information about item rects
		///////////////////////////////////////////
		private bool vertical;
		private bool hasbuttons;
		private bool resizeable;
		private bool spanningselection;
		
		/// <summary>
		/// When this is null, the Background getter falls back to the static default shared by all
		/// headers; m_FocusedBackground works the same way.
		/// </summary>
		protected System.Drawing.Brush m_Background;
		protected System.Drawing.Brush m_FocusedBackground;
		protected static System.Drawing.Brush m_DefaultBackground = System.Drawing.Brushes.LightGray;
		protected static System.Drawing.Brush m_DefaultFocusedBackground = System.Drawing.Brushes.Bisque;
	
		//////////////////////////////////////////
		// zoom
		//////////////////////////////////////////
		protected float m_zoom;

	/////////////////////////////////////////////////
	// temporary stuff
	// override virtual definitions
	/////////////////////////////////////////////////////
		public TableHeader()
		{
			// Every index starts at -1 ("none") and m_items stays null until Initialize is called.
			InitializeComponent();
			
			// status vars
			m_ScrollPos = 0.0F;
			m_TopScrollItem = 0;
			m_TopScrollItemVisibleOffset = 0.0F;
			m_Pressed = -1;
			m_moveItem = -1;
			m_Selecting = false;
			m_IsSelecting = false;
			m_FirstSelected = -1;
			m_LastSelected = -1;
			FocusedItem = -1;
			m_zoom = 1.0F;
			m_items = null;

			// The control paints itself with a transparent back color, and OnPaintBackground below
			// is left empty to match.
			this.SetStyle(ControlStyles.UserPaint,true);
			this.SetStyle(ControlStyles.AllPaintingInWmPaint,true);
			this.SetStyle(ControlStyles.SupportsTransparentBackColor,true);	
			this.UpdateStyles();
			this.BackColor = Color.Transparent;
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		///////////////////////////////////
		// propriedades runtime
		///////////////////////////////////
		// scrolling info -> overrides scroll. Total advance in pixels
		#region scrollpos
		public void SetScrollPos(float pos) {
			ScrollPos = pos;
		}
		public  float ScrollPos
		{
			get
			{
				return m_ScrollPos;
			}
			set
			{
				// A new value is ignored when it equals the current one or when no items have been
				// set, so in that case m_ScrollPos is not stored at all.
				if (value != m_ScrollPos && m_items != null)
				{
					m_ScrollPos = value;
					// The position is negated before the lookup, so ScrollPos -150 asks
					// ItemFromPos for position 150, which fits GetItemLeftScrolled adding
					// ScrollPos to an item's left edge.
					m_TopScrollItem = Items.ItemFromPos(-m_ScrollPos, out m_TopScrollItemVisibleOffset);
					Invalidate();
					// Update after Invalidate repaints right away instead of waiting for a later
					// paint message.
					Update();
				}
			}
		}
		protected int TopScrollItem {
			get
			{
				return m_TopScrollItem;
			}
		}	
		protected float TopScrollItemVisibleOffset {
			get {
				return m_TopScrollItemVisibleOffset;
			}
		}
		#endregion
		// used to invalidate/unvalidate a single item
		#region invalidate item
		protected void InvalidateItem(int item) {
			RectangleF rc;
		    // Nothing is invalidated unless GetItemRect is overridden to return true.
		    // Rectangle.Ceiling rounds the float rectangle up to whole pixels.
		    if (GetItemRectZoomed(item,out rc))
				Invalidate(Rectangle.Ceiling(rc));
		}
		#endregion

// the functions someinfunction work in real pixels cordinates
// the functions someinfunctionRaw work in "logic" coordinates
// the functions someinfunctionCooked work in zoomed coordinates


		/////////////////////////////////////////////////
		// Virtual definitions
		///////////////////////////////////////////////////
		#region item at point
		protected virtual int ItemFromPoint(Point pt, out bool bTracker) {
			// Default hit-test: reports item 0 and no tracker until a derived class overrides it.
			bTracker = false;
			return 0; 
		}
		#endregion
		#region item rect, in real and zoomed space
		protected virtual bool GetItemRect(int item, out RectangleF rect) {
			rect = new RectangleF();
			return false;
		}

		protected virtual bool GetItemRectZoomed(int item, out RectangleF rect) {
			if (GetItemRect(item, out rect)) {
				// Each value is scaled and then truncated, e.g. X 10.6 and Width 33 at zoom 1.5
				// become 15 and 49.
				rect.X = (int)(rect.X * m_zoom);
				rect.Y = (int)(rect.Y * m_zoom);
				rect.Width = (int)(rect.Width * m_zoom);
				rect.Height = (int)(rect.Height * m_zoom);
				return true;
			}
			return false;
		}
		#endregion
		#region divider draw
		protected virtual void DrawDividerAt(int pos) { }
		#endregion
		///////////////////////////////////////////////
		// Information properties
		///////////////////////////////////////////////
		#region info
		#region vertical
		public bool Vertical {
			// Vertical, HasButtons, Resizeable and SpanningSelection are only stored; nothing in
			// this class reads them.
			get {
				return vertical; 
			}
			set {
				vertical = value;
			}
		}
		#endregion
		#region hasbuttons
		public bool HasButtons {
			get {
				return hasbuttons; 
			}
			set {
				hasbuttons = value;
			} 
		}
		#endregion
		#region resizeable
		public bool Resizeable {
			get {
				return resizeable; 
			}
			set {
				resizeable = value;
			} 
		}
		#endregion
		#region spanning
		public bool SpanningSelection {
			get {
				return spanningselection; 
			}
			set {
				spanningselection = value;
			} 
		}
		#endregion
		#region default format
		public CellFormat defaultformat {
			get {
				// Created the first time it is read, so the getter never returns null.
				if (m_defaultFormat == null) 
					m_defaultFormat = new CellFormat();
				return m_defaultFormat;
			}
			set {
				m_defaultFormat = value;
			}
		}
		#endregion
		#endregion
		/////////////////////////////////////////
		// Read only Container Access properties
		/////////////////////////////////////////
		#region container
		internal ColumnCollection Items {
			// Throws until Initialize has been given a non-null collection; Count and
			// GetItemLeftScrolled go through here as well.
			get { if (m_items == null) throw new InvalidOperationException("Items not set"); return m_items; }
		}
		public int Count {
			get { return Items.Count; }
		}
		#endregion
		/////////////////////////////////////////
		// item visual position properties
		/////////////////////////////////////////
		#region item visual rect(left)
		protected float GetItemLeftScrolled(int item) {
			// Items scrolled off before the top item give -1; otherwise, e.g., an item at 200 with
			// ScrollPos -150 gives 50.
			if (item < TopScrollItem) return -1;
			return Items.ItemLeft(item) + m_ScrollPos;		  
		}
		#endregion
		/////////////////////////////////////////
		// Selection movement
		/////////////////////////////////////////
		#region mouse handling
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			// Only the left button is passed on to the overridable handlers.
			if (e.Button == MouseButtons.Left)
				OnLButtonDown(e);
		}
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			if (e.Button == MouseButtons.Left)
				OnLButtonUp(e);
		}
		/// <summary>
		/// Does nothing in the base class; nothing in this class sets m_Pressed, m_moveItem or
		/// m_IsSelecting to an active value.
		/// </summary>
		protected virtual void OnLButtonDown(MouseEventArgs e) {}

		protected virtual void OnLButtonUp(MouseEventArgs e) {
			if (m_IsSelecting) {
				Capture = false;
				m_IsSelecting = false;
				return;
			}
			// EndMoving is raised with the item before m_moveItem is reset to -1.
			if (m_moveItem >= 0) {
				Capture = false;
				OnEndMoving(m_moveItem);
				m_moveItem = -1;
			}
			// The pressed item is invalidated so it is redrawn without the pressed look.
			int nHit = m_Pressed;
			if (nHit >= 0) {
				Capture = false;
				InvalidateItem(nHit);
				m_Pressed = -1;
			}
		}
		#endregion
   
     /////////////////////////////////////////////////
	/// windows events
    /////////////////////////////////////////////////

		#region background
		// we dont paint backgorund because the client does it
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}
		#endregion
		
		#region paint
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			// Records the area painted last time, which OnSizeChanged uses to limit repainting.
			LastClientPaint = ClientRectangle;
		}
		#endregion
		#region size
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged (e);
			// Repaints only what lies outside the previous painted area, trimmed by 4 pixels on
			// each axis that changed, e.g. last paint 200 wide and new width 250 leave 196, so x
			// 196 to 250 is invalidated.
			Rectangle rcClean = LastClientPaint;

			if (LastClientPaint.Width != Width)
				rcClean.Width = Math.Min(rcClean.Width, Width)-4;
			if (LastClientPaint.Height != Height)
				rcClean.Height = Math.Min(rcClean.Height, Height)-4;

			// support transparency
			using (Region rgnClean = new Region(ClientRectangle)) {
				rgnClean.Exclude(rcClean);	
				Invalidate(rgnClean);
			}
		}
		#endregion


		///////////////////////////////////////////////////
		// message processing entry points
		///////////////////////////////////////////////////
		#region focus
		public int ItemFocus {
			get {
				return FocusedItem;
			}
			set {
				// Both the old and the new focused item are repainted; setting -1 clears focus and
				// repaints only the old one.
				if (value!= FocusedItem) {
					if (FocusedItem >= 0) 
						InvalidateItem (FocusedItem);
					FocusedItem = value;
					if (FocusedItem >= 0) 
						InvalidateItem (FocusedItem);
					Update();
				}
			}
		}
		#endregion
		#region initialize
		public virtual void Initialize(ColumnCollection Items) {
			m_items = Items;
			// The CountChanged handler is attached only when a collection is given.
			if (m_items != null) {
				Items.CountChanged += new CountChangedHandler(OnCountChanged);
			}
		}
		protected void OnCountChanged() {
			if (m_items != null)
				if (ItemFocus >= Items.Count) FocusedItem = -1;
			Invalidate();
		}
		#endregion
		/////////////////////////////////////////////////////
		// item-to-data communication
		/////////////////////////////////////////////////////
		#region setproperty
		protected virtual void SetProperty(CellProp key, object value) {
			// Sends the property to every item; does nothing before Initialize. ReadOnly and
			// WordWrap are write-only shortcuts that go through here.
			if (m_items != null)
				for (int t=0; t<Items.Count; t++) 
					Items[t].SetProperty(key, value);
		}
		public bool ReadOnly {
			set {SetProperty(CellProp.ReadOnly, value);}
		}
		public bool WordWrap {
			set {SetProperty(CellProp.WordWrap, value);}
		}
		#endregion

        #region backgrounds
		/// <summary>
		/// Static, so a change here affects every header that has no brush of its own.
		/// </summary>
		public static  Brush DefaultBackground {
			get {
				return m_DefaultBackground;
			}
			set {
				m_DefaultBackground = value;
			}
		}
		public static  Brush DefaultFocusedBackground {
			get {
				return m_DefaultFocusedBackground;
			}
			set {
				m_DefaultFocusedBackground = value;
			}
		}
		public Brush Background {
			get {
				if (m_Background != null)
					return m_Background;
				else return DefaultBackground;
			}
			set {
				m_Background = value;
			}
		}
		public  Brush FocusedBackground {
			get {
				if (m_FocusedBackground != null)
					return m_FocusedBackground;
				else return DefaultFocusedBackground;
			}
			set {
				m_FocusedBackground = value;
			}
		}
		#endregion
		#region zoom
		public float zoom {
			get {
				return m_zoom;
			}
		}
		protected override void ScaleCore(float dx, float dy)
		{
			// Scale factors multiply, so scaling by 1.5 and then by 2 leaves zoom at 3.0.
			m_zoom *= dx;
			base.ScaleCore (dx, dy);
		}
		#endregion
		#region enable
		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged (e);
			// Repaints when the enabled state changes.
			Invalidate();
		}
		#endregion
	
	}
}
