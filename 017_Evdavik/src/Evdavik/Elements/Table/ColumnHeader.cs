/*
 * Draws and handles the row of column buttons above a table, or as table button one item filling
 * the whole header. Painting walks the items from the first scrolled-in one, scaled by m_zoom, and
 * stops at the right edge of the clip. A mouse press hits either a button, which is pressed, a
 * divider, where a width drag starts, or, when selecting is enabled, an item, where a selection
 * starts. OnMouseMove then continues whichever of these OnLButtonDown began, using the shared
 * fields m_moveItem, m_movePos, m_itemLeft and m_IsSelecting. ItemFromPoint and GetItemRect both
 * locate items by summing column widths from the scroll position.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Elements.Table
{
	/// <summary>
	/// Header above the table's columns (the horizontal counterpart of RowHeader): paints one button per column,
	/// lets the user drag column dividers and select columns. As table button (IsTableButton) it is the corner
	/// cell with a single item.
	/// </summary>
	public class ColumnHeader : TableHeader
	{
		/// <summary>The corner button of a HeadedTable rather than a column header.</summary>
		public bool IsTableButton { get; set; }
		/// <summary>Lines of header text allowed when the optimal size is computed.</summary>
		public int MaxLines { get; set; } = 3;

		public float OptimalHeight(Graphics g)
		{
			float h = 0;
			// m_items is checked instead of Items, presumably so that a header without items is
			// not given a collection.
			if (m_items == null) return h;
			for (int i = 0; i < Items.Count; i++)
				h = Math.Max(h, Items[i].OptimalHeight(g, MaxLines));
			return h;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			Rectangle cr = e.ClipRectangle;
			// The extra pixel in width and height also covers the right and bottom edge of the
			// clip rectangle.
			e.Graphics.FillRectangle(Background, cr.X, cr.Y, cr.Width + 1, cr.Height + 1);
			if (m_items == null || Items.TotalWidth <= 0 || Items.Count == 0) return;
			// Scrolled headers start at the first visible item, shifted left by the part of it
			// that is scrolled out.
			int index = IsTableButton ? 0 : TopScrollItem;
			float left = IsTableButton ? 0 : -1f * TopScrollItemVisibleOffset;
			int count = Items.Count;
			// Widths and positions are in unzoomed units from here on, so the right edge of the
			// clip is divided by m_zoom.
			e.Graphics.ScaleTransform(m_zoom, m_zoom);
			while (index < count && (IsTableButton || left < cr.Right / m_zoom - ScrollPos))
			{
				// The table button spans the whole client width whatever its item's width is.
				float width = IsTableButton ? ClientRectangle.Width / m_zoom : Items[index].width;
				if (index == FocusedItem)
					e.Graphics.FillRectangle(FocusedBackground, new RectangleF(left, ClientRectangle.Top, width - 1, ClientRectangle.Height / m_zoom - 1));
				Rectangle rect = new Rectangle((int)left, ClientRectangle.Top, (int)width, (int)(ClientRectangle.Height / m_zoom));
				if (HasButtons)
					ControlPaint.DrawBorder3D(e.Graphics, rect, index == m_Pressed ? Border3DStyle.Sunken : Border3DStyle.Raised);
				else
					ControlPaint.DrawBorder3D(e.Graphics, rect, Border3DStyle.Etched, Border3DSide.Right);
				RectangleF text = new RectangleF(left + 1, ClientRectangle.Top + 1, width - 2, ClientRectangle.Height / m_zoom - 2);
				// A pressed button's text moves one pixel right and down to match the sunken
				// border.
				if (index == m_Pressed) text.Offset(1, 1);
				e.Graphics.DrawString(Items[index].name, Items[index].Font, Enabled ? Items[index].foreground : Brushes.LightGray, text, Items[index].StringFormat);
				left += width;
				index++;
			}
			// Undoes the zoom scale so the Graphics is left as it was received.
			e.Graphics.ScaleTransform(1 / m_zoom, 1 / m_zoom);
		}

		protected override void OnLButtonDown(MouseEventArgs e)
		{
			int nItem = ItemFromPoint(new Point(e.X, e.Y), out bool bTrack);
			if (nItem < 0) return;
			if (!bTrack && HasButtons)
			{
				m_Pressed = nItem;
				InvalidateItem(m_Pressed);
				OnClickItem(nItem);
				Capture = true;
			}
			else if (bTrack && Resizeable)
			{
				m_movePos = e.X;
				m_moveItem = nItem;
				OnBeginMoving(nItem);
				// The divider's left limit: OnMouseMove ignores positions at or left of this
				// item's left edge.
				m_itemLeft = (int)GetItemLeftScrolled(nItem);
				Capture = true;
				Cursor = Cursors.VSplit;
			}
			else if (m_Selecting)
			{
				Capture = true;
				m_IsSelecting = true;
				m_FirstSelected = m_LastSelected = nItem;
				// While selecting, m_itemLeft holds the press Y, so OnMouseMove looks items up
				// along that line and only X matters.
				m_itemLeft = e.Y;
			}
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			if (m_IsSelecting)
			{
				int n = ItemFromPoint(new Point(e.X, m_itemLeft), out bool _);
				if (n >= 0) m_LastSelected = n;
			}
			else if (m_moveItem >= 0)
			{
				if (e.X != m_movePos && e.X > m_itemLeft)
				{
					// The screen delta is divided by the zoom: at zoom 2 a 10 pixel move adds 5 to
					// the width, which cannot go below 0.
					Items[m_moveItem].width = Math.Max(0, Items[m_moveItem].width + (e.X - m_movePos) / m_zoom);
					m_movePos = e.X;
					Invalidate();
					OnMoving(m_moveItem, Items[m_moveItem].width);
				}
			}
			else
			{
				int n = ItemFromPoint(new Point(e.X, e.Y), out bool bTrack);
				// Shows the split cursor over a divider when columns can be resized.
				Cursor = n >= 0 && bTrack && Resizeable ? Cursors.VSplit : Cursors.Default;
			}
		}

		/// <summary>The column under the point; bTracker when the point is on (within 3 pixels before) its right divider.</summary>
		protected override int ItemFromPoint(Point pt, out bool bTracker)
		{
			bTracker = false;
			if (m_items == null || Items.Count == 0 || !ClientRectangle.Contains(pt)) return -1;
			if (IsTableButton) return 0;
			int index = TopScrollItem;
			// Widths 50 and 60, zoom 1, no offset, pt.X 40: left becomes 50, 51.5 > 40 stops,
			// result item 0 with bTracker false (50 - 40 >= 3); at pt.X 49 or 51, bTracker is
			// true.
			float left = -1f * TopScrollItemVisibleOffset * m_zoom;
			do
			{
				left += Items[index++].width * m_zoom;
			} while (left + 1.5f <= pt.X && index < Items.Count);
			// Points right of the last item, past the 1.5 pixel tolerance, return -1.
			if (left + 1.5f > pt.X)
			{
				bTracker = left - pt.X < 3;
				return index - 1;
			}
			return -1;
		}

		protected override bool GetItemRect(int item, out RectangleF rect)
		{
			rect = ClientRectangle;
			if (m_items == null || item >= Items.Count) return false;
			if (IsTableButton) return true;
			rect.X = GetItemLeftScrolled(item);
			// An item scrolled out to the left has no visible rectangle.
			if (rect.Left < 0) return false;
			rect.Width = Items[item].width;
			return true;
		}

		protected override bool GetItemRectZoomed(int item, out RectangleF rect)
		{
			if (GetItemRect(item, out rect))
			{
				// Only column rectangles are zoomed; the table button already uses the client
				// rectangle.
				if (!IsTableButton)
				{
					rect.X *= m_zoom;
					rect.Width *= m_zoom;
				}
				return true;
			}
			return false;
		}
	}
}
