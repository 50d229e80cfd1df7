using System;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Diagnostics;

namespace MoveableGrid
{
    /// <summary>
    /// A box node which can be placed and drawn on the grid
    /// </summary>
    [DebuggerDisplay("NodeBox {Name}")]
    public class NodeBox : IRectangular, INotifyPropertyChanged
    {
        /// <summary>
        /// A <see cref="List{T}"/> of Parents
        /// </summary>
        public List<NodeBox> Parents { get; set; }

        /// <summary>
        /// A <see cref="List{T}"/> of <see cref="NodeBox"/> to visualize the Childs
        /// </summary>
        public List<NodeBox> Childs { get; set; }

        /// <summary>
        /// The Text of the <see cref="NodeBox"/> which will be drawed
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// the name of the <see cref="NodeBox"/>
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Tooltip, if the Mouse Hover over the node.
        /// </summary>
        public string ToolTip { get; set; }

        /// <summary>
        /// a <see cref="Point"/> as the Position/Location of the <see cref="NodeBox"/>
        /// </summary>
        Point position;

        /// <summary>
        /// A <see cref="Size"/> as the Size of the <see cref="NodeBox"/>
        /// </summary>
        Size size;

        /// <summary>
        /// The Location of the <see cref="NodeBox"/> in the tree
        /// </summary>
        Point m_TreeLocation;

        /// <summary>
        /// if <see cref="NodeBox"/> is visible m_Visible is true, otherwise false
        /// </summary>
        bool m_Visible;

        /// <summary>
        /// if the <see cref="Childs"/> of the <see cref="NodeBox"/> are visible m_expanded is true
        /// </summary>
        bool m_expanded;

        /// <summary>
        /// Background for the drawed <see cref="NodeBox"/>
        /// </summary>
        Color m_Background = Color.Silver;

        /// <summary>
        /// When false, Expandable is false even with children, so no plus/minus is drawn and clicks
        /// never toggle.
        /// </summary>
        public bool AllowExpand = true;

        /// <summary>
        /// Constructor which initializes all private variables. And sets the <see cref="NodeBox"/> visible 
        /// </summary>
        public NodeBox()
        {
            // Childs must exist before Visible and Expanded are assigned, since both setters loop
            // over it.
            Childs = new List<NodeBox>();
            Parents = new List<NodeBox>();
            Visible = true;
            Expanded = true;
        }

        /// <summary>
        /// Constructor wich sets the Location and the Size and calls the default constructor
        /// </summary>
        /// <param name="location"></param>
        /// <param name="size"></param>
        public NodeBox(Point location, Size size)
            : this()
        {
            Location = location;
            Size = size;
            Visible = true;
        }

        /// <summary>
        /// Constructor wich sets the Location and the Size and calls the default constructor
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="width"></param>
        /// <param name="height"></param>
        public NodeBox(int x, int y, int width, int height)
            : this()
        {
            Location = new Point(x, y);
            Width = width;
            Height = height;
            Visible = true;
        }

        /// <summary>
        /// Location of the <see cref="NodeBox"/>
        /// </summary>
        [XmlIgnore]
        public Point Location
        {
            get
            {
                return position;
            }
            set
            {
                position = value;
            }
        }


        /// <summary>
        /// X and Y are the grid column and row. XmlSerializer writes them as attributes because
        /// Location is ignored.
        /// </summary>
        [XmlAttribute]
        public int X
        {
            get
            {
                return position.X;
            }
            set
            {
                position.X = value;
            }
        }

        [XmlAttribute]
        public int Y
        {
            get
            {
                return position.Y;
            }
            set
            {
                position.Y = value;
            }
        }

        [XmlIgnore]
        public Size Size
        {
            get
            {
                return size;
            }
            set
            {
                size = value;
            }
        }

        /// <summary>
        /// Width and Height carry the size in XML because Size is ignored.
        /// </summary>
        [XmlAttribute]
        public int Height
        {
            get
            {
                return size.Height;
            }
            set
            {
                size.Height = value;
            }
        }

        /// <summary>
        /// Not serialized, so a deserialized box falls back to Silver.
        /// </summary>
        [XmlIgnore]
        public Color BackgroundColor
        {
            get
            {
                return m_Background;
            }
            set
            {
                m_Background = value;
            }
        }

        [XmlAttribute]
        public int Width
        {
            get
            {
                return size.Width;
            }
            set
            {
                size.Width = value;
            }
        }

