using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Evdavik.BaseCtrl.Properties;

namespace Evdavik.TGV
{
	/// <summary>
	/// This DataGridView represents a treeview in a grid.
	/// <remarks>
	/// It contains a hidden collapsable group level column (GroupLevelColumn), a column for the data (GroupTitleColumn)
	/// and a collapse state column (GroupCollapsedColumn).
	/// Title rows are rows with any groups and no group level.
	/// </remarks>
	/// </summary>
	public class TreeGridView : DataGridView
	{
		private string m_GroupTitleColumn;
		private IContainer components = null;

		/// <summary>
		/// The name of the group level column
		/// </summary>
		public string GroupLevelColumn
		{
			get { return m_GroupLevelColumn; }
			protected set { m_GroupLevelColumn = value; }
		}

		/// <summary>
		/// The name of the group collapse state column
		/// </summary>
		public string GroupCollapsedColumn
		{
			get { return m_GroupCollapsedColumn; }
			protected set { m_GroupCollapsedColumn = value; }
		}

		/// <summary>
		/// These names also serve as DataPropertyName. A bound source with columns of these names
		/// fills the level and collapse state directly.
		/// </summary>
		private string m_GroupLevelColumn = "_GroupLevel_";
		private string m_GroupCollapsedColumn = "_GroupCollapsed_";

		public TreeGridView()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// init defaults

			GroupTitleSpan = true;
		}

		/// <summary>
		/// The name of the title column.
		/// </summary>
		public string GroupTitleColumn
		{
			get { return m_GroupTitleColumn; }
			set { m_GroupTitleColumn = value; }
		}

		/// <summary>
		/// TRUE, if the title shall spanned over the entire row.
		/// </summary>
		public bool GroupTitleSpan { get; set; }

		/// <summary>
		/// Sets up the treegridview.
		/// <br/>
		/// This method has to be called in the constructor of the inheriting class.
		/// </summary>
		public void InitializeGroups(bool FindLevelFromGroupTitles)
		{
			// Both hidden columns are added together, so checking the level column alone also
			// covers the collapse column.
			if (!Columns.Contains(m_GroupLevelColumn))
			{
				DataGridViewTextBoxColumn glcol = new DataGridViewTextBoxColumn();
				glcol.Name = m_GroupLevelColumn;
				glcol.HeaderText = m_GroupLevelColumn;
				glcol.DataPropertyName = m_GroupLevelColumn;
				// IsCollapsable unboxes the level with (int), so level values must be int.
				glcol.ValueType = typeof(int);
				glcol.Visible = false;
				glcol.SortMode = DataGridViewColumnSortMode.NotSortable;
				Columns.Add(glcol);

				DataGridViewTextBoxColumn gccol = new DataGridViewTextBoxColumn();
				gccol.Name = m_GroupCollapsedColumn;
				gccol.HeaderText = m_GroupCollapsedColumn;
				gccol.DataPropertyName = m_GroupCollapsedColumn;
				// IsCollapsed unboxes with (bool), so collapse values must be bool or null/DBNull.
				gccol.ValueType = typeof(bool);
				gccol.Visible = false;
				gccol.SortMode = DataGridViewColumnSortMode.NotSortable;
				Columns.Add(gccol);

				// The title column is hidden because OnRowPostPaint draws the title over the row
				// itself.
				if (!string.IsNullOrEmpty(m_GroupTitleColumn))
					Columns[m_GroupTitleColumn].Visible = false;
			}

			// Every row whose title cell holds a non-empty string gets level 1, and any level
			// already there is overwritten.
			if (FindLevelFromGroupTitles && !string.IsNullOrEmpty(m_GroupTitleColumn))
				// any rows with a group title but no group level will be asigned level 1
				foreach (DataGridViewRow gr in Rows)
				{
					if (!string.IsNullOrEmpty(gr.Cells[m_GroupTitleColumn].Value as string))
						gr.Cells[m_GroupLevelColumn].Value = 1;
				}
		}

		public bool AllowCollapseGroups { get; set; }

