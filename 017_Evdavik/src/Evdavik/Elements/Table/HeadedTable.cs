/*
 * Hosts a table grid with a column header strip across the top, a row header strip down the left
 * and a corner button. It keeps these three parts aligned as they scroll, resize and zoom. Header
 * drags resize the grid live, grid scrolling moves the headers, and grid focus highlights the
 * matching header items. A bound matrix supplies the header items and the zoom factor. RowHeader
 * is the vertical header: each item's width field is used as its height, measured in unzoomed
 * units.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Elements.Table;
using System.Text;

namespace Evdavik.Elements.Table
{
	public class HeadedTable : System.Windows.Forms.UserControl
	{
		private ColumnHeader columnHeader;
		private RowHeader    rowHeader;
		private TableView    tableView;
		/// <summary>
		/// Corner cell above the row header; its single item's name is the table title exported by
		/// HtmlString.
		/// </summary>
		private ColumnHeader TableButton;
        private System.ComponentModel.IContainer components;

        protected float m_zoom; // current zoom of table

		/// <summary>
		/// InitializeComponent must run first, because the event wiring below dereferences the
		/// child controls it creates.
		/// </summary>
		public HeadedTable()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			m_zoom = 1f;
			columnHeader.Moving           += new TableHeader.MovingHandler(tableView.OnMovingColumn);
			rowHeader.Moving              += new TableHeader.MovingHandler(tableView.OnMovingRow);
			tableView.HorzScroll          += new TableView.HorzScrollHandler(columnHeader.SetScrollPos);
			tableView.VertScroll          += new TableView.VertScrollHandler(rowHeader.SetScrollPos);
			tableView.FocusChanged        += new TableView.FocusChangedHandler(OnFocusChanged);
			rowHeader.EndMoving           += new TableHeader.EndMovingHandler(OnEndMovingRow);
			columnHeader.EndMoving        += new TableHeader.EndMovingHandler(OnEndMovingColumn);
			rowHeader.defaultformat.align = ContentAlignment.MiddleLeft;

			// Gives the corner button one empty item so that Items[0] exists for the title
			// property and for OnLayout.
			ColumnCollection tblIH = new ColumnCollection();
			tblIH.Add("");
			TableButton.IsTableButton = true;
			TableButton.Initialize(tblIH);
		}

		/// <summary>
		/// A null matrix clears both headers and resets zoom to 1. A non-null matrix also
		/// subscribes to its zoom changes. The matrix setter detaches that subscription from the
		/// old matrix before it calls this.
		/// </summary>
		public void Initialize(BaseTableMatrix m)
		{
			if (m == null)
			{
				rowHeader.Initialize(null);
				columnHeader.Initialize(null);
				zoom = 1f;
			}
			else
			{
				rowHeader.Initialize(m.Row);
				columnHeader.Initialize(m.Column);
				zoom = m.Zoom;
				m.ZoomChanged += new BaseTableMatrix.ZoomChangedHandler(OnZoomChangedHandler);
			}
			Invalidate();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components!=null) 
				{

					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.columnHeader = new ColumnHeader();
			this.rowHeader = new RowHeader();
			this.tableView = new TableView();
			this.TableButton = new ColumnHeader();
			this.SuspendLayout();
			// 
			// columnHeader
			// 
			this.columnHeader.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
						| AnchorStyles.Right)));
			this.columnHeader.BackColor = Color.Transparent;
			this.columnHeader.HasButtons = false;
			this.columnHeader.IsTableButton = false;
			this.columnHeader.ItemFocus = -1;
			this.columnHeader.Location = new Point(100, 0);
			this.columnHeader.Name = "columnHeader";
			this.columnHeader.Resizeable = false;
			this.columnHeader.ScrollPos = 0F;
			this.columnHeader.Size = new Size(250, 25);
			this.columnHeader.SpanningSelection = false;
			this.columnHeader.TabIndex = 0;
			this.columnHeader.Vertical = false;
			// 
			// rowHeader
			// 
			this.rowHeader.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom)
						| AnchorStyles.Left)));
			this.rowHeader.BackColor = Color.Transparent;
			this.rowHeader.HasButtons = false;
			this.rowHeader.ItemFocus = -1;
			this.rowHeader.Location = new Point(0, 25);
			this.rowHeader.Name = "rowHeader";
			this.rowHeader.Resizeable = false;
			this.rowHeader.ScrollPos = 0F;
			this.rowHeader.Size = new Size(100, 200);
			this.rowHeader.SpanningSelection = false;
			this.rowHeader.TabIndex = 1;
			this.rowHeader.Vertical = false;
			// 
			// tableView
			// 
			this.tableView.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom)
						| AnchorStyles.Left)
						| AnchorStyles.Right)));
			this.tableView.AutoScroll = true;
			this.tableView.BackColor = Color.Transparent;
			this.tableView.CellFocus = new System.Drawing.Point(-1, -1);
			this.tableView.CellSelection = new System.Drawing.Rectangle(0, 0, 0, 0);
			this.tableView.ColSpan = false;
			this.tableView.Editable = true;
			this.tableView.FocusHidden = false;
			this.tableView.ViewGrid = true;
			this.tableView.Initited = false;
			this.tableView.Location = new Point(100, 25);
			this.tableView.matrix = null;
			this.tableView.Name = "tableView";
			this.tableView.Selecting = false;
			this.tableView.Size = new Size(250, 200);
			this.tableView.TabIndex = 2;
			this.tableView.TableEdit = null;
			// 
			// TableButton
			// 
			this.TableButton.BackColor = Color.Transparent;
			this.TableButton.HasButtons = true;
			this.TableButton.IsTableButton = false;
			this.TableButton.ItemFocus = -1;
			this.TableButton.Name = "TableButton";
			this.TableButton.Resizeable = false;
			this.TableButton.ScrollPos = 0F;
			this.TableButton.Size = new Size(100, 25);
			this.TableButton.SpanningSelection = false;
			this.TableButton.TabIndex = 3;
			this.TableButton.Vertical = false;
			// 
			// HeadedTable
			// 
			this.Controls.AddRange(new Control[] {
														 this.TableButton,
														 this.tableView,
														 this.rowHeader,
														 this.columnHeader});
			this.Name = "HeadedTable";
			this.Size = new Size(350, 225);
			this.ResumeLayout(false);
		}
		#endregion


		/// <summary>
		/// Sets each column to the larger of its widest cell and its header text, rounded up. It
		/// then sizes the header strips from their contents times the zoom, with a floor of 20
		/// pixels. Example: a row header optimal width of 38.2 at zoom 1.5 gives (int)57.3 = 57.
		/// Requires a bound matrix.
		/// </summary>
		public void Optimize()
		{
			float w;
			Graphics g = CreateGraphics();
			for(int i = 0; i < matrix.Column.Count; i++)
			{
				w = Math.Max(tableView.OptimalColumnWidth(i, g), 
							 columnHeader.Items[i].OptimalWidth(g, columnHeader.MaxLines));
				matrix.Column[i].width = (int)Math.Ceiling(w);
			}
			rowHeader.Width = (int)Math.Max(20f, rowHeader.OptimalWidth(g)*m_zoom);
			columnHeader.Height = (int)Math.Max(20f, columnHeader.OptimalHeight(g)*m_zoom);
			g.Dispose();
			PerformLayout();
		}

		/// <summary>
		/// The first three branches react to the header or corner that changed size and realign the
		/// others around it. The common tail then fits the grid into the remaining area, and the
		/// headers take the grid's width and height. Example: a 350x225 control with a 100-wide row
		/// header and a 25-high column header places a 250x200 grid at (100,25).
		/// </summary>
		protected override void OnLayout(LayoutEventArgs levent)
		{
			if(levent.AffectedControl == columnHeader && levent.AffectedProperty == "Bounds")
			{
				rowHeader.Top    = columnHeader.Height;
				rowHeader.Height = Height - columnHeader.Height;
				columnHeader.Left = rowHeader.Width;
				TableButton.Size = new Size(rowHeader.Width, columnHeader.Height);
			}
			else if(levent.AffectedControl == rowHeader && levent.AffectedProperty == "Bounds")
			{
				TableButton.Items[0].width = rowHeader.Width;
				rowHeader.Top    = columnHeader.Height;
				rowHeader.Height = Height - columnHeader.Height;
				columnHeader.Left = rowHeader.Width;
				columnHeader.Width = Width - rowHeader.Width;
				TableButton.Size = new Size(rowHeader.Width, columnHeader.Height);
			}
			else if(levent.AffectedControl == TableButton && levent.AffectedProperty == "Bounds")
			{
				rowHeader.Width    = TableButton.Width;
				rowHeader.Top      = TableButton.Height;
				rowHeader.Height   = Height - columnHeader.Height;
				columnHeader.Left  = TableButton.Width;
				columnHeader.Width = Width - rowHeader.Width;
			}


			tableView.Location = new Point(rowHeader.Width, columnHeader.Height);
			tableView.Size     = new Size(Width - rowHeader.Width, Height - columnHeader.Height);
			rowHeader.Height   = tableView.Height;
			columnHeader.Width = tableView.Width;
			tableView.PerformLayout();
			base.OnLayout(levent);
		}

		/// <summary>
		/// Direction is a flag set, so a single change can move focus in both header strips at
		/// once.
		/// </summary>
		protected void OnFocusChanged(TableView.FocusDirection direction, Point focus)
		{
			if ((direction & TableView.FocusDirection.Horizontal) != 0)
				columnHeader.ItemFocus = focus.X;
			if ((direction & TableView.FocusDirection.Vertical) != 0)
				rowHeader.ItemFocus = focus.Y;
		}

		/// <summary>
		/// The column count comes from the column header items and the row count from the row
		/// header items. Cell values are read from the grid's matrix by [row, column].
		/// </summary>
		public string HtmlString()
		{
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("<table><tr><td>{0}</td>\n", TableButton.Items[0].name);
			for (int i=0; i<columnHeader.Items.Count; i++)
				sb.AppendFormat("<td>{0}</td>\n", columnHeader.Items[i].name);
			sb.Append("</tr>");
			for (int r=0; r<rowHeader.Items.Count; r++)
			{
				sb.AppendFormat("<tr><td>{0}</td>\n", rowHeader.Items[r].name);
				for (int c=0; c<columnHeader.Items.Count; c++)
					sb.AppendFormat("<td>{0}</td>\n", tableView.matrix[r,c].Value);
				sb.Append("</tr>\n");
			}
			sb.Append("</table>\n");
			return sb.ToString();
		}

        public string title
        {
            get { return TableButton.Items[0].name; }
            set { TableButton.Items[0].name = value; }
        }

		public void OnCellTextChanged(Point cell)
		{
			;
		}

		/// <summary>
		/// Detaching the handler from the old matrix before swapping keeps a replaced matrix from
		/// still changing this table's zoom.
		/// </summary>
		public BaseTableMatrix matrix
		{
			get { return tableView.matrix; }
			set 
			{
				if (tableView.matrix != null)
					tableView.matrix.ZoomChanged -= new BaseTableMatrix.ZoomChangedHandler(OnZoomChangedHandler);
				tableView.matrix = value;
				Initialize(value);
			}
		}

		public TableView table
		{
			get { return tableView; }
		}

		public Evdavik.Elements.Table.RowHeader RowHeader
		{
			get { return rowHeader; }
		}

		public ColumnHeader ColumnHeader
		{
			get { return columnHeader; }
		}

		/// <summary>
		/// Passing the header with "Bounds" routes layout into that header's branch of OnLayout
		/// after a drag ends.
		/// </summary>
		public void OnEndMovingColumn(int item)
		{
			PerformLayout(columnHeader, "Bounds");
		}

		public void OnEndMovingRow(int item)
		{
			PerformLayout(rowHeader, "Bounds");
		}

		/// <summary>
		/// The setter scales by the ratio of new to current zoom, and ScaleCore folds that ratio
		/// back into m_zoom. Example: going from 1.5 to 2 calls Scale(1.333), which leaves m_zoom
		/// at 2.
		/// </summary>
		protected float zoom
		{
			get 
			{ 
				return m_zoom; 
			}
			set
			{
				Scale(value/m_zoom); 
			}
		}

		/// <summary>
		/// Keeps m_zoom in step with every scaling of the control, including a Scale call made from
		/// outside.
		/// </summary>
		protected override void ScaleCore(float dx, float dy)
		{
			m_zoom *= dx;
			base.ScaleCore (dx, dy);
		}

		protected void OnZoomChangedHandler(BaseTableMatrix m)
		{
			zoom = m.Zoom;
		}

		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged (e);
			rowHeader.Enabled = Enabled;
			columnHeader.Enabled = Enabled;
			tableView.Enabled = Enabled;
		}

		public void EndEdit(bool cancelled)
		{
			tableView.EndEdit(cancelled);
		}
	}

	#region Row Header
	public class RowHeader : TableHeader
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public RowHeader()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components!=null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion


		/// <summary>
		/// Only records the flag; OnLButtonDown reads it to decide whether a plain click starts a
		/// range selection.
		/// </summary>
		private void EnableSelecting(bool bEnable)
		{ 
			m_Selecting = bEnable;
		}

		/// <summary>
		/// Paints from the first scrolled-in item down, starting at the negative offset of a partly
		/// hidden top item. Painting stops once an item's top passes the clip bottom in unzoomed
		/// units. The scale transform applied before the loop is undone by its inverse afterwards.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle cr = e.ClipRectangle;
			
			e.Graphics.FillRectangle(Background, cr.X, cr.Y, cr.Width+1, cr.Height+1);

			if(m_items == null)
				return;

			if(Items.TotalWidth <= 0)
				return;
			int index = this.TopScrollItem;
			float left = -1f*this.TopScrollItemVisibleOffset;
			int count = this.Items.Count;
			if(count == 0)
				return;

			e.Graphics.ScaleTransform(m_zoom, m_zoom);
			while ((index < count) && (left < cr.Bottom/m_zoom - ScrollPos))
			{
				float nextLenth = left + this.Items[index].width;
				// The focused item gets a filled background under its border and text.
				if(index == FocusedItem)
				{
					RectangleF rectF = new RectangleF(ClientRectangle.Left, 
													  left, 
													  (ClientRectangle.Width - (int)(1*m_zoom)), 
													  this.Items[index].width - 1);
					e.Graphics.FillRectangle(FocusedBackground, rectF);
				}
                
				Rectangle rect;
				if(HasButtons)
				{
					// skin in wind 2000 style
					rect = new Rectangle((int)(ClientRectangle.Left*m_zoom) , (int)(left*m_zoom)+1, 
										 ClientRectangle.Width, (int)(this.Items[index].width));
					rect.Height = (int)(rect.Height*m_zoom);
					ControlPaint.DrawBorder3D(e.Graphics, rect, Border3DStyle.Etched, Border3DSide.Bottom);
				}
				else
				{
					// skin in XP style
					rect = new Rectangle((int)(ClientRectangle.Left*m_zoom)-1, (int)((left-1)*m_zoom), 
										 ClientRectangle.Width, (int)(this.Items[index].width*m_zoom) );
					if(index == m_Pressed)
					{
						rect.Offset(0, 1);
						rect.Width--;
					}
					ControlPaint.DrawBorder3D(e.Graphics, rect, index == m_Pressed ? Border3DStyle.Sunken : Border3DStyle.Raised);
				}

				StringFormat displayString = this.Items[index].StringFormat;
				displayString.Trimming = StringTrimming.None;
				displayString.FormatFlags = StringFormatFlags.NoWrap;

				RectangleF rectF2 = new RectangleF(ClientRectangle.Left , left + 1, 
													(ClientRectangle.Width-2) , this.Items[index].width-2);
				// This offsets the border rectangle, while the text is drawn into rectF2, which
				// does not move.
				if (index == m_Pressed) rect.Offset(1,1);
				if (Enabled)
					e.Graphics.DrawString(this.Items[index].name, this.Items[index].Font,
										  this.Items[index].foreground, rectF2, displayString);	 
				else

				{
					e.Graphics.DrawString(this.Items[index].name, this.Items[index].Font,
						Brushes.LightGray, rectF2, displayString);	 
				}
				left = nextLenth;
				index++;
			}
			e.Graphics.ScaleTransform(1/m_zoom, 1/m_zoom);
		}

		/// <summary>
		/// Returns the unzoomed maximum over all items; HeadedTable.Optimize multiplies it by the
		/// zoom.
		/// </summary>
		public float OptimalWidth(Graphics g)
		{
			float w = 0;
			for(int i = 0; i < Items.Count; i++)
			{
				w = Math.Max(w, Items[i].OptimalWidth(g));
			}
			return w;
		}

		/// <summary>
		/// Unlike the overload above, this result is already multiplied by the zoom.
		/// </summary>
		public float OptimalWidth()
		{
			Graphics g = CreateGraphics();
			float w = OptimalWidth(g);
			g.Dispose();
			return w*m_zoom;
		}

		/// <summary>
		/// A click on a divider starts a resize, a click on a button presses it, and a click
		/// elsewhere starts a selection when selecting is enabled. For a resize, m_itemLeft holds
		/// the scrolled top of the item; for a selection it holds the click's X.
		/// </summary>
		protected override void OnLButtonDown(MouseEventArgs e)
		{
			bool bTrack;
			int nItem = ItemFromPoint(new Point(e.X, e.Y), out bTrack);
			if(nItem >= 0)
			{
				if(!bTrack && HasButtons)
				{
					// Pressed a button
					m_Pressed = nItem;
					InvalidateItem(m_Pressed);

					OnClickItem(nItem);

					Capture = true;
				}
				else if(bTrack)
				{
					// Dragged the divider
					m_movePos = e.Y;
					m_moveItem = nItem;
					OnBeginMoving(nItem);
					m_itemLeft = (int)GetItemLeftScrolled(nItem);
					Capture = true;
					Cursor = Cursors.HSplit;
				}
				else if(m_Selecting)
				{
					Capture = true;
					m_IsSelecting = true;
					m_FirstSelected = m_LastSelected = nItem;
					m_itemLeft = e.X;
				}
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);

			if(m_IsSelecting)
			{
				bool bTrack;
				int nLastSelected = ItemFromPoint(new Point(m_itemLeft, e.Y), out bTrack);
				if(nLastSelected >= 0)
					m_LastSelected = nLastSelected;
			}
			else if(m_moveItem >= 0)
			{
				// The resize only applies while the pointer is below the item's top. The pixel
				// delta is divided by the zoom because item sizes are stored unzoomed, and the
				// size is clamped at zero.
				if(e.Y != m_movePos && e.Y > m_itemLeft)
				{
					float nDelta = (float)e.Y - m_movePos;
					Items[m_moveItem].width+=nDelta/m_zoom;
					if(Items[m_moveItem].width <= 0)
						Items[m_moveItem].width = 0;
					m_movePos = e.Y;

					Invalidate();
					OnMoving(m_moveItem, Items[m_moveItem].width);
				}
			}
			else
			{
				bool bTrack;
				int nItem = ItemFromPoint(new Point(e.X, e.Y), out bTrack);
				// Shows the split cursor while hovering within 3 pixels of an item's bottom edge.
				if(nItem >= 0 &  bTrack)
					Cursor = Cursors.HSplit;
				else
					Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Adds up zoomed item heights from the top scrolled item until one ends past the point.
		/// Example: at zoom 1 with 20-pixel items, Y=38 gives item 1 as a divider hit, because its
		/// edge at 40 is 2 pixels away. Y=25 gives item 1 without a divider hit.
		/// </summary>
		protected override int ItemFromPoint(Point pt, out bool bTracker)
		{
			int index;
			float left;
			bTracker = false;

			if(m_items == null)
				return -1;
			if(Items.Count == 0)
				return -1;

			Rectangle r = ClientRectangle;
			if(!r.Contains(pt))
				return -1;
			index  = TopScrollItem;
			left   = -1f*this.TopScrollItemVisibleOffset*m_zoom;

			do
			{
				left += Items[index++].width*m_zoom;
			} while (left + 1.5f <= pt.Y && index < Items.Count);

			if(left + 1.5f > pt.Y)
			{
				index--;
				bTracker =  ((left) - pt.Y < 3);
				return index;
			}
			return -1;
		}

		/// <summary>
		/// Fails for an index past the end or an item whose top is scrolled above the client area.
		/// The height comes from the item's width field, unzoomed.
		/// </summary>
		protected override bool GetItemRect(int item, out RectangleF rect)
		{
			rect  = ClientRectangle;
			if(item >= Items.Count)
				return false;
			rect.Y = GetItemLeftScrolled(item);
			if (rect.Top < 0)
				return false;
			rect.Height  = Items[item].width;
			return true;
		}

		/// <summary>
		/// Same rectangle with its top and height multiplied by the zoom, matching painted pixels.
		/// </summary>
		protected override bool GetItemRectZoomed(int item, out RectangleF rect)
		{
			if (GetItemRect(item, out rect))
			{
				rect.Y *= m_zoom;
				rect.Height *= m_zoom;
				return true;
			}
			return false;
		}
	}
	#endregion
}
