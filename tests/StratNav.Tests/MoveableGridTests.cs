/*
 * Tests MoveableGrid's drag-and-drop placement and expander clicks, and NodeBox's tree layout. The
 * Grid subclass calls OnMouseDown, OnMouseMove and OnMouseUp in that order, so a click is a drag
 * from a point to itself. The tree tests need no grid, because TreeLocation positions a NodeBox
 * and its children in cell units by itself. The last test expects Add to size the scroll area from
 * an IRectangular that is not a NodeBox.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using MoveableGrid;
using Xunit;

namespace StratNav.Tests
{
    public class MoveableGridTests
    {
        // Drives the grid's own mouse handlers as a user's drag would.
        class Grid : MoveableGrid.MoveableGrid
        {
            public void Drag(Point from, Point to)
            {
                // Only one move is sent between press and release, and it goes straight to the
                // target.
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0));
                OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, to.X, to.Y, 0));
                OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, to.X, to.Y, 0));
            }
        }

        [Fact]
        public void DraggingABoxDropsItIntoTheCellUnderItsCenter()
        {
            using (var grid = new Grid { TimerInt = 0, Size = new Size(600, 400) })
            {
                // a starts in cell (0,0) and b in cell (1,0), both 80x40 pixels.
                var a = new NodeBox(0, 0, 80, 40);
                var b = new NodeBox(1, 0, 80, 40);
                grid.Add(a);
                grid.Add(b);

                // Pressing at (50,50) picks up a, and moving by (200,100) carries its center into
                // cell (2,1), while b keeps (1,0). Afterwards Rectangles.Size is expected to be
                // 2x1.
                grid.Drag(new Point(50, 50), new Point(250, 150));

                Assert.Equal(new Point(2, 1), a.Location);
                Assert.Equal(new Point(1, 0), b.Location);
                Assert.Equal(new Size(2, 1), grid.Rectangles.Size);
            }
        }

        [Fact]
        public void ClickOnExpanderCollapsesChildrenWithoutMoving()
        {
            using (var grid = new Grid { TimerInt = 0, Size = new Size(600, 400) })
            {
                var root = new NodeBox { Size = new Size(80, 40) };
                var child = new NodeBox { Size = new Size(80, 40) };
                root.Childs.Add(child);
                child.Parents.Add(root);
                root.TreeLocation = new Point(0, 0);
                grid.Add(root);
                grid.Add(child);

                // the +/- image sits in the box's top-right corner
                Rectangle box = Rectangle.Round(grid.BoundingRect(root));
                // Three pixels in from the top-right corner lands on the expander image. Dragging
                // to the same point is a click, so root must not move.
                var click = new Point(box.Right - 3, box.Top + 3);
                grid.Drag(click, click);

                Assert.False(root.Expanded);
                Assert.False(child.Visible);
                Assert.Equal(new Point(0, 0), root.Location);

                // a collapsed box shows the plus image (vertical stroke at its x = 5)
                using (var bmp = new Bitmap(100, 60))
                {
                    using (var g = Graphics.FromImage(bmp))
                    {
                        g.Clear(Color.White);
                        root.Draw(g, new PointF(5, 5), grid);
                    }
                    // The box is drawn at x 5 with width 80, so 5 + 80 - 11 is the image's left
                    // edge, +5 is its vertical stroke and 5 + 3 lies three pixels below the top.
                    // Black there means the plus image is shown.
                    Assert.Equal(Color.Black.ToArgb(), bmp.GetPixel(5 + 80 - 11 + 5, 5 + 3).ToArgb());
                }
            }
        }

        [Fact]
        public void TreeLocationPutsParentBetweenTwoChildren()
        {
            var root = new NodeBox();
            var c1 = new NodeBox();
            var c2 = new NodeBox();
            root.Childs.Add(c1);
            root.Childs.Add(c2);

            // The children go one column right, to x 2. c1 lands at y 0 and c2 two rows lower at y
            // 2, the parent sits between them at y 1, and the tree spans 2 columns and 3 rows.
            root.TreeLocation = new Point(1, 0);

            Assert.Equal(new Point(2, 0), c1.Location);
            Assert.Equal(new Point(2, 2), c2.Location);
            Assert.Equal(new Point(1, 1), root.Location);
            Assert.Equal(new Size(2, 3), root.GetTreeSize());
        }

        [Fact]
        public void CollapsedChildKeepsItsOwnRow()
        {
            var root = new NodeBox();
            var c1 = new NodeBox();
            var c2 = new NodeBox();
            var c3 = new NodeBox();
            c1.Childs.Add(new NodeBox());
            root.Childs.Add(c1);
            root.Childs.Add(c2);
            root.Childs.Add(c3);
            // c1 has a child of its own but is collapsed, so it takes a single row. The three
            // children get rows 0, 1 and 2, and the root takes the middle row, 1.
            c1.Expanded = false;

            root.TreeLocation = new Point(0, 0);

            Assert.Equal(new[] { 0, 1, 2 }, new[] { c1.Location.Y, c2.Location.Y, c3.Location.Y });
            Assert.Equal(new Point(0, 1), root.Location);
        }

        class Plain : IRectangular
        {
            public int X { get; set; } public int Y { get; set; } public int Width { get; set; } public int Height { get; set; }
            public bool Visible { get; set; } public bool Expanded { get; set; } public bool Expandable => false;
            public bool Contains(PointF pt) => true;
            public void Draw(Graphics g, PointF location, IGridConverter grid) { }
        }

        [Fact]
        public void AddingABoxThatIsNoNodeBoxSizesTheScrollArea()
        {
            using (var grid = new Grid())
            {
                // A Plain at X 3, Y 2 with no size set is expected to give a 3x2 scroll area.
                grid.Add(new Plain { X = 3, Y = 2, Visible = true });
                Assert.Equal(new Size(3, 2), grid.Rectangles.Size);
            }
        }
    }
}