		protected override void OnRowHeightChanged(DataGridViewRowEventArgs e) { base.OnRowHeightChanged(e); }


		protected bool IsGroupTitleRow(DataGridViewRow row)
		{
			if (string.IsNullOrEmpty(m_GroupTitleColumn))
				return false;
			// Any non-null, non-DBNull title makes a title row, including an empty string.
			if (row.Cells[m_GroupTitleColumn].Value != null)
				return !DBNull.Value.Equals(row.Cells[m_GroupTitleColumn].Value);
			return false;
		}

		/// <summary>
		/// Find group header rows.
		/// </summary>
		/// <param name="index">In: row index</param>
		/// <param name="level">Readonly or Readwrite: level of the group header</param>
		/// <param name="label">Readonly or Readwrite: label to display, if level found</param>
		/// <returns>true, if the row is a group header row with the specified level.</returns>
		public bool IsGroupHeader(int index, ref int level, ref string label)
		{
			// level and label are written only when the method returns true. Otherwise the
			// caller's values stay untouched.
			if (IsGroupTitleRow(index))
			{
				level = RowGroupLevel(index);
				label = (string)Rows.SharedRow(index).Cells[m_GroupTitleColumn].FormattedValue;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Tests whether the specified row is a group header row, i.e. a row containing a label and a level.
		/// <param name="index">Row index</param>
		/// <returns>true, if  the row has a valid label and a valid level</returns>
		/// </summary>
		protected bool IsGroupTitleRow(int index)
		{
			return IsGroupTitleRow(Rows[index]);
		}


		/// <summary>
		/// Recursively shows the rows until the next row with the same or lowe level than the grouprow.
		/// </summary>
		/// <param name="grouprow"></param>
		/// <param name="bShow"></param>
		/// <returns></returns>
		protected int ShowGroupLines(int grouprow, bool bShow)
		{
			// A row with no level counts as 0, so it ends every group. Rows inside a group need a
			// level greater than the heading's.
			int children = RowGroupLevel(grouprow);
			for (int r = grouprow + 1; r < Rows.Count; r++)
			{
				if (RowGroupLevel(r) <= children)
					return r - 1;
				DataGridViewRow Row = Rows[r];
				Row.Visible = bShow;

				// recursive change of all displayed subgroups
				if (IsCollapsable(Row.Index))
					r = ShowGroupLines(Row.Index, bShow && !IsCollapsed(Row.Index));
			}
			return Rows.Count - 1;
		}

		/// <summary>
		/// Collapses or expands a group.
		/// </summary>
		/// <param name="index">The row containing the grouoheader.</param>
		/// <param name="collapse">TRUE = collapse group, FALSE = expand group.</param>
		protected void CollapseGroup(int index, bool collapse)
		{
			ShowGroupLines(index, !collapse);
			// The state is stored in the hidden column, so it stays with the row and its bound
			// data.
			Rows[index].Cells[m_GroupCollapsedColumn].Value = collapse;
			InvalidateRow(index);
		}

		/// <summary>
		/// Collapses the group.
		/// </summary>
		/// <param name="index">The row containing the group heading.</param>
		public void CollapseGroup(int index) { CollapseGroup(index, true); }

		/// <summary>
		/// Expands the group.
		/// </summary>
		/// <param name="index">The row containing the group heading.</param>
		public void ExpandGroup(int index) { CollapseGroup(index, false); }

		/// <summary>
		/// Collapses or expands the group.
		/// </summary>
		/// <param name="index">The row containing the group heading.</param>
		public void ToggleGroup(int index) { CollapseGroup(index, !IsCollapsed(index)); }

		/// <summary>
		/// Tests whether the specified group is collapsed.
		/// </summary>
		/// <param name="index">Row containing the specified group header info.</param>
		/// <returns>TRUE, if the group is collapsed.</returns>
		public bool IsCollapsed(int index)
		{
			object c = Rows[index].Cells[m_GroupCollapsedColumn].Value;
			// null or DBNull means expanded.
			if (c == null) return false;
			if (c == DBNull.Value) return false;
			return (bool)c;
		}

		/// <summary>
		/// Tests whether the specified row is a collapsable group, i.e. it has a valid group level &gt; 0.
		/// </summary>
		/// <param name="index">Row containing the group level.</param>
		/// <returns>True, if the specified row contains a group level &gt; 0.</returns>
		public bool IsCollapsable(int index)
		{
			object c = Rows[index].Cells[m_GroupLevelColumn].Value;
			if(c == null || DBNull.Value.Equals(c)) return false;
			// A negative level still nests rows (RowGroupLevel takes its absolute value) but gets
			// no collapse icon or toggle.
			return (int)c > 0;
		}

		/// <summary>
		/// Returns the level of the specified row.
		/// </summary>
		/// <param name="index">Row containing the group level.</param>
		/// <returns>Value of the group level cell or 0.</returns>
		private int RowGroupLevel(int index)
		{
			object val = Rows[index].Cells[m_GroupLevelColumn].Value;
			if (val == null || DBNull.Value.Equals(val)) return 0;
			return Math.Abs((int)val);
		}

		#region CollaspeUI

		protected override void OnColumnWidthChanged(DataGridViewColumnEventArgs e)
		{
			base.OnColumnWidthChanged(e);
			// Title text spans several columns, so the whole grid is repainted, not just the
			// resized column.
			Invalidate();
		}

		/// <summary>
		/// Icons are indented by one icon width per level. With 16 px icons, level 1 sits at x 20
		/// and level 2 at x 36, 3 px below the row top. These must match the drawing in
		/// OnRowPostPaint.
		/// </summary>
		protected Rectangle CollapsIconBounds(int level) => new Rectangle(20 + Resources.CollapsePlus.Width * (level - 1), 3, 16, 16);

		protected override void OnRowHeaderMouseClick(DataGridViewCellMouseEventArgs e)
		{
			base.OnRowHeaderMouseClick(e);
			if (IsCollapsable(e.RowIndex))
			{
				// e.Location is relative to the header cell, the same frame as CollapsIconBounds.
				// Only a click on the icon toggles the group.
				if (CollapsIconBounds(RowGroupLevel(e.RowIndex)).Contains(e.Location))
				{
					ToggleGroup(e.RowIndex);
				}
			}
		}

		/// <summary>
		/// Gives a group title foreground brush.
		/// <remarks>
		/// The brush is owned by the caller and should be disposed afterwards.
		/// </remarks>
		/// </summary>
		/// <param name="e"></param>
		/// <returns></returns>
		protected virtual Brush GetGroupForegroundBrush(DataGridViewRowPostPaintEventArgs e)
		{
			if ((e.State & DataGridViewElementStates.Selected) == DataGridViewElementStates.Selected)
				return new SolidBrush(e.InheritedRowStyle.SelectionForeColor);
			return new SolidBrush(e.InheritedRowStyle.ForeColor);
		}

		/// <summary>
		/// Gibt einen Gruppentitelhintergrund zurück.
		/// <remarks>
		/// Der Pinsel wird von der Aufrufer erstellt und soll danach manuell entsorgt werden.
		/// </remarks>
		/// </summary>
		/// <param name="e"></param>
		/// <param name="rowBounds"></param>
		/// <returns></returns>
		protected virtual Brush GetGroupBackgroundBrush(DataGridViewRowPostPaintEventArgs e, Rectangle rowBounds)
		{
			// The gradient runs from 50 px above the row bottom to the bottom. A row lower than 50
			// px shows only the lighter lower part.
			return new LinearGradientBrush(new Point(0, rowBounds.Bottom - 50), new Point(0, rowBounds.Bottom), Color.RoyalBlue, Color.LightBlue);

		}

		/// <summary>
		/// The function is called with the bounds of the title text.
		/// If GroupTitleSpan is set, the text will be clipped.
		/// </summary>
		/// <param name="e">Function parameters</param>
		/// <param name="textArea">The area to draw the text</param>
		/// <param name="forebrush">The brush provided by GetGroupForegroundBrush().</param>
		protected virtual void OnGroupTitlePaint(DataGridViewRowPostPaintEventArgs e, Rectangle textArea, Brush forebrush)
		{
			object v = Rows.SharedRow(e.RowIndex).Cells[m_GroupTitleColumn].Value;
			if (v != null)
			{
				string title = v.ToString();
				// set up clipping
				var clip = (RectangleF)textArea;
				// The clip starts right of the row headers so that scrolled text cannot paint over
				// the headers or icons. Example: with X = -30 and RowHeadersWidth 41, the width
				// shrinks by 72 and X becomes 42.
				clip.Width -= (RowHeadersWidth + 1 - clip.X);
				clip.X = RowHeadersWidth + 1;

				// The previous clip is restored afterwards so later painting on this Graphics is
				// not limited to the title area.
				var gclip = e.Graphics.ClipBounds;
				e.Graphics.SetClip(clip);

				e.Graphics.DrawString(title, e.InheritedRowStyle.Font, forebrush, (RectangleF)textArea);

				// reset clipping
				e.Graphics.SetClip(gclip);
			}
		}

		protected override void OnRowPostPaint(DataGridViewRowPostPaintEventArgs e)
		{
			try
			{
				if (IsGroupTitleRow(e.RowIndex))
				{
					int level = RowGroupLevel(e.RowIndex);

					// draw collapsIcon if collapsable
					if (IsCollapsable(e.RowIndex))
					{
						Image img = IsCollapsed(e.RowIndex) ? Resources.CollapsePlus : Resources.CollapseMinus;
						Region saveclip = e.Graphics.Clip;
						// The icon is clipped to the row header area so it never spills into the
						// cells.
						e.Graphics.SetClip(new Rectangle(0, 0, RowHeadersWidth, Height));
						e.Graphics.DrawImageUnscaled(img, 20 + Resources.CollapsePlus.Width * (level - 1), e.RowBounds.Top + 3);
						e.Graphics.Clip = saveclip;
					}

					if (GroupTitleSpan)
					{
						// show row title in first column, so cut off area over frozen columns
						Rectangle rtitle = new Rectangle(RowHeadersWidth, e.RowBounds.Top, Columns.GetColumnsWidth(DataGridViewElementStates.Visible) - HorizontalScrollingOffset + 1, e.RowBounds.Height);

						Brush forebrush = null;

						try
						{
							forebrush = GetGroupForegroundBrush(e);

							// determine title bounds: full width and text height aligned to one line
							Rectangle tbounds = rtitle;
							// The text is shifted left by the scroll offset so it scrolls with the
							// grid. OnGroupTitlePaint clips whatever would fall under the headers.
							tbounds.X -= HorizontalScrollingOffset;
							tbounds.Width += HorizontalScrollingOffset;
							tbounds.Y += 1;
							// Integer division trims the height to whole text lines. A 25 px row
							// with a 13 px font gives 13.
							tbounds.Height = tbounds.Height / e.InheritedRowStyle.Font.Height * e.InheritedRowStyle.Font.Height;

							using (Brush bkbrush = GetGroupBackgroundBrush(e, rtitle))
							{
								// The fill is 1 px smaller on the right and bottom so the grid
								// lines remain visible.
								e.Graphics.FillRectangle(bkbrush, new Rectangle(rtitle.Location, new Size(rtitle.Width - 1, rtitle.Height - 1)));
							}

							OnGroupTitlePaint(e, tbounds, forebrush);
						}
						finally
						{
							// The foreground brush belongs to this method and is released even if
							// the background or title painting throws.
							forebrush.Dispose();
						}

						// draw selcet rectangle
						if (CurrentCellAddress.Y == e.RowIndex)
							e.DrawFocus(rtitle, true);

					}
				}
				else
					base.OnRowPostPaint(e);
			}
			catch (Exception) { }
		}
		protected override void OnRowPrePaint(DataGridViewRowPrePaintEventArgs e)
		{
			base.OnRowPrePaint(e);
			// Focus painting is removed for every row, plain rows included.
			e.PaintParts &= ~DataGridViewPaintParts.Focus;
		}

		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// TreeGridView
			// 
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}

}