        /// <summary>
        /// Every point inside the bounding rectangle counts as a hit, so a click anywhere on the
        /// box starts a drag.
        /// </summary>
        public bool Contains(PointF pt)
        {
            return true;
        }

        /// <summary>
        /// Draw the <see cref="NodeBox"/> on the <see cref="Graphics"/>, depends on the <see cref="IGridConverter"/>
        /// </summary>
        /// <param name="g"></param>
        /// <param name="location"></param>
        /// <param name="Grid"></param>
        public virtual void Draw(Graphics g, PointF location, IGridConverter Grid)
        {
            Font DefaultFont = new Font(FontFamily.GenericSansSerif, 10);

            // Text wraps at the box width. Height grows to fit it plus 8 pixels of padding and
            // never shrinks here. The new height affects centering only from the next paint.
            SizeF size = g.MeasureString(Text, DefaultFont, this.size.Width);
            if (size.Height + 8 > Height)
            {
                Height = (int)size.Height + 8;
            }
            PointF textPosition = location;
            LinearGradientBrush backgroundBrush = new LinearGradientBrush(textPosition, new PointF(textPosition.X + this.size.Width, textPosition.Y + this.size.Height), this.BackgroundColor, Color.White);

            RectangleF r = new RectangleF(textPosition.X, textPosition.Y, (float)this.size.Width, (float)this.size.Height);

            GraphicsPath b = new Evdavik.RoundRectangle().Path(r);

            g.FillPath(backgroundBrush, b);
            g.DrawPath(Pens.Black, b);
            backgroundBrush.Dispose();
            b.Dispose();

            if (!string.IsNullOrEmpty(Text))
            {
                using (StringFormat format = new StringFormat()
                           {
                               Alignment = StringAlignment.Center, //Horizontal Center
                               LineAlignment = StringAlignment.Center //Vertical Center
                           })
                {
                    g.DrawString(Text, DefaultFont, Brushes.Black,
                               new RectangleF(textPosition, this.size),
                               format);
                }
            }

            //dispose the DefaultFont
            DefaultFont.Dispose();

            if (Expandable)
            {
                if (Expanded)
                {
                    g.DrawImage(Properties.Resources.minus, new Point((int)textPosition.X + this.size.Width - Properties.Resources.minus.Width, (int)textPosition.Y));
                }
                else
                {
                    g.DrawImage(Properties.Resources.plus, new Point((int)textPosition.X + this.size.Width - Properties.Resources.plus.Width, (int)textPosition.Y));
                }
            }
            Pen p = new Pen(Color.Green);
            p.EndCap = LineCap.ArrowAnchor;
            // Arrows run from the middle of the right edge to the middle of each child's left
            // edge, only while expanded. Their ends come from the grid's BoundingRect, so they
            // follow each child's stored cell, not its drag position.
            foreach (NodeBox n in Childs)
            {
                if (Expanded)
                {
                    g.DrawLine(p, textPosition.X + this.size.Width, textPosition.Y + this.size.Height / 2,
                        Grid.BoundingRect(n).X, Grid.BoundingRect(n).Y + n.Height / 2);
                }
            }
            p.Dispose();
        }

        /// <summary>
        /// if the <see cref="NodeBox"/> is not Visible all its <see cref="Childs"/> must also be set invisible, and if visible the <see cref="Childs"/> become visiable
        /// </summary>
        [XmlAttribute]
        public bool Visible
        {
            get
            {
                return m_Visible;
            }
            // Recursive over the whole subtree, so Childs must not form a cycle. Hiding hides
            // every descendant. Showing reveals children only when this node is not collapsed, and
            // each child's own Expanded state decides the next level. Flags of hidden descendants
            // are kept.
            set
            {
                m_Visible = value;

                if (value == false)
                {
                    //hide all Childs too
                    foreach (NodeBox n in Childs)
                    {
                        n.Visible = false;
                    }
                }
                else if (Expandable == false || Expanded)
                {
                    //show all childnodes if this node is visible and
                    //if it has no childs (& Expanded is not important
                    //OR if it has childs, then  Expanded is important
                    foreach (NodeBox n in Childs)
                    {
                        n.Visible = true;
                    }
                }
            }
        }

