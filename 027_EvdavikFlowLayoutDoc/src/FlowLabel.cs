/*
 * A user control that paints a FlowLayoutDocument over its background colour and sizes itself from
 * a layout of that document. GetPreferredSize calls DoLayout, which lays the document out with a
 * FlowLayout on a temporary Graphics and keeps the first element's size as the content size.
 * Margins and padding are then added to that size. With MultiLine off the layout width is fixed at
 * 10000. With it on, the proposed width less margins, padding and 20 px is used. Mouse enter and
 * leave swap BackColor with HoverColor.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowLabel : UserControl
    {
        private FlowLayoutDocument m_document;
        private System.Drawing.SizeF m_docsize;
        protected Color m_oldcolor;
        private IContainer components;
        /// <summary>
        /// Defaults to beige. Setting Color.Empty turns the hover effect off.
        /// </summary>
        protected Color m_hoverColor = Color.Beige;
        public FlowLabel()
        {
            InitializeComponent();
            m_oldcolor = Color.Empty;
            AutoSize = true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            using (SolidBrush brush = new SolidBrush(BackColor))
            {
                e.Graphics.FillRectangle(brush, e.ClipRectangle);
            }
            if (m_document != null)
            {
                m_document.Draw(e.Graphics);
            }
        }

        public bool MultiLine { get; set; }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public FlowLayoutDocument Document
        {
            get { return m_document; }

            set
            {
                m_document = value;
                // Layout runs before the repaint so size and picture both reflect the new
                // document.
                PerformLayout();
                Invalidate();
            }
        }

        protected void DoLayout(float width)
        {
            // The temporary Graphics is only used for measuring and is disposed right after the
            // layout.
            Graphics g = CreateGraphics();
            Document.Reset();
            Document.Layout(new FlowLayout(g, width, false));
            g.Dispose();
            // An empty document gives a zero content size, so the preferred size is margins plus
            // padding only.
            if (Document.Count == 0)
            {
                m_docsize = Size.Empty;
            }
            else
            {
                // Only the first top-level element's size is taken as the whole content size.
                m_docsize = Document[0].Size;
            }

        }
        #region preferred size
        public override Size GetPreferredSize(Size proposedSize)
        {
            // int.MaxValue means unconstrained, so defaults of 400 by 100 are used. The height
            // only matters when there is no document.
            if (proposedSize.Width == int.MaxValue)
            {
                proposedSize.Width = 400;
            }
            if (proposedSize.Height == int.MaxValue)
            {
                proposedSize.Height = 100;
            }
            if (this.m_document == null)
            {
                return proposedSize;
            }

            if (MultiLine)
            {
                // With Margin 3 on each side, no padding and a proposed width of 300, the layout
                // width is 300 - 6 - 0 - 20 = 274.
                DoLayout(proposedSize.Width - this.Margin.Horizontal - this.Padding.Horizontal - 20);
                // Ceiling keeps fractional sizes from clipping: a width of 120.2 gives 121 + 6 =
                // 127.
                return new Size((int)Math.Ceiling(m_docsize.Width) + this.Margin.Horizontal + this.Padding.Horizontal, (int)Math.Ceiling(m_docsize.Height) + this.Margin.Vertical + this.Padding.Vertical);
            }
            DoLayout(10000);
            return new Size((int)Math.Ceiling(m_docsize.Width) + this.Margin.Horizontal + this.Padding.Horizontal, (int)Math.Ceiling(m_docsize.Height) + this.Margin.Vertical + this.Padding.Vertical);
        }
        #endregion

        #region Hover color

        public Color HoverColor
        {
            get { return m_hoverColor; }
            set { m_hoverColor = value; }
        }
        private void FlowLabel_MouseEnter(object sender, EventArgs e)
        {
            // The current colour is saved first so MouseLeave can restore it.
            if (m_hoverColor != Color.Empty)
            {
                m_oldcolor = this.BackColor;
                this.BackColor = m_hoverColor;
            }
        }
        private void FlowLabel_MouseLeave(object sender, EventArgs e)
        {
            // m_oldcolor is Empty until the first enter, so a leave without an earlier enter
            // changes nothing.
            if (m_hoverColor != Color.Empty && m_oldcolor != Color.Empty)
            {
                this.BackColor = m_oldcolor;
            }
        }
        #endregion

        /// <summary>
        /// Lays out at width 10000 and then renders at the control's current Width and Height. The
        /// control is not resized.
        /// </summary>
        public Bitmap DrawToBitmap()
        {
            if (m_document != null)
            {
                DoLayout(10000);
            }
            Bitmap b = new Bitmap(Width, Height);
            DrawToBitmap(b, new Rectangle(0, 0, b.Width, b.Height));
            return b;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Name = "FlowLabel";
            this.MouseEnter += new EventHandler(this.FlowLabel_MouseEnter);
            this.MouseLeave += new EventHandler(this.FlowLabel_MouseLeave);
            this.ResumeLayout(false);
        }
    }
}
