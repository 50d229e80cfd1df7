/*
 * Shows IRectangular items on a scrollable, zoomable grid of equal cells and lets the user drag
 * one into another cell. Each item's X and Y are cell indices. BoundingRect centres an item in its
 * cell in unscaled pixels, and OnPaint draws with the scroll offset and zoom applied, which the
 * mouse handlers undo in reverse order. MouseDown picks the item and the grab offset, MouseMove
 * draws the item under the cursor and highlights the target cell, and MouseUp either writes the
 * new cell at once or starts timer1, whose ticks slide the item into place before writing its
 * cell. moveRect stays non-null for the whole drag and slide.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using Evdavik.BaseCtrl.Properties;
using Timer = System.Windows.Forms.Timer;

namespace MoveableGrid
{
    public partial class MoveableGrid : UserControl, IGridConverter
    {
        /// <summary>
        /// Outline of the target cell during a drag, in unscaled pixels; it is drawn only when
        /// GridPen is not Pens.Transparent.
        /// </summary>
        private Rectangle gridRect;
        /// <summary>
        /// Top-left pixel where the dragged or sliding item is drawn instead of at its own cell.
        /// </summary>
        private PointF movePosition = PointF.Empty;
        /// <summary>
        /// Item being dragged or slid; null when idle.
        /// </summary>
        private IRectangular moveRect;
        public RectangleList Rectangles { get; private set; }
        public Size GridSize { get; set; }
        private bool Down;
        /// <summary>
        /// Vector from the item's top-left to the grab point, so the item does not jump to the
        /// cursor when a drag starts.
        /// </summary>
        private SizeF DragOffset;
        /// <summary>
        /// Pixel top-left the item slides to: the target cell's corner plus the same centring
        /// offset that BoundingRect applies.
        /// </summary>
        private PointF DropLocation;
        /// <summary>
        /// Per-tick step of the slide, one fifteenth of the distance left at release.
        /// </summary>
        private PointF Distance;
        private float m_zoom = 1;
        /// <summary>
        /// Milliseconds between slide ticks; 0 makes MouseUp move the item at once with no
        /// animation.
        /// </summary>
        public int TimerInt = 66;

        public Pen GridPen { get; set; }

        public MoveableGrid()
        {
            this.InitializeComponent();

            this.Rectangles = new RectangleList();
            this.GridSize = new Size(100, 100);
            this.moveRect = null;
            this.movePosition = PointF.Empty;
            this.gridRect = new Rectangle(new Point(0, 0), this.GridSize);
            this.GridPen = Pens.Transparent;
            this.Distance = new Point(1, 1);
        }
        public void Add(IRectangular r)
        {
            this.Rectangles.List.Add(r);
            // Adding grows the scroll area when the new item lies beyond the furthest visible
            // cell.
            this.UpdateScrollSize();
            this.Invalidate();
        }

        /// <summary>
        /// Sets the cell height to the tallest item plus 10 pixels and keeps the width; with no
        /// items the height becomes 10. The scroll area depends on GridSize, so UpdateScrollSize
        /// has to run afterwards for it to follow.
        /// </summary>
        public void RecalculateGridSize()
        {
            int height = 0;
            foreach (IRectangular rectangular in this.Rectangles.List)
                height = Math.Max(height, rectangular.Height);
            this.GridSize = new Size(this.GridSize.Width, height + 10);
        }

        /// <summary>
        /// Rectangles.Size is the furthest visible cell, and 2 cells are added as margin. For
        /// example, cell (4,3) with 100x100 cells gives a minimum of 600x500 px at zoom 1.
        /// </summary>
        public void UpdateScrollSize()
        {
            Size sSize = Rectangles.Size;
            PointF pt = this.GridToPixel(new Point(sSize.Width + 2, sSize.Height + 2));
            // GridToPixel gives unscaled pixels, so the minimum scroll size is multiplied by the
            // zoom to match what OnPaint draws.
            this.AutoScrollMinSize = new Size((int)(pt.X * m_zoom), (int)(pt.Y * m_zoom));
        }

        public void Clear()
        {
            // Stops any slide first so no later tick runs against the discarded item.
            this.timer1.Stop();
            this.Rectangles.Clear();
            this.moveRect = null;
            this.GridPen = Pens.Transparent;
            this.UpdateScrollSize();
            this.Invalidate();
        }


        public float Zoom
        {
            get { return this.m_zoom; }
            set
            {
                // A zoom of exactly 1 makes OnPaint skip the scale transform.
                this.m_zoom = value; this.UpdateScrollSize(); this.Invalidate();
            }
        }


        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            // Translating before scaling keeps the scroll offset in screen pixels while everything
            // after it is drawn in unscaled grid pixels; the mouse handlers reverse this by
            // subtracting the offset and then dividing by Zoom.
            e.Graphics.TranslateTransform(AutoScrollPosition.X, AutoScrollPosition.Y);

            if (this.m_zoom != 1)
                e.Graphics.ScaleTransform(m_zoom, m_zoom);

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

            if (this.GridPen != Pens.Transparent)
                e.Graphics.DrawRectangle(this.GridPen, this.gridRect);

            foreach (IRectangular rect in this.Rectangles.List)
            {
                if (!rect.Visible) continue;

                // The dragged item follows movePosition, and no expand glyph is drawn for it in
                // this loop.
                if (rect == this.moveRect)
                    rect.Draw(e.Graphics, this.movePosition, this);
                else
                {
                    RectangleF br = this.BoundingRect(rect);
                    rect.Draw(e.Graphics, this.BoundingRect(rect).Location, this);
                    // The glyph sits in the item's top-right corner, the same area ExpandRect
                    // tests for clicks.
                    if (rect.Expandable)
                    {
                        using (var bmp = (rect.Expanded ? Resources.minus : Resources.plus))
                            e.Graphics.DrawImage(bmp, new Point((int)br.X + rect.Width - bmp.Width, (int)br.Y));
                    }
                }
            }
        }

        /// <summary>
        /// Centres the item in its cell. With 100x100 cells, an item 60x40 at cell (2,1) starts at
        /// pixel (200,100) and is shifted by 50-30 and 50-20, giving (220,130). The halves use
        /// integer division.
        /// </summary>
        public RectangleF BoundingRect(IRectangular rect)
        {
            RectangleF br = new RectangleF(this.GridToPixel(new Point(rect.X, rect.Y)), new SizeF(rect.Width, rect.Height));
            br.X += this.GridSize.Width / 2 - rect.Width / 2;
            br.Y += this.GridSize.Height / 2 - rect.Height / 2;

            return br;
        }

        /// <summary>
        /// Integer division snaps a pixel to the top-left of its cell, so (250,130) becomes
        /// (200,100) with 100x100 cells.
        /// </summary>
        private Point GridCellFromMousePosition(Point e)
        {
            return (new Point((e.X / this.GridSize.Width) * this.GridSize.Width,
                (e.Y / this.GridSize.Height) * this.GridSize.Height));
        }

        /// <summary>
        /// Hit area of the expand glyph: the plus image's size, placed at the top-right of the
        /// bounding rect.
        /// </summary>
        Rectangle ExpandRect(IRectangular r)
        {
            RectangleF br = this.BoundingRect(r);
            using (var plus = Resources.plus)
                return new Rectangle(new Point((int)(br.X + br.Width - plus.Width), (int)br.Y), plus.Size);
        }
        private void MoveableGrid_MouseDown(object sender, MouseEventArgs e)
        {
            Point MousePt = e.Location;
            // AutoScrollPosition is zero or negative, so subtracting it adds the scrolled
            // distance; dividing by the zoom then gives unscaled content pixels.
            MousePt.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y));

            MousePt.X = (int)Math.Round(MousePt.X / Zoom);
            MousePt.Y = (int)Math.Round((MousePt.Y / Zoom));

            // The loop does not stop at a hit, so where bounding rects overlap, the last matching
            // item in the list becomes the dragged one.
            foreach (IRectangular rect in this.Rectangles.List)
            {
                RectangleF br = this.BoundingRect(rect);
                if (br.Contains(MousePt))
                {

                    if (rect.Expandable)
                        if (ExpandRect(rect).Contains(MousePt))
                        {
                            rect.Expanded = !rect.Expanded;
                            Invalidate();
                            // A glyph click only toggles; continue keeps that click from also
                            // starting a drag on the item.
                            continue;
                        }

                    if (rect.Contains(new Point(MousePt.X - (int)br.X, MousePt.Y - (int)br.Y)))
                    {

                        this.moveRect = rect;
                        this.movePosition = br.Location;
                        // Halts any slide still running before this item takes over moveRect and
                        // movePosition.
                        this.timer1.Stop();
                        this.Down = true;
                        this.DragOffset = new SizeF((MousePt.X - this.movePosition.X), (MousePt.Y - this.movePosition.Y));
                    }
                }
            }
        }

        private void MoveableGrid_MouseMove(object sender, MouseEventArgs e)
        {
            Point MousePt = e.Location;
            MousePt.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y));

            MousePt.X = (int)Math.Round(MousePt.X / Zoom);
            MousePt.Y = (int)Math.Round((MousePt.Y / Zoom));

            if (this.Down && this.moveRect != null)
            {
                this.movePosition.X = MousePt.X - this.DragOffset.Width;
                this.movePosition.Y = MousePt.Y - this.DragOffset.Height;

                // The target is the cell holding the item's centre: cursor minus grab offset gives
                // the top-left, and half the item's size added gives the centre, which is then
                // snapped.
                PointF pt = new PointF(MousePt.X, MousePt.Y) - this.DragOffset +
                            new SizeF(this.moveRect.Width / 2, this.moveRect.Height / 2);
                Point pt2 = this.GridCellFromMousePosition(new Point((int)pt.X, (int)pt.Y));

                this.GridPen = Pens.Cyan;

                this.gridRect = new Rectangle(pt2, this.GridSize);
                this.Invalidate();
            }
            // Shows row/column under the cursor, for example "1/2" at pixel (250,130) with 100x100
            // cells.
            this.PositionLable.Text = string.Format("{0}/{1}", MousePt.Y / this.GridSize.Height, MousePt.X / this.GridSize.Width);

            // The tooltip comes from the first item whose bounding rect holds the cursor; an item
            // that is not a NodeBox, or has no tooltip text, clears it.
            var hoveredNode = this.Rectangles.List.Where(x => BoundingRect(x).Contains(MousePt)).FirstOrDefault() as NodeBox;
            if (hoveredNode != null && !String.IsNullOrEmpty(hoveredNode.ToolTip))
            {
                // Setting it only when the text differs avoids resetting the tooltip on every
                // mouse move.
                if (toolTip1.GetToolTip(this) != (hoveredNode).ToolTip)
                    toolTip1.SetToolTip(this, (hoveredNode).ToolTip);
            } else {
                toolTip1.SetToolTip(this, string.Empty);
            }
        }

        private void MoveableGrid_MouseUp(object sender, MouseEventArgs e)
        {
            Point MousePt = e.Location;
            MousePt.Offset(new Point(-AutoScrollPosition.X, -AutoScrollPosition.Y));

            MousePt.X = (int)Math.Round(MousePt.X / Zoom);
            MousePt.Y = (int)Math.Round((MousePt.Y / Zoom));
            // Down is cleared on every release, but moveRect stays set while a slide runs.
            bool wasDown = this.Down;
            this.Down = false;

            // A move happens only when the item's drawn top-left rounds to a cell other than its
            // own. An item in cell (2,1) released at (220,130) rounds back to (2,1), so nothing
            // moves and the else branch ends the drag.
            if (wasDown && this.moveRect != null && !(new Point(this.moveRect.X, this.moveRect.Y) == this.PixelToGrid(this.movePosition)))
            {
                this.GridPen = Pens.Transparent;
                PointF pt = new PointF(MousePt.X, MousePt.Y) - this.DragOffset +
                            new SizeF(this.moveRect.Width / 2, this.moveRect.Height / 2);
                Point pt2 = this.GridCellFromMousePosition(new Point((int)pt.X, (int)pt.Y));
                
                this.DropLocation = new Point();
                this.DropLocation.X = pt2.X + this.GridSize.Width / 2 - this.moveRect.Width / 2;
                this.DropLocation.Y = pt2.Y + this.GridSize.Height / 2 - this.moveRect.Height / 2;

                // Dividing by 15 makes the slide take about 15 ticks, roughly one second at the
                // default 66 ms.
                this.Distance = new PointF((DropLocation.X - movePosition.X) / 15, (DropLocation.Y - movePosition.Y) / 15);

                if (TimerInt == 0)
                {
                    // The cell is written straight from the drop pixel; PixelToGrid rounds
                    // (220,130) back to (2,1) because the centring offset is under half a cell.
                    this.moveRect.X = PixelToGrid(this.DropLocation).X;
                    this.moveRect.Y = PixelToGrid(this.DropLocation).Y;



                    this.moveRect = null;
                    this.UpdateScrollSize();

                    Invalidate();
                    return;

                }


                this.timer1.Interval = TimerInt;
                this.timer1.Start();
            }
            else if (this.moveRect != null && !this.timer1.Enabled)
            {
                // A release with no cell change and no slide running ends the drag and hides the
                // highlight.
                this.GridPen = Pens.Transparent;
                this.moveRect = null;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Each axis moves by Distance until it is within 1 pixel of DropLocation, and that axis's
        /// cell is then written from the rounded position. Once both axes have settled, the timer
        /// stops, moveRect is released and the scroll area is resized.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            bool stop = true;

            if (Math.Abs(this.movePosition.X - this.DropLocation.X) > 1)
            {
                this.movePosition.X += this.Distance.X;
                stop = false;
            }
            else
                this.moveRect.X = this.PixelToGrid(this.movePosition).X;

            if (Math.Abs(this.movePosition.Y - this.DropLocation.Y) > 1)
            {
                this.movePosition.Y += this.Distance.Y;
                stop = false;
            }
            else
                this.moveRect.Y = this.PixelToGrid(this.movePosition).Y;

            if (stop)
            {
                this.timer1.Stop();
                this.moveRect = null;
                this.UpdateScrollSize();
            }

            Invalidate();

        }

        /// <summary>
        /// Rounds to the nearest cell, unlike GridCellFromMousePosition, which truncates; an item's
        /// top-left lies less than half a cell past its cell's corner, so rounding recovers the
        /// cell.
        /// </summary>
        public Point PixelToGrid(PointF p)
        {
            return (new Point((int)Math.Round(p.X / this.GridSize.Width),
                (int)Math.Round(p.Y / this.GridSize.Height)));
        }

        public PointF GridToPixel(Point p)
        {
            return (new Point(p.X * this.GridSize.Width,
                p.Y * this.GridSize.Height));
        }

        /// <summary>
        /// Items are drawn in list order, so later ones paint over earlier ones.
        /// </summary>
        public class RectangleList
        {
            public List<IRectangular> List { get; private set; }

            public RectangleList()
            {
                this.List = new List<IRectangular>();
            }

            /// <summary>
            /// Largest X and largest Y among visible items, taken separately: items at (4,1) and
            /// (2,3) give (4,3), and an empty or fully hidden list gives (0,0).
            /// </summary>
            public Size Size
            {
                get
                {
                    int h = 0;
                    int w = 0;
                    foreach (IRectangular rect in this.List)
                    {
                        if (!rect.Visible) continue;
                        
                        w = Math.Max(w, rect.X);
                        h = Math.Max(h, rect.Y);
                    }


                    return (new Size(w, h));
                }
            }

            public void Clear()
            {
                this.List.Clear();
            }

        }

    }
}
