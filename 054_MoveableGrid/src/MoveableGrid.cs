/*
 * A scrollable, zoomable WinForms control that draws shapes placed on integer grid cells and lets
 * the user drag one with the mouse and drop it into the cell under its center. Grid indexes times
 * GridSize give pixel cell origins, and BoundingRect centers each shape in its cell. The mouse
 * handlers first remove the scroll offset and divide by Zoom, so they work in the same unzoomed
 * pixels that OnPaint draws in. MouseDown picks moveRect and the grab offset, MouseMove moves
 * movePosition and highlights the target cell, and MouseUp either snaps the shape at once or
 * starts timer1, whose ticks walk movePosition to DropLocation and then write the new grid index
 * back.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Collections.Generic;

namespace MoveableGrid
{
    /// <summary>
    /// A Grid which can be used to moving its shapes
    /// </summary>
    public partial class MoveableGrid : UserControl, IGridConverter
    {
        /// <summary>
        /// CLass implements possesion to add and sized of the <see cref="IRectangular"/>
        /// </summary>
        public class RectangleList
        {
            /// <summary>
            /// A List of <see cref="IRectangular"/>
            /// </summary>
            public List<IRectangular> List { get; private set; }

            /// <summary>
            /// Constructor to initilize the List
            /// </summary>
            public RectangleList()
            {
                List = new List<IRectangular>();
            }

            /// <summary>
            /// Get the Size which is required to visual all <see cref="IRectangular"/> in the <see cref="List"/>
            /// </summary>
            public Size Size
            {
                get
                {
                    // The result is the largest visible X and Y grid index, not a pixel size or a
                    // count; an empty list or one with only hidden shapes gives 0x0.
                    int height = 0, width = 0;
                    foreach (IRectangular r in List)
                    {
                        if (r.Visible)
                        {
                            width = Math.Max(width, r.X);
                            height = Math.Max(height, r.Y);
                        }
                    }
                    return new Size(width, height);
                }
            }

            /// <summary>
            /// Remove all Items from the <see cref="List"/>
            /// </summary>
            public void Clear()
            {
                List.Clear();
            }

        }

        /// <summary>
        /// A <see cref="RectangleList"/> which contains <see cref="IRectangular"/>
        /// </summary>
        public RectangleList Rectangles { get; private set; }
        /// <summary>
        /// Size of the Grid
        /// </summary>
        public Size GridSize { get; set; }
        /// <summary>
        /// Outline which shows the selected Grid
        /// </summary>
        public Pen GridPen { get; set; }
        /// <summary>
        /// Pixel rectangle of the highlighted target cell; OnPaint outlines it with GridPen.
        /// </summary>
        Rectangle gridRect;
        /// <summary>
        /// Unzoomed pixel top-left at which moveRect is drawn, both during the drag and during the
        /// drop animation.
        /// </summary>
        PointF movePosition;

        /// <summary>
        /// Shape being dragged or animated; null when idle, and then every shape is drawn at its
        /// BoundingRect.
        /// </summary>
        IRectangular moveRect = null;
        bool Down;

        /// <summary>
        /// Distance from the shape's top-left to the grab point, kept so the shape does not jump to
        /// the cursor.
        /// </summary>
        SizeF DragOffset;

        /// <summary>
        /// Cell-centered top-left pixel that the drop animation walks toward.
        /// </summary>
        PointF DropLocation;
        /// <summary>
        /// Per-tick step of the animation, one fifteenth of the gap on each axis.
        /// </summary>
        PointF Distance;

        private float m_zoom = 1;

        /// <summary>
        /// Constructor which initializes <see cref="Rectangles"/>, <see cref="GridSize"/>, <see cref="moveRect"/>, <see cref="movePosition"/> and <see cref="gridRect"/>
        /// </summary>
        public MoveableGrid()
        {
            // This must run first because Clear, the mouse handlers and the paint code use timer1,
            // PositionLable and toolTip1, which it creates.
            InitializeComponent();
            Rectangles = new RectangleList();
            GridSize = new Size(100, 100); //default-grid size
            moveRect = null;
            movePosition = PointF.Empty;
            gridRect = new Rectangle(new Point(0, 0), GridSize);
            GridPen = Pens.Transparent;
            Distance = new PointF(1, 1);
        }

        /// <summary>
        /// Add an <see cref="IRectangular"/> to the <see cref="List"/> and update the GridSize scroll size
        /// </summary>
        /// <param name="r"></param>
        public void Add(IRectangular r)
        {
            // The scroll area is recomputed because the new shape may raise the largest grid
            // index.
            Rectangles.List.Add(r);
            UpdateScrollSize();
            Invalidate();
        }

        /// <summary>
        /// Sets the cell height to the tallest shape plus 10 pixels and keeps the width; an empty
        /// list gives a height of 10. Only GridSize changes here, not gridRect, the scroll size or
        /// the painting.
        /// </summary>
        public void RecalculateGridSize()
        {
            int max = 0;
            foreach (IRectangular r in Rectangles.List)
            {
                max = Math.Max(max, r.Height);
            }
            GridSize = new Size(GridSize.Width, max + 10);
        }

        /// <summary>
        /// Update the Size which is visible by the Scrollbars
        /// </summary>
        public void UpdateScrollSize()
        {
            Size s = Rectangles.Size;
            // Adding 2 covers the cell at the largest index plus one spare cell. With 100x100
            // cells and a largest index of (3,1), the minimum scroll size becomes 500x300 at zoom 1.
            PointF p = GridToPixel(new Point(s.Width + 2, s.Height + 2));
            // Scaled by zoom because OnPaint scales the drawing; at zoom 2 the 500x300 example
            // becomes 1000x600.
            AutoScrollMinSize = new Size((int)(p.X * m_zoom), (int)(p.Y * m_zoom));
        }

        public void Clear()
        {
            // Stopping the timer first keeps a pending tick from running on the moveRect that is
            // cleared below.
            timer1.Stop();
            Rectangles.Clear();
            moveRect = null;
            GridPen = Pens.Transparent;
            UpdateScrollSize();
            Invalidate();
        }


        public float Zoom
        {
            get
            {
                return m_zoom;
            }
            set
            {
                // The mouse handlers divide by this value to map client points back to unzoomed
                // pixels.
                m_zoom = value;
                UpdateScrollSize();
                Invalidate();
            }
        }

        /// <summary>
        /// OnPaint-Event which translates the Scorll-Position, paint the Grid-Outline and all <see cref="IRectangular"/> in the <see cref="List"/>
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {

            base.OnPaint(e);
            //translate the current position of the scrollbars
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);
            // The scale is added after the translation, so a shape at pixel x lands at x * zoom +
            // scroll X, which is the mapping the mouse handlers undo.
            if (m_zoom != 1)
            {
                e.Graphics.ScaleTransform(m_zoom, m_zoom);
            }
           

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            //Draw the current selected Grid
            if (GridPen != Pens.Transparent)
            {
                // GridPen stays transparent except while a drag is moving, so the cell highlight
                // shows only then.
                e.Graphics.DrawRectangle(GridPen, gridRect);
            }

            foreach (IRectangular r in Rectangles.List)
            {
                if (r.Visible)
                {
                    // The dragged shape follows movePosition; the others sit at their
                    // cell-centered rectangle, and only they get the expand icon here, in their
                    // top-right corner.
                    if (r == moveRect)
                    {
                        r.Draw(e.Graphics, movePosition, this);
                    }
                    else
                    {

                        RectangleF rect = BoundingRect(r);
                        r.Draw(e.Graphics, BoundingRect(r).Location, this);
                        if (r.Expandable)
                        {
                            Bitmap image = r.Expanded ? Properties.Resources.minus : Properties.Resources.plus;
                            e.Graphics.DrawImage(image, new Point((int)rect.X + r.Width - image.Width, (int)rect.Y));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Example: with 100x100 cells, a 60x30 shape at (2,1) starts at (200,100) and moves by
        /// (50-30, 50-15) to (220,135). A shape larger than the cell gets a negative offset.
        /// </summary>
        public RectangleF BoundingRect(IRectangular rect)
        {
            RectangleF r = new RectangleF(GridToPixel(new Point(rect.X, rect.Y)), new SizeF(rect.Width, rect.Height));
            r.X += GridSize.Width / 2 - rect.Width / 2;
            r.Y += GridSize.Height / 2 - rect.Height / 2;
            return r;
        }

        private Point GridCellFromMousePosition(Point e)
        {
            // Integer division drops the remainder, so this returns the pixel origin of the cell,
            // not its index: (250,130) with 100x100 cells gives (200,100). C# division truncates
            // toward zero, so a slightly negative center also gives 0.
            return new Point(e.X / GridSize.Width * GridSize.Width, e.Y / GridSize.Height * GridSize.Height);
        }

        /// <summary>
        /// Hit area of the expand icon, placed where OnPaint draws it and sized from the plus
        /// image.
        /// </summary>
        private Rectangle ExpandRect(IRectangular r)
        {
            RectangleF rect = BoundingRect(r);
            return new Rectangle(new Point((int)(rect.X + rect.Width - Properties.Resources.plus.Width), (int)rect.Y), Properties.Resources.plus.Size);


        }

        /// <summary>
        /// The loop does not stop at the first hit, so with overlapping shapes the last match in
        /// the list becomes moveRect. A click on the expand icon only toggles Expanded and starts
        /// no drag for that shape.
        /// </summary>
        private void MoveableGrid_MouseDown(object sender, MouseEventArgs e)
        {
            Point p = e.Location;
            p.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y)); //offset so that the scrollbars positions are correct calculated
            p.X = (int)Math.Round(p.X / Zoom);
            p.Y = (int)Math.Round(p.Y / Zoom);
            foreach (IRectangular r in Rectangles.List)
            {
                if (BoundingRect(r).Contains(p))
                {
                    if (r.Expandable && ExpandRect(r).Contains(p))
                    {
                        r.Expanded = !r.Expanded;
                        Invalidate();
                        continue;
                    }

                    // Contains gets the point relative to the shape's own top-left.
                    if (r.Contains(new Point(p.X - (int)BoundingRect(r).X, p.Y - (int)BoundingRect(r).Y)))
                    {
                        moveRect = r;
                        movePosition = BoundingRect(r).Location;

                        // Ends any running drop animation so its ticks do not pull the newly
                        // grabbed shape toward the old DropLocation.
                        timer1.Stop();

                        Down = true;

                        DragOffset = new SizeF(p.X - movePosition.X, p.Y - movePosition.Y);
                    }
                }
            }
        }

        private void MoveableGrid_MouseMove(object sender, MouseEventArgs e)
        {
            Point MousePt = e.Location;
            MousePt.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y));
            MousePt.X = (int)Math.Round(MousePt.X / Zoom);
            MousePt.Y = (int)Math.Round(MousePt.Y / Zoom);
            if (Down && moveRect != null)
            {
                // Example: a grab offset of (10,5) and the mouse at (330,140) put a 60x30 shape's
                // top-left at (320,135) and its center at (350,150), which highlights the cell at
                // (300,100).
                movePosition.X = MousePt.X - DragOffset.Width;
                movePosition.Y = MousePt.Y - DragOffset.Height;

                //calculate the center of the moveRect
                PointF CenterPt = new PointF(MousePt.X, MousePt.Y) - DragOffset + new Size(moveRect.Width / 2, moveRect.Height / 2);

                //get the grid cell under the center
                Point GridCell = GridCellFromMousePosition(new Point((int)CenterPt.X, (int)CenterPt.Y));

                GridPen = Pens.Cyan;
                //get the rectangle depent on the cell
                gridRect = new Rectangle(GridCell, GridSize);

                Invalidate();
            }

            // Shows the row first, then the column, both as grid indexes of the unzoomed mouse
            // point.
            PositionLable.Text = string.Format("{0}/{1}", MousePt.Y / GridSize.Height, MousePt.X / GridSize.Width);

            // The tooltip is changed only when its text differs, so it is not reset on every move;
            // any other hit clears it.
            IRectangular r = Rectangles.List.Where(x => BoundingRect(x).Contains(MousePt)).FirstOrDefault();
            if (r is NodeBox && !string.IsNullOrEmpty((r as NodeBox).ToolTip))
            {
                if (toolTip1.GetToolTip(this) != (r as NodeBox).ToolTip)
                {
                    toolTip1.SetToolTip(this, (r as NodeBox).ToolTip);
                }
            }
            else
            {
                toolTip1.SetToolTip(this, string.Empty);
            }
        }

        private void MoveableGrid_MouseUp(object sender, MouseEventArgs e)
        {
            Point p = e.Location;
            p.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y));
            p.X = (int)Math.Round(p.X / Zoom);
            p.Y = (int)Math.Round(p.Y / Zoom);
            // Down is cleared before the checks, so later moves no longer drag.
            bool wasDown = Down;
            Down = false;
            // A drop happens only if rounding the current top-left gives a cell other than the
            // stored one: 220/100 rounds to 2 and keeps the shape, 280/100 rounds to 3 and moves
            // it.
            if (wasDown && moveRect != null && new Point(moveRect.X, moveRect.Y) != PixelToGrid(movePosition))
            {
                GridPen = Pens.Transparent;

                PointF Center = new PointF(p.X, p.Y) - this.DragOffset + new Size(moveRect.Width / 2, moveRect.Height / 2);
                Point NewGridPoint = GridCellFromMousePosition(new Point((int)Center.X, (int)Center.Y));

                this.DropLocation = new PointF();
                // The same centering as BoundingRect, so the animation ends exactly where the
                // shape will be painted.
                this.DropLocation.X = NewGridPoint.X + this.GridSize.Width / 2 - moveRect.Width / 2;
                this.DropLocation.Y = NewGridPoint.Y + this.GridSize.Height / 2 - moveRect.Height / 2;
                // Example: a gap of 37 pixels gives a step of about 2.47, so the walk takes about
                // 15 ticks.
                this.Distance = new PointF((DropLocation.X - movePosition.X) / 15, (DropLocation.Y - movePosition.Y) / 15);

                if (TimerInt == 0)
                {
                    // Rounding the centered top-left gives the index back, e.g. 320/100 = 3.2 to
                    // column 3, as long as the centering offset stays below half a cell.
                    moveRect.X = PixelToGrid(DropLocation).X;
                    moveRect.Y = PixelToGrid(DropLocation).Y;
                    moveRect = null;
                    UpdateScrollSize();
                    Invalidate();
                    return;
                }
                else
                {
                    timer1.Interval = TimerInt;
                    timer1.Start();
                }
            }
            else if (moveRect != null && !timer1.Enabled)
            {
                // A release without a change of cell sends the shape back to its stored cell.
                // While an animation runs, moveRect is kept so the ticks can finish.
                GridPen = Pens.Transparent;
                moveRect = null;
                Invalidate();
            }
        }

        /// <summary>
        /// Tick interval in milliseconds, read at each drop; 0 drops at once without animation. At
        /// 66 the 15 steps take about one second.
        /// </summary>
        public int TimerInt = 66;
        private void timer1_Tick(object sender, EventArgs e)
        {
            // Each axis steps until it is within one pixel of DropLocation, and only then is its
            // grid index written back; the drop ends when both axes have arrived.
            bool finish = true;
            if (Math.Abs(movePosition.X - this.DropLocation.X) > 1)
            {
                movePosition.X += Distance.X;
                finish = false;
            }
            else
            {
                moveRect.X = PixelToGrid(movePosition).X;
            }
            if (Math.Abs(movePosition.Y - this.DropLocation.Y) > 1)
            {
                movePosition.Y += Distance.Y;
                finish = false;
            }
            else
            {
                moveRect.Y = PixelToGrid(movePosition).Y;
            }

            if (finish)
            {
                timer1.Stop();
                // Clearing moveRect makes OnPaint draw the shape at its new cell from now on.
                moveRect = null;
                UpdateScrollSize();
            }
            Invalidate();
        }

        public Point PixelToGrid(PointF p)
        {
            // Math.Round rounds halves to even: (149,251) with 100x100 cells gives (1,3), and 250
            // gives 2.
            return new Point((int)Math.Round(p.X / GridSize.Width), (int)Math.Round(p.Y / GridSize.Height));
        }

        public PointF GridToPixel(Point p)
        {
            // Returns the pixel top-left of the cell: (3,1) with 100x100 cells gives (300,100).
            return new Point(p.X * GridSize.Width, p.Y * GridSize.Height);
        }

    }
}
