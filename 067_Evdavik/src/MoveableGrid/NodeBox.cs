/*
 * Models a tree node that the grid draws as a rounded, gradient-filled box, with its cell position
 * in X and Y and its pixel size in Width and Height. Childs links it to child nodes, and Visible
 * and Expanded cascade through them, so collapsing a node hides its whole subtree. TreeWidth,
 * TreeHeight and the TreeLocation setter lay out a subtree in cells, putting each node in the
 * middle row of its children's span, and MoveTree shifts a subtree that has already been laid out.
 * The XML attributes and the ShouldSerialize methods decide what XmlSerializer writes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.BaseCtrl;

namespace MoveableGrid
{
    [DebuggerDisplay("NodeBox {Name}")]
    public class NodeBox : IRectangular , INotifyPropertyChanged
    {
        /// <summary>
        /// Cell coordinates on the grid, which BoundingRect reads through X and Y.
        /// </summary>
        private Point position = new Point();
        /// <summary>
        /// Pixel size of the box; Draw may grow the height to fit the text.
        /// </summary>
        private Size size = new Size();
        /// <summary>
        /// Origin last given to TreeLocation, kept apart from position, which is shifted to the
        /// middle row.
        /// </summary>
        private Point m_TreeLocation;
        private Boolean m_Visible;

        public List<NodeBox> Parents { get; set; }
        public List<NodeBox> Childs { get; set; }
        public String Text { get; set; }

        public String Name { get; set; }

        public String ToolTip { get; set; }

        /// <summary>
        /// XmlSerializer calls these ShouldSerialize methods and leaves a list out when it is null
        /// or empty.
        /// </summary>
        public bool ShouldSerializeParents()
        {
            return Parents?.Count > 0;
        }

        public bool ShouldSerializeChilds() {
            return Childs?.Count > 0;
        }

        private Color m_Background = Color.Silver;
        /// <summary>
        /// When false the node is never Expandable, so it shows no glyph, ignores glyph clicks and
        /// always passes visibility on to its children when shown.
        /// </summary>
        public bool AllowExpand = true;

        public NodeBox()
        {
            // The lists are created before Visible and Expanded are set, because both setters walk
            // Childs.
            this.Childs = new List<NodeBox>();
            this.Parents = new List<NodeBox>();
            Visible = true;
            Expanded = true;
        }

        public NodeBox(Point location, Size size)
            : this()
        {
            this.Location = location;
            this.Size = size;
            this.Visible = true;
        }

        public NodeBox(Int32 x, Int32 y, Int32 width, Int32 height)
            : this()
        {
            this.Location = new Point(x, y);
            this.Width = width;
            this.Height = height;
            this.Visible = true;
        }

        [XmlIgnore]
        public Point Location
        {
            get { return this.position; }
            set { this.position = value; }
        }

        [XmlAttribute]
        public Int32 X
        {
            get { return this.position.X; }
            set { this.position.X = value; }
        }

        [XmlAttribute]
        public Int32 Y
        {
            get { return this.position.Y; }
            set { this.position.Y = value; }
        }

        [XmlIgnore]
        public Size Size
        {
            get { return this.size; }
            set { this.size = value; }
        }

        [XmlAttribute]
        public Int32 Height
        {
            get { return this.size.Height; }
            set { this.size.Height = value; }
        }

        [XmlIgnore]
        public Color BackgroundColor
        {
            get { return m_Background; }
            set
            {
                m_Background = value;

            }
        }


        [XmlAttribute]
        public Int32 Width
        {
            get { return this.size.Width; }
            set { this.size.Width = value; }
        }

        /// <summary>
        /// Every point counts as inside, so the grid starts a drag anywhere in the bounding rect
        /// outside the expand glyph.
        /// </summary>
        public Boolean Contains(PointF pt)
        {
            return (true);
        }

        public virtual void Draw(Graphics g, PointF location, IGridConverter Grid)
        {
            var font = new Font(FontFamily.GenericSansSerif, 10);
            // Text is measured wrapped to the box width with 8 pixels of padding, so 30 pixels of
            // text raise a shorter Height to 38; the new height stays on the node.
            var measuredSize = g.MeasureString(Text, font, size.Width);
            if ((measuredSize.Height + 8) > Height)
                Height = (int)measuredSize.Height + 8;

            PointF position = location;
            // The gradient runs diagonally from the background colour at the top-left to white at
            // the bottom-right.
            LinearGradientBrush brush = new LinearGradientBrush(position, new PointF(position.X + this.size.Width, position.Y + this.size.Height), this.BackgroundColor, Color.White);

            var rect = new RectangleF(position.X, position.Y, size.Width, size.Height);
            GraphicsPath roundRect = new RoundRectangle().Path(rect);

            g.FillPath(brush , roundRect);
            g.DrawPath(Pens.Black, roundRect);
            brush.Dispose();
            roundRect.Dispose();


            if (!String.IsNullOrEmpty(Text))
                using (var format = new StringFormat()
                    {
                        Alignment = StringAlignment.Center,
                        LineAlignment = StringAlignment.Center
                    })
                    g.DrawString(Text, font, Brushes.Black,
                        new RectangleF(position, size),
                        format);
            font.Dispose();

            if (Expandable)
                if (Expanded)
                    g.DrawImage(Properties.Resources.minus, new Point((int)position.X + this.size.Width - Properties.Resources.minus.Width, (int)position.Y));
                else
                    g.DrawImage(Properties.Resources.plus, new Point((int)position.X + this.size.Width - Properties.Resources.plus.Width, (int)position.Y));


            var pen = new Pen(Color.Green);
            pen.EndCap = LineCap.ArrowAnchor;

            // Each child gets a green arrow from this box's right middle to the left middle of the
            // child's bounding rect, only while this node is expanded; the child's place comes
            // from the grid converter.
            foreach (NodeBox l in this.Childs)
                if (this.Expanded)
                    g.DrawLine(pen, position.X + size.Width, position.Y + size.Height / 2, Grid.BoundingRect(l).X, Grid.BoundingRect(l).Y + l.Height / 2);
            
            pen.Dispose();
        }


        [XmlAttribute]
        public bool Visible
        {
            get { return m_Visible; }
            set
            {
                // Hiding cascades to every descendant; showing reaches the children only when this
                // node is expanded or not expandable, so a collapsed subtree stays hidden.
                m_Visible = value;

                if (!value)
                {
                    foreach (var l in Childs)
                        l.Visible = false;
                }
                else
                {
                    if ((!Expandable) || (Expanded))
                        foreach (var l in Childs)
                            l.Visible = true;
                }
            }

        }

        private Boolean m_expanded;

        [XmlAttribute]
        public bool Expanded
        {
            get { return m_expanded; }
            set
            {
                // Children take the new state as their visibility before the flag is stored, and
                // this is the only property that raises PropertyChanged.
                foreach (var l in Childs)
                    l.Visible = value;

                m_expanded = value;
                NotifyPropertyChanged("Expanded");
            }
        }


        [XmlIgnore]
        public bool Expandable
        {
            // True only when the node has children and AllowExpand is set.
            get
            {
                if (Childs.Count > 0)
                    return AllowExpand;
                return false;
            }
        }

        /// <summary>
        /// Counts like TreeWidth and TreeHeight but includes hidden children: width is 1 plus the
        /// widest child, and height is the sum of the child heights, plus 1 when the child count is
        /// even, and at least 1.
        /// </summary>
        public Size GetTreeSize()
        {
            Size result = new Size();

            List<Size> szList = new List<Size>();
            foreach (var n in Childs)
                szList.Add(n.GetTreeSize());

            int rInt = 0;
            for (int i = 0; i < szList.Count; i++)
                rInt = Math.Max(rInt, szList[i].Width);

            result.Width = 1 + rInt;

            foreach (Size sz in szList)
                result.Height += sz.Height;

            if (Childs.Count % 2 == 0)
                result.Height += 1;

            result.Height = Math.Max(1, result.Height);

            return result;
        }

        [XmlIgnore]
        public Int32 TreeWidth
        {
            get
            {
                // Hidden children add no columns.
                int max = 0;
                foreach (var child in Childs)
                    if (child.Visible)
                        max = Math.Max(max, child.TreeWidth);

                return 1 + max;
            }
        }

        [XmlIgnore]
        public Int32 TreeHeight
        {
            get
            {
                // Only visible children add rows, but the parity test below uses the full child
                // count. A node takes at least its own row: a leaf gives 1, and two leaf children
                // give 3.
                int max = 0;
                foreach (var child in Childs)
                    if (child.Visible)
                        max += child.TreeHeight;



                // The extra row for an even count is the gap TreeLocation leaves between the two
                // halves, so the node's own row falls between them.
                if (Childs.Count % 2 == 0)
                    max++;


                return Math.Max(1, max);
            }
        }

        public Point TreeLocation
        {
            get { return m_TreeLocation; }
            // Lays out the subtree from this origin: the node takes column value.X and the middle
            // of its TreeHeight rows, and the children go one column right, stacked by their
            // heights. At (0,0) with two leaf children, TreeHeight is 3, the node lands in row 1,
            // the first child at (1,0), row 1 is skipped, and the second child lands at (1,2).
            set
            {
                m_TreeLocation = value;

                this.position.X = value.X;
                this.position.Y = value.Y + this.TreeHeight / 2;

                value.X += 1;

                foreach (NodeBox n in this.Childs)
                {
                    n.TreeLocation = value;
                    value.Y += n.TreeHeight;
                    // After the first half of an even number of children, one row is skipped to
                    // leave the parent's middle row free.
                    if (Childs.Count % 2 == 0 && Childs.IndexOf(n) == Childs.Count / 2 -1)
                        value.Y ++;
                }
            }
        }

        /// <summary>
        /// Cell area spanned by the subtree, counting each node as one cell and including hidden
        /// nodes.
        /// </summary>
        public Rectangle TreeBounds
        {
            get
            {
                Rectangle result = new Rectangle(this.position, new Size(1, 1));
                foreach (NodeBox n in this.Childs)
                    result = Rectangle.Union(result, n.TreeBounds);

                return result;
            }
        }

        /// <summary>
        /// Shifts only the stored origin; the node's position and its children stay where they are.
        /// </summary>
        public void MoveTreeLocation(Size by)
        {
            m_TreeLocation += by;
        }

        /// <summary>
        /// Shifts the origins and positions of the whole subtree directly, without running the
        /// TreeLocation layout again.
        /// </summary>
        public void MoveTree(Size by)
        {
            this.m_TreeLocation += by;

            this.position += by;

            foreach (NodeBox c in this.Childs)
                c.MoveTree(by);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void NotifyPropertyChanged(String info)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }
    }
}
