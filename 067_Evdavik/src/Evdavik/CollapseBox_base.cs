/*
 * A user control with a clickable header that shows or hides one hosted child control, and lets
 * the user drag the bottom edge to resize that child. One bit-flag state field drives it: the
 * mouse, focus and collapse handlers set bits and invalidate regions, and the paint methods pass
 * that state to a replaceable design object that draws header, icon and frame. Expanding places
 * the child under the header and adds it to Controls, while collapsing removes it and shrinks the
 * box to header height. Every control added inside is hooked recursively, so hovering over nested
 * children keeps the header highlighted.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik
{
    public partial class CollapseBox : System.Windows.Forms.UserControl {
        /// <summary>
        /// Each member is a separate bit, so any combination can be held in m_state and tested with
        /// a mask against none.
        /// </summary>
        [Flags]
        public enum CollapseBoxState {
            none=0,
            collapsed=0x1,
            hover=0x2,
            focused=0x4,
            resizable=0x8,
            wrapText=0x10,
            usefullwidth=0x20,
            autoheight=0x40,
        }
        /// <summary>
        /// The hosted control, which sits in Controls only while the box is expanded.
        /// </summary>
        protected Control m_Control;
        protected CollapseBoxState m_state;
        protected CollapsableDesign m_Design;
        protected int m_HeaderHeight;
        /// <summary>
        /// Mouse position of the last applied drag step; each move is measured against it.
        /// </summary>
        Point m_dragLast;
        bool m_dragging;

        public bool Resizable {
            get {
                return (m_state & CollapseBoxState.resizable) != CollapseBoxState.none;
            }
            set {
                if (value)
                    m_state |= CollapseBoxState.resizable;
                else
                    m_state &= (~CollapseBoxState.resizable);
                // Double buffering is switched on together with resizing, because drag steps
                // repaint the whole control.
                DoubleBuffered = value;
            }
        }

        public bool AutoHeight {
            get {
                return (m_state & CollapseBoxState.autoheight) != CollapseBoxState.none;
            }
            set {
                if (value)
                    m_state |= CollapseBoxState.autoheight;
                else
                    m_state &= (~CollapseBoxState.autoheight);
            }
        }

        public CollapseBox() {
            InitializeComponent();
            AutoSize = true;
            m_HeaderHeight = 20;
            // The box starts collapsed, resizable and filling the full width, so ControlSize
            // stretches the child across the box.
            m_state = CollapseBoxState.collapsed | CollapseBoxState.resizable | CollapseBoxState.usefullwidth;
            m_Design = new RoundCollapsableDesign();
            Padding = new Padding(3, 1, 3, 5);
            ResizeRedraw = true;
        }

        public CollapsableDesign Designer {
            set {
                m_Design = value;
            }
            get {
                return m_Design;
            }
        }

        #region geometry
        /// <summary>
        /// The x position is 5 pixels inside the left padding, and the icon is centred vertically
        /// in the header: with the default padding and a 10-pixel icon it sits at (8, 1 + (20 - 10)
        /// / 2) = (8, 6).
        /// </summary>
        internal virtual Rectangle CollapseIconRectangle {
            get {
                return new Rectangle(
                    new Point(
                        Padding.Left + 5,
                        Padding.Top + (m_HeaderHeight - Designer.IconSize.Height) / 2),
                    Designer.IconSize);
            }
        }

        /// <summary>
        /// With the default padding and a 156-pixel width this is (3, 1, 150, 20).
        /// </summary>
        internal virtual Rectangle HeaderRectangle {
            get {
                return new Rectangle(Padding.Left, Padding.Top, Width - Padding.Horizontal, m_HeaderHeight);
            }
        }

        /// <summary>
        /// A 3-pixel grab strip just above the bottom padding: for a height of 150 and vertical
        /// padding 6 it spans rows 145 to 147.
        /// </summary>
        internal virtual Rectangle BottomLineRectangle {
            get {
                return new Rectangle(Padding.Left, Height - Padding.Vertical+1, Width - Padding.Horizontal, 3);
            }
        }
        #endregion

        #region state
        /// <summary>
        /// Hover flag; changing it repaints only the header.
        /// </summary>
        protected bool Active {
            get {
                return (m_state & CollapseBoxState.hover) != 0;
            }
            set {
                if (value != ((m_state & CollapseBoxState.hover) != 0)) {
                    // A MouseLeave event fires on the box itself when the pointer moves onto a
                    // child, so the hover bit is kept while the cursor is still inside the display
                    // area.
                    if (!value) {
                        if (DisplayRectangle.Contains(PointToClient(Cursor.Position)))
                            return; // we are still over control
                    }
                    if (value)
                        m_state |= CollapseBoxState.hover;
                    else
                        m_state &= (~CollapseBoxState.hover);
                    Invalidate(HeaderRectangle);
                }
            }
        }

        protected override void OnMouseEnter(EventArgs e) {
            base.OnMouseEnter(e);
            Active = true;
        }

        protected override void OnMouseLeave(EventArgs e) {
            base.OnMouseLeave(e);
            Active = false;
        }
        #endregion

        #region painting

        protected virtual void PaintHeader(PaintEventArgs e) {
            // draw header rectangle
            Designer.DrawHeaderRectangle(this, e, m_state);
            // draw collapse icon
            Designer.DrawCollapseIcon(CollapseIconRectangle, m_state, e);
            // draw text
            if (Text != "") {
                // The format and font are created for each paint and disposed by the using blocks.
                using (StringFormat format = new StringFormat())
                using (System.Drawing.Font headerFont = new System.Drawing.Font("Arial", 8.25f)) {
                    format.LineAlignment = StringAlignment.Center;
                    if ((m_state & CollapseBoxState.wrapText) != 0)
                        format.FormatFlags &= ~StringFormatFlags.NoWrap;
                    else
                        format.FormatFlags |=StringFormatFlags.NoWrap;
                    // The text fills the header from 3 pixels right of the icon to the header's
                    // right edge, and is centred vertically.
                    e.Graphics.DrawString(Text, headerFont, Brushes.White, new RectangleF(CollapseIconRectangle.Right + 3, HeaderRectangle.Top, HeaderRectangle.Right - (CollapseIconRectangle.Right + 3), HeaderRectangle.Height), format);
                }
            }
        }

        protected virtual void PaintFrame(PaintEventArgs e) {
            // draw frame
            if (!Collapsed)
                Designer.DrawFrame(this, e, m_state);
        }
		protected virtual void PaintContent(PaintEventArgs e) {
		}
        /// <summary>
        /// Painting order matters: the header comes first, then the frame (only when expanded),
        /// then any content a subclass draws on top.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            // set graphics mode
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            PaintHeader(e);
            PaintFrame(e);
            PaintContent(e);
        }
        #endregion

        #region collapse 
        /// <summary>
        /// A click toggles only when it lands on the collapse icon, not anywhere in the header.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e) {
            base.OnMouseClick(e);
            if (CollapseIconRectangle.Contains(e.Location))
                Toggle();
        }

        public Control ChildControl {
            get {
                return m_Control;
            }
            // The SizeChanged handler is moved from the old control to the new one. The control is
            // not added to Controls here; Collapse does that when the box expands.
            set {
                if (m_Control != null)
                    m_Control.SizeChanged -= new System.EventHandler(m_Control_SizeChanged);
                m_Control = value;
                if (m_Control != null)
                    m_Control.SizeChanged += new EventHandler(m_Control_SizeChanged);
            }
        }
        void m_Control_SizeChanged(object sender, EventArgs e) {
        }

        public void Toggle() {
            Collapse(!Collapsed);
        }
        public bool Collapsed {
            get {
                return (m_state & CollapseBoxState.collapsed) != 0;
            }
            // CollapsedChanged is raised only when the bit actually flips, so setting the current
            // value again raises nothing.
            private set {
                if (value != Collapsed) {
                    if (value)
                        m_state |= CollapseBoxState.collapsed;
                    else
                        m_state &= (~CollapseBoxState.collapsed);
                    if (CollapsedChanged != null)
                        CollapsedChanged(this, EventArgs.Empty);
                }
            }
        }

        public event EventHandler CollapsedChanged;

        /// <summary>
        /// Layout of the parent is suspended so the move, resize and Controls change are laid out
        /// once. The state changes only when a child control is set. Otherwise only the icon is
        /// repainted.
        /// </summary>
        public void Collapse(bool collapse) {
            if (collapse != Collapsed) {
                Parent.SuspendLayout();
                if (m_Control != null) {
                    // Collapsed is still true here, so this branch expands: the child is placed
                    // below the header, inset by padding and its own margin, and anchored so it
                    // follows the box's width, and also its height when AutoHeight is set.
                    if (Collapsed) {
                        Collapsed = collapse;
                        m_Control.Location = new Point(Padding.Left + m_Control.Margin.Left, Padding.Top + m_HeaderHeight + m_Control.Margin.Top);
                        m_Control.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
                        if (AutoHeight)
                            m_Control.Anchor |= AnchorStyles.Bottom;
                        m_Control.Size = ControlSize(Width);
                        this.Controls.Add(m_Control);
                    }
                    else {
                        Collapsed = collapse;
                        this.Controls.Remove(m_Control);
                        // Collapsed height is header plus vertical padding, 20 + 6 = 26 by
                        // default.
                        Height = m_HeaderHeight +Padding.Vertical;
                    }
                }
                
                    Invalidate(CollapseIconRectangle);
                Parent.ResumeLayout();
                
            }
        }

        /// <summary>
        /// The width available to the child is the proposed width minus both margins and padding:
        /// 156 - 6 - 6 = 144 with defaults. A height limit of 0 or AutoHeight means an effectively
        /// unbounded 10000. An empty preferred size falls back to the child's current size, clipped
        /// to 144 wide. With full-width set, the width becomes 144 unless the child's MaximumSize
        /// width is smaller and nonzero.
        /// </summary>
        protected Size ControlSize(int proposedWidth) {
            Size s=new Size(proposedWidth - m_Control.Margin.Horizontal-Padding.Horizontal , MaximumSize.Height);
            if (s.Height == 0 || AutoHeight)
                s.Height = 10000;
            Size pS = m_Control.GetPreferredSize(s);
            if (pS.IsEmpty)
                pS = new Size(Math.Min(s.Width, m_Control.Width), m_Control.Height);
            else
                pS.Width = Math.Min(s.Width, pS.Width);
            if ((m_state & CollapseBoxState.usefullwidth) != CollapseBoxState.none) {
                pS.Width = proposedWidth - m_Control.Margin.Horizontal-Padding.Horizontal;
                if (m_Control.MaximumSize.Width > 0)
                    if (m_Control.MaximumSize.Width < pS.Width)
                        pS.Width = m_Control.MaximumSize.Width;
            }
            return pS;
        }

        /// <summary>
        /// The width is always passed through. Collapsed or empty, the height is header plus
        /// padding. Expanded, it also includes the child and its vertical margin, and the child's
        /// height is taken from ControlSize when AutoHeight is set.
        /// </summary>
        public override Size GetPreferredSize(Size ProposedSize) {
            if (Collapsed || m_Control == null)
                return new Size(ProposedSize.Width, m_HeaderHeight + Padding.Vertical);
            else {
                if (AutoHeight)  {
                    Size pS = ControlSize(ProposedSize.Width);
                    return new Size(ProposedSize.Width, m_HeaderHeight + Padding.Vertical + pS.Height + m_Control.Margin.Vertical);
                }
                else
                    return new Size(ProposedSize.Width, m_HeaderHeight + Padding.Vertical + m_Control.Height + m_Control.Margin.Vertical);
            }
        }
        #endregion

        #region resizing
        /// <summary>
        /// A drag starts only on the bottom grab strip. Capture keeps mouse moves coming even when
        /// the pointer leaves the control.
        /// </summary>
        private void CollapsableControl_MouseDown(object sender, MouseEventArgs e) {
            if ((m_state & CollapseBoxState.resizable) != 0)
                if (BottomLineRectangle.Contains(e.Location)) {
                    Capture = true;
                    m_dragLast = e.Location;
                    m_dragging = true;
                }
        }

        private void CollapsableControl_MouseMove(object sender, MouseEventArgs e) {
            if ((m_state & CollapseBoxState.resizable) != 0) {
                if (!Capture) {
                    // Without a drag in progress, the cursor shows a split shape while over the
                    // grab strip.
                    Cursor = BottomLineRectangle.Contains(e.Location) ? Cursors.HSplit : Cursors.Default;
                }
                else {
                    if (m_dragging && m_Control != null && e.Y != m_dragLast.Y) {
                        // The child grows by the vertical distance moved. For example, with a
                        // child 100 high and the mouse moving from y 145 to 160, the child becomes
                        // 115 and the box grows by 15.
                        int newHeight = m_Control.Height + e.Y - m_dragLast.Y;
                        if (newHeight >= m_Control.MinimumSize.Height) {
                            // A step past a nonzero maximum height is ignored without updating
                            // m_dragLast, so the offset keeps adding up until the pointer comes
                            // back in range. A step below the minimum height is ignored in the
                            // same way.
                            if (newHeight > m_Control.MaximumSize.Height)
                                if (m_Control.MaximumSize.Height != 0)
                                    return;
                            m_Control.Height = newHeight;
                            this.Height += e.Y - m_dragLast.Y;
                            m_dragLast = e.Location;
                            Invalidate(false);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Ends the drag by releasing capture and restoring the cursor.
        /// </summary>
        private void CollapsableControl_MouseUp(object sender, MouseEventArgs e) {
            if ((m_state & CollapseBoxState.resizable) != 0)
                if (Capture) {
                    Capture = false;
                    m_dragging = false;
                    Cursor = Cursors.Default;
                }
        }
        #endregion

        #region control events
        /// <summary>
        /// Adding or removing a direct child hooks or unhooks it and all of its descendants.
        /// </summary>
        protected override void OnControlAdded(ControlEventArgs e) {
            base.OnControlAdded(e);
            AddChildControl(e.Control);
        }

        protected override void OnControlRemoved(ControlEventArgs e) {
            base.OnControlRemoved(e);
            RemoveChildControl(e.Control);
        }

        /// <summary>
        /// Subscribes to the control's add and remove events too, so controls nested later are also
        /// hooked. It then recurses into the existing children.
        /// </summary>
        private void AddChildControl(Control c) {
            c.ControlAdded += new ControlEventHandler(OnChildControlAdded);
            c.ControlRemoved += new ControlEventHandler(OnChildControlRemoved);
            c.MouseEnter += new EventHandler(OnChildMouseEnter);
            c.MouseLeave += new EventHandler(OnChildMouseLeave);
            // add sub controls
            foreach (Control tmp in c.Controls)
                AddChildControl(tmp);
        }
        /// <summary>
        /// Mirror of AddChildControl, so a removed subtree no longer sends hover events.
        /// </summary>
        private void RemoveChildControl(Control c) {
            c.ControlAdded -= new ControlEventHandler(OnChildControlAdded);
            c.ControlRemoved -= new ControlEventHandler(OnChildControlRemoved);
            c.MouseEnter -= new EventHandler(OnChildMouseEnter);
            c.MouseLeave -= new EventHandler(OnChildMouseLeave);
            // remove sub controls
            foreach (Control tmp in c.Controls)
                RemoveChildControl(tmp);
        }
        void OnChildControlAdded(object sender, ControlEventArgs e) {
            AddChildControl(e.Control);
        }

        void OnChildControlRemoved(object sender, ControlEventArgs e) {
            RemoveChildControl(e.Control);
        }
        /// <summary>
        /// Pointer movement over any nested control keeps the header highlighted. The leave handler
        /// defers to Active's cursor check.
        /// </summary>
        void OnChildMouseEnter(object sender, EventArgs e) {
            Active = true;
        }

        void OnChildMouseLeave(object sender, EventArgs e) {
            Active = false;
        }
        #endregion

        #region focus
        /// <summary>
        /// The focus bit is read by the design when it draws the header, so only the header is
        /// repainted.
        /// </summary>
        protected override void OnEnter(EventArgs e) {
            base.OnEnter(e);
            m_state |= CollapseBoxState.focused;
            Invalidate(HeaderRectangle);
        }
        protected override void OnLeave(EventArgs e) {
            base.OnLeave(e);
            m_state &= ~CollapseBoxState.focused;
            Invalidate(HeaderRectangle);
        }
        #endregion
        public override string Text {
            get {
                return base.Text;
            }
            // The text is painted in the header, so changing it repaints that area.
            set {
                base.Text = value;
                Invalidate(HeaderRectangle);
            }
        }
    }
}
