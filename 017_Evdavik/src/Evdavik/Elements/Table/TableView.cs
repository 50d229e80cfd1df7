using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Elements.Table
{
	public class TableView : System.Windows.Forms.UserControl
	{
		#region event definitions

		public delegate void HorzScrollHandler(float pos);
		public event HorzScrollHandler HorzScroll;
		protected virtual void OnHorzScroll(float pos)
		{
			if (HorzScroll != null)
				HorzScroll(pos);
		}

		public delegate void VertScrollHandler(float pos);
		public event VertScrollHandler VertScroll;
		protected virtual void OnVertScroll(float pos)
		{
			if (VertScroll != null)
				VertScroll(pos);
		}

		public enum FocusDirection { Horizontal = 1, Vertical = 2 };
		public delegate void FocusChangedHandler(FocusDirection direction, System.Drawing.Point Focus);
		public event FocusChangedHandler FocusChanged;
		protected virtual void OnFocusChanged(FocusDirection direction)
		{
			if (FocusChanged != null)
				FocusChanged(direction, m_Focus.cell);
		}

		//args - Selected area
		public delegate void SelectionChangedHandler(System.Drawing.Rectangle selection);
		public event SelectionChangedHandler SelectionChanged;
		protected virtual void OnSelectionChanged(System.Drawing.Rectangle selection)
		{
			if (SelectionChanged != null)
				SelectionChanged(m_Selection.cells);
		}

		public delegate void MouseOnCellHandler(MouseOnCellArgs arg);
		public event MouseOnCellHandler MouseOnCell;
		protected virtual void OnMouseOnCell(MouseOnCellArgs arg)
		{
			if (MouseOnCell != null)
				MouseOnCell(arg);
		}

		public delegate void AddLocalMenuCommandsHandler(LocalMenuArgs args);
		public event AddLocalMenuCommandsHandler AddLocalMenuCommands;
		protected virtual void OnAddLocalMenuCommands(LocalMenuArgs args)
		{
			if (AddLocalMenuCommands != null)
				AddLocalMenuCommands(args);
		}

		//args - new cell value
		public delegate void CellChangedHandler(BaseTableMatrix.CellChangedArgs c);
		public event CellChangedHandler CellChanged;
		public virtual void OnCellChanged(BaseTableMatrix.CellChangedArgs c)
		{
			if (CellChanged != null)
				CellChanged(c);
		}

		public delegate void CellChangingHandler(BaseTableMatrix.CellChangingArgs c);
		public event CellChangingHandler CellChanging;
		public virtual void OnCellChanging(BaseTableMatrix.CellChangingArgs c)
		{
			if (CellChanging != null)
				CellChanging(c);
		}

		#endregion

		//for background the area outside the table
		protected Brush m_emptyBackground;

		//notifies all instances about a changed default background
		protected delegate void EmptyHandlder();
		protected static event EmptyHandlder DefaultEmptyBackgroundChanged;

		[ExternalSwitchAttribute("Tabelle leerer Hintergrund", Category = "Application;Farben")]
		public static Brush DefaultEmptyBackground
		{
			get
			{
				return TableView.m_defaultEmptyBackground;
			}
			set
			{
				TableView.m_defaultEmptyBackground = value;
				if (TableView.DefaultEmptyBackgroundChanged != null)
					TableView.DefaultEmptyBackgroundChanged();
			}
		}


		protected static Brush m_defaultEmptyBackground = Brushes.DarkSeaGreen;

		protected void OnDefaultEmptyBackgroundChanged()
		{
			if (m_emptyBackground == null)
			{
				Invalidate();
			}
		}

		public Brush EmptyBackground
		{
			get
			{
				if (m_emptyBackground != null)
					return m_emptyBackground;
				return m_defaultEmptyBackground;
			}
			set
			{
				m_emptyBackground = value;
			}
		}




		//Activity
		private System.ComponentModel.Container components = null;

		//Data	
		private BaseTableMatrix m_matrix;

		//contains the format used for display the table
		public CellFormat format;

		#region table state definitions

		protected cellPoint m_Focus;
		protected cellRectangle m_Selection;		//selection is based on the cell GUI representation

		protected enum ScrollTable
		{
			/// <summary>
			/// These values are kept clear of ordinary row and column indexes.
			/// </summary>
			BEGIN_OF_LINE = 2147418112,
			END_OF_LINE = 2147418113,
			BEGIN_OF_TABLE = 2147418114,
			END_OF_TABLE = 2147418115,
			HOME = 2147418116
		}

		private enum tableflags
		{
			TV_VIEWGRID = 0x0001,		// Wheter the grid should be shown
			TV_PRINTGRID = 0x0002,		// and also be printed
			TV_SELECTING = 0x0008,		// Indicates wether a mouse-controlled selection process is going on
			TV_INITED = 0x0010,
			TV_FOCUSHIDDEN = 0x0020,
			TV_AUTOSCROLL = 0x0040,
			TV_EDITABLE = 0x0100,		 // table can be edited manually - independed of data area states
			TV_COLSPAN = 0x0400,		//allow column span
			TV_VIEWFORMULA = 0x0800,	//allows the view of cell formula
			TV_PASTE_TAB = 0x1000,
			TV_PASTE_SPACE = 0x2000,	//special copy & paste
			TV_PASTE_LIST = 0x4000,		//column list from clipboard
			TV_PASTE_MASK = 0xF000,  //mask covering all paste flags
			TV_OWNERDRAWN = 0x00010000,
			TV_VIEWPAGEBREAK = 0x00020000
		};


		private tableflags m_Flags;
		private ITableEdit m_TableEdit;

		#endregion



		//set for temporary selection - cells from m_selectionStart to GUI fokus cell
		protected cellPoint m_selectionStart;

		protected cellPoint m_expandTo;

		//message map WM_SCROLL
		private const int WM_HSCROLL = 0x0114;
		private const int WM_VSCROLL = 0x0115;
		private const int WM_CONTEXTMENU = 0x007B;

		//reflects the actual scaling factor
		protected float m_zoom;

		public float zoom
		{
			get
			{
				return m_zoom;
			}
		}

		#region construction

		public TableView()
		{
			InitializeComponent();

			m_Focus = new cellPoint(-1, -1);

			m_zoom = 1;

			format = new CellFormat();

			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			UpdateStyles();

			BackColor = Color.Transparent;

			Editable = true;
			ViewGrid = true;
			PrintGrid = true;
			ViewPageBreak = false;

			// A static event: each instance stays subscribed, and repaints when the shared default
			// changes, but only if it has no own brush.
			DefaultEmptyBackgroundChanged += new EmptyHandlder(OnDefaultEmptyBackgroundChanged);
		}

		public BaseTableMatrix matrix
		{
			get
			{
				return m_matrix;
			}
			set
			{
				Initialize(value);
			}
		}

		/// <summary>
		/// enables the control to be work with the matrix
		/// </summary>
		/// <param name="m">details rows, columns and data to be shown</param>
		public virtual void Initialize(BaseTableMatrix m)
		{
			if (m_matrix != null)
			{
				// Handlers are removed from the previous matrix so it no longer repaints or raises
				// events on this view.
				m_matrix.CellChanged -= this.OnMatrixCellChanged;
				m_matrix.CellChanging -= this.OnMatrixCellChanging;
				m_matrix.DimensionChanged -= this.OnDimensionChanged;
			}

			m_matrix = m;


			if (m_matrix != null)
			{
				m_matrix.CellChanged += this.OnMatrixCellChanged;
				m_matrix.CellChanging += this.OnMatrixCellChanging;
				m_matrix.DimensionChanged += this.OnDimensionChanged;

				OnDimensionChanged(m);

				// A focus outside the new matrix is reset to empty; OnDimensionChanged above
				// already does this, so this is a second guard.
				if (m_Focus.X >= m.Columns || m_Focus.Y >= m.Rows)
					m_Focus = new cellPoint(-1, -1);
			}
			else
			{
				m_Focus = new cellPoint(-1, -1);
				// With no matrix the selection is clipped to zero size, which leaves it empty.
				m_Selection.Intersect(0, 0);
			}
		}



		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				DefaultEmptyBackgroundChanged -= new EmptyHandlder(OnDefaultEmptyBackgroundChanged);
				if (components != null)
					components.Dispose();
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// Necessary method for designer support - do not use the code editor to change this.
		/// </summary>
		private void InitializeComponent()
		{
			Name = "TableView";
		}

		#endregion construction

		#region EDIT Control/Mode

		protected Control EditControl
		{
			get
			{
				if (m_TableEdit != null)
					return m_TableEdit.Control;
				return null;
			}
		}

		public ITableEdit TableEdit
		{
			get
			{
				return this.m_TableEdit;
			}
			set
			{
				// The old edit control is removed from Controls before the new editor replaces it,
				// so only one editor control is hosted at a time.
				if (m_TableEdit != null && m_TableEdit.Control != null)
					Controls.Remove(m_TableEdit.Control);

				m_TableEdit = value;

				if (m_TableEdit != null && m_TableEdit.Control != null)
				{
					// The handle is created first so the control can be added and take focus at
					// once.
					if (!m_TableEdit.Control.Created)
						m_TableEdit.Control.CreateControl();

					Controls.Add(m_TableEdit.Control);

					m_TableEdit.Control.Focus();
				}
			}
		}

		#endregion

		#region flags

		void SetFlag(tableflags mask, bool v)
		{
			if (v)
				m_Flags |= mask;
			else
				m_Flags &= ~mask;
		}


		public bool ViewGrid
		{
			get { return (int)(m_Flags & tableflags.TV_VIEWGRID) != 0; }
			set { SetFlag(tableflags.TV_VIEWGRID, value); }
		}

		public bool PrintGrid
		{
			get { return (int)(m_Flags & tableflags.TV_PRINTGRID) != 0; }
			set { SetFlag(tableflags.TV_PRINTGRID, value); }
		}


		public bool ViewPageBreak
		{
			get { return (m_Flags & tableflags.TV_VIEWPAGEBREAK) != 0; }
			set { SetFlag(tableflags.TV_VIEWPAGEBREAK, value); }
		}

		[Browsable(false)]
		public bool Selecting
		{
			get { return (m_Flags & tableflags.TV_SELECTING) != 0; }
			set { SetFlag(tableflags.TV_SELECTING, value); }
		}


		[Browsable(false)]
		public bool Initited
		{
			get { return (int)(m_Flags & tableflags.TV_INITED) != 0; }
			set { SetFlag(tableflags.TV_INITED, value); }
		}

		public bool FocusHidden
		{
			get { return (int)(m_Flags & tableflags.TV_FOCUSHIDDEN) != 0; }
			set { SetFlag(tableflags.TV_FOCUSHIDDEN, value); }
		}

		public bool Editable
		{
			get { return (m_Flags & tableflags.TV_EDITABLE) != 0; }
			set { SetFlag(tableflags.TV_EDITABLE, value); }
		}


		[Browsable(false)]
		private tableflags PasteFlags
		{
			get { return m_Flags & tableflags.TV_PASTE_MASK; }
			// Replaces only the paste bits covered by TV_PASTE_MASK and keeps all other flags.
			set { m_Flags = (value & tableflags.TV_PASTE_MASK) | (m_Flags & ~tableflags.TV_PASTE_MASK); }
		}

		public bool ColSpan
		{
			get { return (int)(m_Flags & tableflags.TV_COLSPAN) != 0; }
			set { SetFlag(tableflags.TV_COLSPAN, value); }
		}

		#endregion

		#region property access

		[Browsable(false)]
		public System.Drawing.Point CellFocus
		{
			get
			{
				return m_Focus.cell;
			}
			set
			{
				SetFocus(value.X, value.Y);
			}
		}

		[Browsable(false)]
		public System.Drawing.Rectangle CellSelection
		{
			get
			{
				return m_Selection.cells;
			}
			set
			{
				m_Selection = new cellRectangle(value);
			}
		}

		#endregion

		#region misc

		private void EnableFocus()
		{
			// FocusHidden set to true hides the focus rectangle (ValidFocus fails), so EnableFocus
			// hides and DisableFocus shows it.
			FocusHidden = true;
		}


		private void DisableFocus()
		{
			FocusHidden = false;
		}

		public float OptimalColumnWidth(int column, System.Drawing.Graphics g)
		{
			return 0;
		}

		public void RowCountChanged()
		{
			PerformLayout();
		}

		public void ColumnCountChanged()
		{
			PerformLayout();
		}

		#endregion

		#region Paint/Draw Routines

		/// <summary>
		/// Empty so the background is not erased before OnPaint; OnPaint fills every area itself,
		/// which avoids flicker.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			// The cursor is hidden only when it is over the control and shown again in finally, so
			// an exception cannot leave it hidden.
			bool hide_cursor = ClientRectangle.Contains(PointToClient(Cursor.Position)); //trick to prevent unnecessary cursor blinking
			if (hide_cursor) Cursor.Hide();

			try
			{
				base.OnPaint(e);
				if (m_matrix != null && m_matrix.Rows != 0 && m_matrix.Columns != 0) //if table is not empty
				{
					OnDraw(e.Graphics);
					DrawSelectionRect(e.Graphics);
					DrawFocusRect(e.Graphics);
				}
				else //fill background of window
					e.Graphics.FillRectangle(EmptyBackground, e.Graphics.VisibleClipBounds);
			}
			catch (Exception)
			{
				return;
			}
			finally
			{
				if (hide_cursor) Cursor.Show();
			}
		}

		private void DrawCells(ref DRAWCELLSTRUCT dcs, out PointF BottomRight, cellRectangle cellRect, tableRect clip, DrawFlags flags)
		{
			#region calculates which cells should be drawn and paint

			cellRectangle cr = clip.CellRect;
			RectangleF control = new RectangleF();

			PointF ul = new tableRect(this, cr.Location).WindowRectScrolled.Location;

			control.X = ul.X;
			control.Width = 0F;

			for (dcs.col = cr.cells.Left; dcs.col < cr.cells.Right; dcs.col++)
			{
				control.X = control.Right;
				control.Width = m_matrix.Column[dcs.col].width;

				int step = 1;

				control.Y = ul.Y;
				control.Height = 0F;

				for (dcs.row = cr.cells.Top; dcs.row < cr.cells.Bottom; dcs.row += step)
				{
					control.Y = control.Bottom;
					control.Height = m_matrix.Row[dcs.row].height;

					#region Attention: this in three is a test to do a ColSpan. In fact this must be done by the cell editor and not here.
					DRAWCELLSTRUCT tmp_dcs = dcs;
					RectangleF tmp_control = control; //changes to the control rect should be a second time changing it

					if (ColSpan)
					{
						// GetColSpan currently always returns 1, so the 0 and -1 branches are
						// never taken while it stays that way.
						if ((step = GetColSpan(tmp_dcs.row, tmp_dcs.col)) == 0) //Extend from current column until the end of the table
						{
							tmp_control.Width = m_matrix.Column.GetSpanWidth(m_matrix.Column.Count - 1, tmp_dcs.col);
						}
						else if (step == -1)
						{
							if (cr.cells.Left > 0)
								continue;
							else
							{
								step = 0; //affects inner for loop -> evaluate next row
								tmp_dcs.col = 0;
								tmp_control.X = m_matrix.Column.ItemLeft(0);
								tmp_control.Width = m_matrix.Column.last.width;
							}
						}
					}
					#endregion

					BaseTableMatrix.TableCell cell = matrix[tmp_dcs.row, tmp_dcs.col];
					CellEditor editor = matrix.GetCellEditor(tmp_dcs.row, tmp_dcs.col);
					editor.PaintAll(tmp_dcs.graphics, new CellArgs(this, cell, tmp_control), flags);
				}
			}

			BottomRight = new PointF(control.Right, control.Bottom);

			#endregion
		}

		public CellState state(cellPoint cell)
		{
			CellState state = 0;
			if (m_Focus.Equals(cell)) state |= CellState.focused;
			if (m_Selection.Contains(cell)) state |= CellState.selected;
			return state;
		}

		private void OnDraw(System.Drawing.Graphics graphics)
		{
			//common preparations
			graphics.ScaleTransform(m_zoom, m_zoom);

			cellRectangle visCellRect = GetVisibleCellRect();

			tableRect cr = new tableRect(this, graphics.VisibleClipBounds, tableRect.coType.windowscrolled);  //clip rect

			if (!cr.IsEmpty)
			{
				PointF BottomRight = new PointF(0, 0); //used to find out the amount of unused area
				if (!visCellRect.IsEmpty)
				{
					if (ViewPageBreak)
					{
						matrix.renderprint();
					}

					#region draw the cells

					DRAWCELLSTRUCT dcs = new DRAWCELLSTRUCT();
					dcs.graphics = graphics;
					DrawCells(ref dcs, out BottomRight, visCellRect, cr, DrawFlags.background | DrawFlags.content);

					#endregion

					#region draw the frame around the cells

					tableRect table = new tableRect(this, visCellRect);

					float x = table.WindowRectScrolled.Left;

					//lines
					Pen LineColor = new Pen(Brushes.Black, (float)Math.Max(0.5, (1.0F / m_zoom)));
					Pen BackColor = new Pen(ViewGrid ? Brushes.LightGray : Brushes.Transparent, 1.0F / m_zoom);
					Pen pageb = null;
					if (this.ViewPageBreak)
					{
						pageb = new Pen(ViewGrid ? Color.Blue : Color.Transparent, 1.5f / m_zoom);
						pageb.DashStyle = DashStyle.Dash;
					}

					PointF pt = new PointF(x, table.WindowRectScrolled.Top);
					graphics.DrawLine(BackColor, pt, new PointF(x, BottomRight.Y)); //before the first column

					if (this.ViewPageBreak && matrix.PageFirstColumn(visCellRect.cells.Left))
						graphics.DrawLine(pageb, pt, new PointF(x, BottomRight.Y));







					//vertical lines
					for (int c = visCellRect.cells.Left; c < visCellRect.cells.Right; c++)
					{
						x += m_matrix.Column[c].width;

						pt = new PointF(x, table.WindowRectScrolled.Top);

						if (c == matrix.Columns - 1) //for the right border of the table
							graphics.DrawLine(LineColor, pt, new PointF(x, BottomRight.Y));
						else
							if (this.ColSpan)
							{
								// The running position starts from the table's top edge and is
								// then used as the end of each vertical line segment.
								float last_y = table.WindowRectScrolled.Top; //Rückverfolgen der einzelnen geschriebenen Linien
								for (int r = visCellRect.cells.Top; r < visCellRect.cells.Bottom; r++)
								{
									last_y += m_matrix.Row[r].height;
									if (GetColSpan(r, c) == 1)
										graphics.DrawLine(BackColor, pt, new PointF(x, last_y));

									pt = new PointF(x, last_y);
								}
							}
							else
								graphics.DrawLine(BackColor, pt, new PointF(x, BottomRight.Y));

						if (this.ViewPageBreak && matrix.PageLastColumn(c))
							graphics.DrawLine(pageb, pt, new PointF(x, BottomRight.Y));
					}

					// From here x holds a vertical position and y a horizontal one; the horizontal
					// lines are drawn from y to BottomRight.X at height x.
					x = table.WindowRectScrolled.Top;

					float y = table.WindowRectScrolled.Left;

					if (this.ViewPageBreak && matrix.PageFirstRow(visCellRect.cells.Top))
						graphics.DrawLine(pageb, y, x, BottomRight.X, x);


					//horizontal lines
					for (int r = visCellRect.cells.Top; r < visCellRect.cells.Bottom; r++)
					{
						x += m_matrix.Row[r].height;
						// The last row of the table gets the black border pen; inner rows get the
						// grid pen. The -1 puts the line inside the row.
						graphics.DrawLine((r == m_matrix.Rows - 1 ? LineColor : BackColor), y, x - 1, BottomRight.X, x - 1);

						if (this.ViewPageBreak && matrix.PageLastRow(r))
							graphics.DrawLine(pageb, y, x - 1, BottomRight.X, x - 1);
					}

					DrawCells(ref dcs, out BottomRight, visCellRect, cr, DrawFlags.frame);

					LineColor.Dispose();
					BackColor.Dispose();
					if (pageb != null)
						pageb.Dispose();

					#endregion


				}

				//make the other parts of the window that fit the table empty
				if ((BottomRight.X * m_zoom) < Width || (BottomRight.Y * m_zoom) < Height)
				{
					// Region is built in table units because the graphics is already scaled by
					// m_zoom; the table area, plus a one-unit margin, is cut out so only the
					// unused area is filled.
					Region empty_region = new Region(new RectangleF(0, 0, Width / m_zoom, Height / m_zoom));

					//Attention: maybe +1 is to small because of rounding errors
					empty_region.Exclude(new RectangleF(0, 0, BottomRight.X + 1, BottomRight.Y + 1));

					graphics.FillRegion(EmptyBackground, empty_region);

					empty_region.Dispose();
				}
			}

			// Undoes the earlier ScaleTransform so the selection and focus frames drawn after
			// OnDraw use unscaled pixels.
			graphics.ScaleTransform(1 / m_zoom, 1 / m_zoom);
		}

		#endregion

		#region Focus

		private bool ValidFocus()
		{
			return (!FocusHidden &&
					(!m_Focus.IsEmpty) &&
					(m_Focus.X < m_matrix.Columns) &&
					(m_Focus.Y < m_matrix.Rows));
		}

		private void InvalidateFocusRect()
		{
			if (!ValidFocus())
				return;


			tableRect focus = new tableRect(this, m_Focus);
			RectangleF rect = focus.WindowRectScrolledZoomed;

			// The rectangle is shrunk inside the cell so the dotted frame is not covered by the
			// grid lines.
			rect.X += 1 * m_zoom;
			rect.Width -= 2 * m_zoom;
			rect.Height -= 2 * m_zoom;
			Invalidate(Rectangle.Ceiling(rect));
		}

		private void DrawFocusRect(Graphics graphics)
		{
			if (!ValidFocus())
				return;


			tableRect focus = new tableRect(this, m_Focus);

			RectangleF rect = focus.WindowRectScrolledZoomed;

			rect.X += 1 * m_zoom;
			rect.Width -= 2 * m_zoom;
			rect.Height -= 2 * m_zoom;

			Cursor.Hide();
			ControlPaint.DrawFocusRectangle(graphics, Rectangle.Ceiling(rect));
			Cursor.Show();
		}

		#endregion

		/// <summary>
		/// draw a frame around current selection
		/// </summary>
		/// <param name="graphics"></param>
		private void DrawSelectionRect(Graphics graphics)
		{
			if (!HasSelection())
				return;

			tableRect rect = new tableRect(this, m_Selection);

			RectangleF r = rect.WindowRectScrolledZoomed;

			r.X += 1 * m_zoom;
			r.Width -= 2 * m_zoom;
			r.Height -= 2 * m_zoom;

			Rectangle clientRect = Rectangle.Ceiling(r);
			// The selection frame is three pixels thick: the inner rectangle is inset by 3 on each
			// side.
			Rectangle innerRect = new Rectangle(clientRect.X + 3, clientRect.Y + 3, clientRect.Width - 6, clientRect.Height - 6);

			Cursor.Hide();
			ControlPaint.DrawSelectionFrame(graphics, true, clientRect, innerRect, Color.Gray);
			Cursor.Show();
		}

		#region coordinate handling

		private void InvalidateCell(cellPoint pt)
		{
			Invalidate(Rectangle.Ceiling(new tableRect(this, pt).WindowRectScrolledZoomed));
		}

		private bool GetCellFromPoint(System.Windows.Forms.MouseEventArgs e, out cellPoint cell)
		{
			if (m_matrix == null)
			{
				cell = default(cellPoint);
                return false;
			}

			// The mouse position is moved into table units by removing the scroll offset (negative
			// when scrolled) and dividing by the zoom.
			cell = new cellPoint(new Point(m_matrix.Column.ItemFromPos((e.X - AutoScrollPosition.X) / m_zoom),
											m_matrix.Row.ItemFromPos((e.Y - AutoScrollPosition.Y) / (m_zoom))));

			//check wether the found coordinates were valid
			return new cellRectangle(new Rectangle(0, 0, m_matrix.Column.Count, m_matrix.Rows)).Contains(cell);
		}

		private bool IsCellVisible(int col, int row)
		{
			return IsCellVisible(new cellPoint(new Point(col, row)));
		}

		private bool IsCellVisible(cellPoint cell)
		{
			return GetVisibleCellRect().Contains(cell);
		}

		#endregion

		/// <summary>
		/// returns the number of columns spanned by the cell;
		/// column spanning is not evaluated, so every cell spans one column
		/// </summary>
		/// <param name="row">row of cell</param>
		/// <param name="column">column of cell</param>
		/// <returns></returns>
		private int GetColSpan(int row, int column)
		{
			return 1;
		}


		/// <summary>
		/// returns cell cooridnates of visible area
		/// </summary>
		/// <returns></returns>
		private cellRectangle GetVisibleCellRect()
		{
			return new tableRect(this, ClientRectangle, tableRect.coType.windowscrolledzoomed).CellRect;
		}

		#region EVENT HANDLER

		public void OnMovingColumn(int column, float width)
		{
			SuspendLayout();
			m_matrix.Column[column].width = width;

			if (IsEditing())
			{
				// Resizing a column other than the edited one ends the edit; resizing the edited
				// column resizes the editor to match.
				if (m_TableEdit.EditedCell.X != column)
					EndEdit(false);
				else
					EditControl.Width = (int)width;
			}

			ResumeLayout(false);


			Invalidate();
		}

		public void OnMovingRow(int row, float height)
		{
			SuspendLayout();
			m_matrix.Row[row].height = height;

			if (IsEditing())
			{
				if (m_TableEdit.EditedCell.Y != row)
					EndEdit(false);
				else
					EditControl.Height = (int)height;
			}
			ResumeLayout(false);

			Invalidate();
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			if (m_matrix != null)
				UpdateScrollSize();
            base.OnLayout(e);

			OnHorzScroll(AutoScrollPosition.X / m_zoom);
			OnVertScroll(AutoScrollPosition.Y / m_zoom);
		}

		protected virtual void UpdateScrollSize()
		{
			// The scroll area is the total table size in pixels at the current zoom;
			// Row.TotalWidth is the summed row heights.
			AutoScrollMinSize = new Size((int)(m_matrix.Column.TotalWidth * m_zoom), (int)(m_matrix.Row.TotalWidth * m_zoom));
		}

		//overwrites scrollbar handler - cursor keys are handled in TableView only
		protected override void WndProc(ref Message msg)
		{
			// The scroll position is saved before base.WndProc handles the scroll message, so
			// HorzScroll or VertScroll is raised only when the position actually changed.
			Point ptLastScroll = new Point(0, 0);

			switch (msg.Msg)
			{
				case WM_HSCROLL:
				case WM_VSCROLL:
					ptLastScroll = new Point(AutoScrollPosition.X, AutoScrollPosition.Y);
					break;

				case WM_CONTEXTMENU:
					if (!m_Focus.IsEmpty)
					{
						Rectangle rect = RectangleToScreen(Rectangle.Ceiling(new tableRect(this, m_Focus).WindowRectScrolledZoomed));
						//convert to a fake lparam value
						//Attention: this does not work with multiple monitors that have diff. resolutions
						msg.LParam = (IntPtr)(rect.Right | (rect.Bottom << 16));
					}
					break;
			}

			base.WndProc(ref msg);

			switch (msg.Msg)
			{
				case WM_HSCROLL:
					if (ptLastScroll.X != AutoScrollPosition.X)
						OnHorzScroll(AutoScrollPosition.X / m_zoom);
					break;

				case WM_VSCROLL:
					if (ptLastScroll.Y != AutoScrollPosition.Y)
						OnVertScroll(AutoScrollPosition.Y / m_zoom);
					break;
			}
		}

		protected override void OnMouseWheel(MouseEventArgs e)
		{
			base.OnMouseWheel(e);
			OnVertScroll(AutoScrollPosition.Y / m_zoom);
		}

		protected void EditLostFocus(Object sender, EventArgs e)
		{
			EndEdit(false);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			InvalidateFocusRect();
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);

			cellPoint cell;

			if (e.Button == MouseButtons.Left)
			{
				if (GetCellFromPoint(e, out cell))
				{
					MouseOnCellArgs moc = new MouseOnCellArgs(e, cell.cell, IsEditing());
					OnMouseOnCell(moc);

					if (!moc.cancel)
					{
						cellPoint savFocus = m_Focus;

						// Shift+click keeps the existing focus and extends the selection from it;
						// without Shift, or with no focus yet, the clicked cell becomes the focus.
						if ((ModifierKeys & Keys.Shift) == 0 || m_Focus.IsEmpty)
							SetFocus(cell);

						//left mouse button pressed
						if (e.Clicks <= 1) //single or first of double click
						{
							 // A cell editor returning true has handled the click itself, so no
							 // mouse selection starts; otherwise the mouse is captured so the drag
							 // keeps tracking outside the control.
							 if (!matrix.GetCellEditor(cell.Y, cell.X).OnLButtonDown(new CellArgs(this, matrix[cell.Y, cell.X]), e.X, e.Y, !m_Focus.Equals(savFocus)))
							  {
							     DeleteSelection();
							     BeginMouseSelection();

							     if ((ModifierKeys & Keys.Shift) != 0)
                                     ExpandMouseSelection(cell);

							     Capture = true;
							 }
						}
						else if (e.Clicks == 2)//second of double click
						{
							 matrix.GetCellEditor(cell.Y, cell.X).OnLButtonDblClick(new CellArgs(this, matrix[cell.Y, cell.X]), e.X, e.Y);
						}
					}
				}
			}

			if (e.Button == MouseButtons.Right)
			{
				cellPoint tmp_focus;
				// A right click only moves the focus when there is none yet, so an existing focus
				// and selection stay for the context menu.
				if (m_Focus.IsEmpty && (ModifierKeys & Keys.Shift) == 0 && GetCellFromPoint(e, out tmp_focus))
				{
					//if the current cell that has a context menu (mouse position) does not have foucs put it there
					SetFocus(tmp_focus);
				}

				if (ContextMenu != null)
					ContextMenu.Show(this,new Point(e.X,e.Y));
			}

		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			cellPoint cell;

			if (Selecting && GetCellFromPoint(e, out cell))
			{
				ExpandMouseSelection(cell);
			}

			base.OnMouseMove(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			if (Selecting)
			{
				cellPoint cell;
				if (GetCellFromPoint(e, out cell))
					ExpandMouseSelection(cell);

				Capture = false;
				EndMouseSelection();
			}

			base.OnMouseUp(e);
		}

		#endregion EVENT HANDLER

		#region Cell Selection

		/// <summary>
		/// starts a selection operation by creating a selection rectangle from current focus
		/// </summary>
		private void BeginMouseSelection()
		{
			Selecting = true;
			m_selectionStart = m_Focus;
			ModifySelection(new cellRectangle(m_Focus));
		}

		private void EndMouseSelection()
		{
			Selecting = false;	//end selection
		}

		/// <summary>
		/// expand selection area after mouse cursor has been moved
		/// </summary>
		/// <param name="cell"></param>
		private void ExpandMouseSelection(cellPoint cell)
		{
			ModifySelection(m_selectionStart.Union(cell));
		}

		/// <summary>
		/// changes selection - adjusts GUI selection area
		/// </summary>
		/// <param name="newSelection"></param>
		private void ModifySelection(cellRectangle newSelection)
		{
			// An equal selection returns early so no repaint is requested.
			if (newSelection.Equals(m_Selection))
				return;

			//invalidate the update area before data update
			tableRect rect;
			// Both the old and the new selection areas are invalidated, so the old frame is erased
			// and the new one drawn.
			if (GetSelectionRect(out rect))
				Invalidate(Rectangle.Ceiling(rect.WindowRectScrolledZoomed));

			m_Selection = newSelection;

			//invalidate additional areas after update of cell selection
			if (GetSelectionRect(out rect))
				Invalidate(Rectangle.Ceiling(rect.WindowRectScrolledZoomed));
		}

		#endregion

		#region focus methods

		private void SetFocus(int x, int y)
		{
			SetFocus(new cellPoint(x, y));
		}

		private void SetFocus(cellPoint newFocus)
		{
			if (m_Focus.Equals(newFocus))
				return;

			// Editing ends and is committed, and the selection is cleared, before the focus moves;
			// every focus change therefore drops any selection.
			if (IsEditing())
				EndEdit(false);

			DeleteSelection();

			m_expandTo = new cellPoint(-1, -1);


			if (!newFocus.IsEmpty)
				Focus();

			// Always true here because equal focus already returned above.
			if (!newFocus.Equals(m_Focus))
			{
				FocusDirection fd = 0;

				if (m_Focus.X != newFocus.X)
					fd |= FocusDirection.Horizontal;

				if (m_Focus.Y != newFocus.Y)
					fd |= FocusDirection.Vertical;

				#region invalidate areas after focus has been changed

				//invalidate the update area before data update
				InvalidateFocusRect();

				m_Focus = newFocus;

				//notify others about updated focus
				OnFocusChanged(fd);


				//invalidate additional areas after update of cell selection
				InvalidateFocusRect();

				#endregion
			}
		}

		private bool GetSelectionRect(out tableRect rect)
		{
			if (!m_Selection.IsEmpty)
			{
				cellRectangle cr = m_Selection;
				// The selection is clipped to the current matrix size so a stale selection after a
				// shrink never maps to rows or columns that no longer exist.
				cr.Intersect(matrix.Columns, matrix.Rows);

				rect = new tableRect(this, cr);

				return true;
			}
			else
			{
				rect = new tableRect(this, cellRectangle.Empty);
				return false;
			}
		}

		#endregion

		#region input

		protected override bool ProcessDialogKey(Keys keyData)
		{
			// With no edit control active, the focused cell's editor may handle the key first;
			// returning true stops all further handling.
			if (TableEdit == null && m_Focus.X >= 0 && m_Focus.Y >= 0)
			{
				matrix.GetCellEditor(m_Focus.Y, m_Focus.X);
				if (matrix.GetCellEditor(m_Focus.Y, m_Focus.X).InputKey(new CellArgs(this, matrix[m_Focus.Y, m_Focus.X]), keyData))
					return true;
			}

			//if edit control is focused - only special keys are handled other keys are passed to edit control first
			if (EditControl != null && EditControl.Focused)
			{
				// While the editor has focus, only arrows, Escape and Return are taken by the
				// table; other keys go on to the editor.
				switch (keyData)
				{
					case Keys.Up:
					case Keys.Down:
						//if arrow keys are used -> make control not focussed anymore
						Focus();
						if (OnInputKey(keyData)) return true;
						break;

					// Escape discards the edit, Return commits it; both return focus to the table.
					case Keys.Escape:
						EndEdit(true);
						Focus();
						return true;

					case Keys.Return:
						EndEdit(false);
						Focus();
						return true;

					case Keys.Left:
					case Keys.Right:
						 if (OnInputKey(keyData)) return true;
						 break;

				}
			}

			if (OnInputKey(keyData))
				return true;


			return base.ProcessDialogKey(keyData);
		}

		protected bool OnInputKey(Keys KeyData)
		{
			bool bControlDown = (ModifierKeys & Keys.Control) != 0;
			bool bShiftDown = (ModifierKeys & Keys.Shift) != 0;
			bool bNoModDown = !(bControlDown || bShiftDown);

			cellRectangle cr = GetVisibleCellRect();
			// A page is the number of visible rows minus two, so one row of context stays in view;
			// at least 1 so a tiny window still moves.
			int Page = Math.Max(1, cr.cells.Height - 2);

			switch (KeyData & Keys.KeyCode)
			{
				// Shift+Tab is turned into a plain Left move by clearing the shift state, so it
				// moves focus instead of extending the selection; Ctrl+Tab is left to the base
				// class.
				case Keys.Tab:
					if (bNoModDown)
						goto case Keys.Right;
					else
						if (bShiftDown)
						{
							bShiftDown = false;
							bNoModDown = !bControlDown;
							goto case Keys.Left;
						}
						else
							return false;

				case Keys.Left:
					if (bNoModDown && m_Focus.X > 0)
						SafeSetFocus(m_Focus.X - 1, m_Focus.Y, vState.HORIZONTAL);
					if (bShiftDown)
						ExpandSelection(-1, 0);
					break;

				case Keys.Right:
					if (bNoModDown && (m_Focus.X < (m_matrix.Column.Count - 1)))
						SafeSetFocus(m_Focus.X + 1, m_Focus.Y, vState.HORIZONTAL);
					if (bShiftDown)
						ExpandSelection(1, 0);
					break;

				case Keys.Up:
					if (bNoModDown && m_Focus.Y > 0)
						SafeSetFocus(m_Focus.X, m_Focus.Y - 1, vState.VERTICAL);
					if (bShiftDown)
						ExpandSelection(0, -1);
					break;

				case Keys.Down:
					if (bNoModDown && m_Focus.Y < (m_matrix.Rows - 1))
						SafeSetFocus(m_Focus.X, m_Focus.Y + 1, vState.VERTICAL);
					if (bShiftDown)
						ExpandSelection(0, 1);
					break;

				case Keys.Home:
					if (bNoModDown)
					{
						if (m_matrix.Column.Count > 0)
							SafeSetFocus(0, m_Focus.Y, vState.HORIZONTAL_ONLY);
					}
					else
					{
						if (bControlDown)
						{
							if (!bShiftDown)
								SafeSetFocus(0, 0, vState.HORIZONTAL_ONLY | vState.VERTICAL_ONLY);
							else
								ExpandSelection(-m_Focus.X, -m_Focus.Y);
						}
						else
							if (bShiftDown)
						ExpandSelection(-m_Focus.X, 0);
					}
					break;

				case Keys.End:
					if (bNoModDown)
						SafeSetFocus(m_matrix.Column.Count - 1, m_Focus.Y, vState.HORIZONTAL_ONLY);
					else
					{
						if (bControlDown)
						{
							if (!bShiftDown)
								SafeSetFocus(m_matrix.Column.Count - 1, m_matrix.Row.Count - 1, vState.HORIZONTAL_ONLY | vState.VERTICAL_ONLY);
							else
								ExpandSelection(m_matrix.Column.Count - 1 - m_Focus.X, m_matrix.Row.Count - 1 - m_Focus.Y);
						}
						else
							if (bShiftDown)
						ExpandSelection(m_matrix.Column.Count - 1 - m_Focus.X, 0);
					}
					break;

				case Keys.Prior:
					#region key page up
					// Page up moves at most to row 0: with focus in row 3 and a page of 10 rows
					// the step becomes 3.
					Page = Math.Min(m_Focus.Y, Page);
					if (bNoModDown)
					{
						if (Page > 0)
							SafeSetFocus(m_Focus.X, m_Focus.Y - Page, vState.VERTICAL_ONLY);
					}
					else
						if (bShiftDown)
						ExpandSelection(0, -Page);
					break;
					#endregion

				case Keys.Next:
					#region pagedown
					// Page down stops at the last row: with 50 rows, focus in row 45 and a page of
					// 10 the step becomes 4.
					Page = Math.Min(m_matrix.Row.Count - 1 - m_Focus.Y, Page);
					if (bNoModDown)
					{
						if (Page > 0)
							SafeSetFocus(m_Focus.X, m_Focus.Y + Page, vState.VERTICAL_ONLY);
					}
					else
						if (bShiftDown)
						ExpandSelection(0, Page);
					break;
					#endregion

				default:
					return false;
			}

			return true;
		}

		#endregion

		#region cell selection

		/// <summary>
		/// deletes the current selection
		/// </summary>
		private void DeleteSelection()
		{
			ModifySelection(cellRectangle.Empty);
		}

		/// <summary>
		/// expands focused cell by cx cells horizontally and cy cells vertically
		/// </summary>
		/// <param name="cx"></param>
		/// <param name="cy"></param>
		private void ExpandSelection(int cx, int cy)
		{
			// An empty m_expandTo means no keyboard selection is in progress; SetFocus resets it
			// to (-1,-1), so the first Shift+key after a focus change starts growing from the
			// focused cell.
			if (m_expandTo.IsEmpty)
				m_expandTo = m_Focus;

			// m_expandTo is the moving corner of a keyboard selection while m_Focus stays as the
			// anchor; Shift is given the last column and row index as upper bounds, so repeated
			// Shift+arrow presses are limited by them.
			m_expandTo.Shift(cx, cy, m_matrix.Column.Count - 1, m_matrix.Row.Count - 1);
			// The moving corner is scrolled into view, in both directions.
			EnsureCellVisible(m_expandTo, vState.HORIZONTAL_ONLY | vState.VERTICAL_ONLY);

			ModifySelection(m_expandTo.Union(m_Focus));
		}

		#endregion

		/// <summary>
		/// changes focus. position is EnsureCellVisible() so that the cell becomes visible after this function has been called
		/// </summary>
		/// <param name="col"></param>
		/// <param name="row"></param>
		/// <param name="mask"></param>
		private void SafeSetFocus(int col, int row, vState mask)
		{
			cellPoint cell = new cellPoint(col, row);
			EnsureCellVisible(cell, mask);
			SetFocus(cell);
		}

		private void ScrollTo(float x, float y)
		{
			//adjust to scoll invisible part at the left and upper of the screen
			Point last = new Point(AutoScrollPosition.X, AutoScrollPosition.Y);

			x = x * m_zoom;
			y = y * m_zoom;

			// AutoScrollPosition is negative once scrolled, so a target left of the current
			// position is negated before assigning; WinForms takes positive values on set but
			// returns negative ones on get.
			if (x < AutoScrollPosition.X / m_zoom)		//scroll back
				x = -x;

			if (y < AutoScrollPosition.Y / m_zoom)
				y = -y;

			AutoScrollPosition = new Point((int)x, (int)y);

			if (last.X != AutoScrollPosition.X)
				OnHorzScroll(AutoScrollPosition.X / m_zoom);

			if (last.Y != AutoScrollPosition.Y)
				OnVertScroll(AutoScrollPosition.Y / m_zoom);
		}

		private void ScrollTo(PointF pt)
		{
			ScrollTo(pt.X, pt.Y);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);

			OnHorzScroll(AutoScrollPosition.X / m_zoom);
			OnVertScroll(AutoScrollPosition.Y / m_zoom);
		}

		private void EnsureCellVisible(cellPoint cell, vState mask)
		{
			RectangleF rect = new tableRect(this, cell).DocumentRect;

			//check wether cell is too close to the left (so that colspan is not visible anymore) or to the upper side
			if (rect.Left < (-AutoScrollPosition.X / m_zoom))
				ScrollTo(rect.Left, -AutoScrollPosition.Y / m_zoom);
			if (rect.Top < (-AutoScrollPosition.Y / m_zoom))
				ScrollTo(-AutoScrollPosition.X / m_zoom, rect.Top);

			//get actual visible window area
			vState state = GetVisibleState(cell);

			// Scrolls horizontally when the cell is invisible or clipped on the right, unless the
			// caller asked for vertical-only scrolling.
			if (((state & (vState.HORIZONTAL | (mask & vState.HORIZONTAL_ONLY))) != 0) && ((mask & vState.VERTICAL_ONLY) != vState.VERTICAL_ONLY)) //FIRST CASE: cell is not completely visible -> scroll
			{
				float span = 0; //find the start cell
				int i = cell.X;
				while (span < ClientSize.Width && i >= 0)
					span += m_matrix.Column[i--].width * m_zoom;

				// The loop leaves i one column before the first column that still fits, or at -1
				// when every column up to the cell fits. If only the cell itself was added (i ==
				// cell.X - 1), scrolling starts at that cell; otherwise i + 2 skips the column
				// whose width made the span exceed the client width, so the target cell ends flush
				// at the right edge.
				ScrollTo(new tableRect(this, new cellPoint((i == cell.X - 1) ? (i + 1) : (i + 2), cell.Y)).DocumentRect.X, -AutoScrollPosition.Y / m_zoom);
			}

			if (((state & (vState.HORIZONTAL | (mask & vState.VERTICAL_ONLY))) != 0) && ((mask & vState.HORIZONTAL_ONLY) != vState.HORIZONTAL_ONLY))
			{
				float span = 0; //find the start cell
				int i = cell.Y;
				while (span < ClientSize.Height && i >= 0)
					span += m_matrix.Row[i--].height * m_zoom;

				// Same start-cell search as the horizontal case, applied to rows: the first row
				// that lets the target row be fully shown at the bottom of the client area becomes
				// the new top.
				ScrollTo(-AutoScrollPosition.X / m_zoom, new tableRect(this, new cellPoint(cell.X, (i == cell.Y - 1) ? (i + 1) : (i + 2))).DocumentRect.Y);
			}
		}

		/// <summary>
		/// gets the visibility state of the selected cell because the cell may be partly in the visible area or
		/// only the upper left of it is visible
		/// </summary>
		/// <param name="cell"></param>
		/// <returns></returns>
		private vState GetVisibleState(cellPoint cell)
		{
			cellRectangle visCellRect = GetVisibleCellRect();

			if (!visCellRect.Contains(cell))
				return vState.INVISIBLE;

			tableRect cr = new tableRect(this, ClientRectangle, tableRect.coType.windowscrolledzoomed);
			RectangleF v1 = cr.DocumentRect;

			//if cell if completely visible
			if (cell.X != visCellRect.cells.Right - 1 && cell.Y != visCellRect.cells.Bottom - 1)
				return vState.FULL;    //cell is completely visible

			//look if the cell is visible in the other direction and if cell is visible at all
			//use the bottom right border as source
			RectangleF v2 = new tableRect(this, cell).DocumentRect;

			RectangleF rv = RectangleF.Union(v1, v2);
			// The union with the client document rectangle grows past it exactly in the directions
			// where the cell is cut off; the result marks those directions.
			return (vState)((rv.Bottom > v1.Bottom ? (int)vState.VERTICAL_ONLY : 0) | (rv.Right > v1.Right ? (int)vState.HORIZONTAL_ONLY : 0));
		}

		public virtual bool IsEditableCell(int row, int col)
		{
			return Editable;
		}


		#region event matrix/matrix notifications

		protected override bool ProcessDialogChar(char charCode)
		{
			// Printable characters go to the focused cell's editor, which may start in-place
			// editing; control characters are left to dialog processing.
			if ((!char.IsControl(charCode)) && TableEdit == null && m_Focus.X >= 0 && m_Focus.Y >= 0)
			{
				if (matrix.GetCellEditor(m_Focus.Y, m_Focus.X).InputChar(new CellArgs(this, matrix[m_Focus.Y, m_Focus.X]), charCode))
					return true;	//ignore the msg and handle the character by the cell
			}

			return base.ProcessDialogChar(charCode);
		}

		#region Cell Editors

		private bool IsEditing()
		{
			// Only valid while m_TableEdit is set; EditControl is then assumed not null.
			return ((m_TableEdit != null) && EditControl.Created && EditControl.Visible);
		}

		public void OnEdit()
		{
		}

		public void EndEdit(bool cancelled)
		{
			if (m_TableEdit != null)
			{
				EditControl.Visible = false;

				// m_TableEdit is cleared before the value is written back, so IsEditing is false
				// during GetEditValue and any re-entrant EndEdit does nothing.
				ITableEdit t = m_TableEdit;
				m_TableEdit = null;

				if (!cancelled)
				{
					CellArgs c = new CellArgs(this, m_matrix[t.EditedCell.Y, t.EditedCell.X]);

					m_matrix.GetCellEditor(t.EditedCell.Y, t.EditedCell.X).GetEditValue(t, c);
				}
			}
		}

		#endregion

		//notification on change on matrix - event has been issued from outside
		//sender is the matrix
		//arg is the index of of the cell
		public void OnMatrixCellChanged(BaseTableMatrix.CellChangedArgs c)
		{
			OnCellChanged(c);
			InvalidateCell(new cellPoint(c.column, c.row));
		}

		public void OnMatrixCellChanging(BaseTableMatrix.CellChangingArgs c)
		{
			OnCellChanging(c);
		}

		//change flags indicating new dimensions
		public void OnDimensionChanged(BaseTableMatrix matrix)
		{
			// Clips the selection and drops the focus when the matrix shrinks, so later drawing
			// and key handling never use a cell outside the matrix.
			m_Selection.Intersect(matrix.Columns, matrix.Rows);

			if (m_Focus.cell.X >= matrix.Columns || m_Focus.cell.Y >= matrix.Rows)
				m_Focus = new cellPoint(-1, -1);
		}

		#endregion

		#region misc handling

		public bool HasSelection()
		{
			return !m_Selection.IsEmpty;
		}

		#endregion

		#region zoom functions

		protected override void ScaleCore(float dx, float dy)
		{
			EndEdit(false);

			// Zoom accumulates multiplicatively: zoom 1 scaled by 2 and then by 0.5 returns to 1.
			// Only dx is used for the zoom factor, so horizontal and vertical scaling are assumed
			// equal.
			m_zoom *= dx;

			if (m_matrix != null)
			{
				//update scrollbars and ScrollPos
				AutoScrollMinSize = new Size((int)(m_matrix.Column.TotalWidth * m_zoom), (int)(m_matrix.Row.TotalWidth * m_zoom));

				// The read position is negative and is negated while scaling, both when zooming
				// out and when zooming in. The setter treats the sign as WinForms
				// defines, so this branch keeps the two cases consistent with the scroll size just
				// set.
				if (dx < 1)
					AutoScrollPosition = new Point((int)(-AutoScrollPosition.X * dx), (int)(-AutoScrollPosition.Y * dy));
				else
					AutoScrollPosition = new Point((int)(-AutoScrollPosition.X * dx), (int)(-AutoScrollPosition.Y * dy));
			}

			base.ScaleCore(dx, dy);
		}

		#endregion

		#region paintings and export

		public string HtmlString()
		{
			return matrix.HtmlString(m_Selection.cells);
		}

		public string TextString()
		{
			return matrix.TextString(m_Selection.cells);
		}

		public System.Drawing.Image PaintToImage()
		{
			//renders the current selection into an image
			Graphics g = CreateGraphics();
			Image img = matrix.PaintToImage(g, m_Selection.cells);
			g.Dispose();

			return img;
		}

		#endregion
	}
}