        [XmlAttribute]
        public bool Expanded
        {
            get
            {
                return m_expanded;
            }
            // Children get Visible directly, even when this node is itself hidden. PropertyChanged
            // is raised on every assignment, also when the value is unchanged.
            set
            {
                //all Childs become visible (true) or become invisible (false)
                foreach (NodeBox n in Childs)
                {
                    n.Visible = value;
                }
                m_expanded = value;

                NotifyPropertyChanged("Expanded");
            }
        }

        [XmlIgnore]
        public bool Expandable
        {
            get
            {
                return Childs.Count > 0 && AllowExpand;
            }
        }

        /// <summary>
        /// Size of the whole subtree in cells, ignoring visibility. Width counts levels. Height
        /// sums child heights and adds one row when the child count is even, zero included, so the
        /// parent has a middle row. A leaf gives 1x1, two leaf children give 2x3, and three also
        /// give 2x3.
        /// </summary>
        public Size GetTreeSize()
        {
            Size Result = new Size();
            List<Size> Sizes = new List<Size>();

            foreach (NodeBox c in Childs)
                Sizes.Add(c.GetTreeSize());

            int MaxWidth = 0;
            for (int i = 0; i < Sizes.Count; i++)
                MaxWidth = Math.Max(MaxWidth, Sizes[i].Width);
            Result.Width = 1 + MaxWidth; //1=Node.Size.Width
            foreach (Size s in Sizes)
                Result.Height += s.Height;
            if (Childs.Count % 2 == 0)
                Result.Height += 1;
            Result.Height = Math.Max(1, Result.Height);

            return Result;
        }

        [XmlIgnore]
        public int TreeWidth
        {
            // Levels of the subtree, counting only children that are visible. A leaf gives 1.
            get
            {
                int Result = 0;

                foreach (NodeBox c in Childs)
                    if (c.Visible)
                        Result = Math.Max(Result, c.TreeWidth);

                return 1 + Result;
            }
        }

        [XmlIgnore]
        public int TreeHeight
        {
            get
            {
                // Rows of the subtree in the GetTreeSize layout, summing only visible children,
                // while the extra row follows the full child count. A node takes at least its own
                // row. Two leaf children give 1+1+1 = 3.
                int Result = 0;

                foreach (NodeBox c in Childs)
                    if (c.Visible)
                        Result += c.TreeHeight;

                if (Childs.Count % 2 == 0)
                    Result++;

                return Math.Max(1, Result);
            }
        }

        public Point TreeLocation
        {
            get { return m_TreeLocation; }
            set
            {
                // Places the subtree with its top-left at value: this node goes to the middle row,
                // top + TreeHeight / 2, and children stack one column to the right. Point is a
                // struct, so changes to value move only the children's anchors.
                m_TreeLocation = value;

                this.position.X = value.X;
                this.position.Y = value.Y + this.TreeHeight / 2;

                value.X = value.X + 1;

                foreach (NodeBox c in Childs)
                {
                    c.TreeLocation = value;
                    value.Y += c.TreeHeight;
                    // With an even child count, one empty row goes after the first half so the
                    // parent sits between them. For two leaves at top 0, the children land at rows
                    // 0 and 2 and the parent at row 1.
                    if (Childs.Count % 2 == 0 && Childs.IndexOf(c) == Childs.Count / 2 - 1)
                        value.Y++;
                }
            }
        }

        public Rectangle TreeBounds
        {
            get
            {
                // Cell bounds of this node and all descendants, hidden ones included, each taken
                // as a 1x1 cell at its stored position.
                Rectangle Result = new Rectangle(position, new Size(1, 1));
                foreach (NodeBox c in Childs)
                {
                    Result = Rectangle.Union(Result, c.TreeBounds);
                }
                return Result;
            }
        }

        public void MoveTreeLocation(Size by)
        {
            // Moves only the stored anchor. The cell position and the children stay where they
            // are.
            m_TreeLocation = m_TreeLocation + by;
        }

        public void MoveTree(Size by)
        {
            // Shifts the anchors and cells of the whole subtree by the same offset without laying
            // it out again.
            m_TreeLocation = m_TreeLocation + by;
            this.position = this.position + by;
            foreach (NodeBox c in Childs)
                c.MoveTree(by);
        }

        public event PropertyChangedEventHandler PropertyChanged;
        private void NotifyPropertyChanged(string info)
        {
            // The handler is read once, and nothing is called when no one has subscribed.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(info));
        }
    }
}
