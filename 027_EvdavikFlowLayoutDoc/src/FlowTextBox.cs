/*
 * A user control that paints a FlowLayoutDocument at a zoom factor and lets the user pick document
 * elements by clicking. Assigning Document lays it out with a FlowLayout whose Graphics is scaled
 * by Zoom. OnPaint applies the same scale and restores the original transform afterwards. Mouse
 * positions are divided by the zoom before the document's indexer maps them to the array of
 * elements under that point. Repeated clicks on the same array cycle through its elements and
 * highlight each in turn. Mouse moves show the first non-empty ToolTip found in a newly entered
 * array.
 */
using System;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Linq;

namespace Evdavik.FlowLayoutDoc
{
    public class FlowTextBox : UserControl
    {
        private FlowLayoutDocument m_document;
        /// <summary>
        /// Both public fields are applied to the Graphics on every paint.
        /// </summary>
        public SmoothingMode SmoothingMode = SmoothingMode.AntiAlias;
        public TextRenderingHint TextRenderingHint = TextRenderingHint.ClearTypeGridFit;

        private IContainer components;
        private ToolTip toolTip1;

        /// <summary>
        /// The constructor sets this to 1 and the setter rejects 0, so the divisions in
        /// MouseToDocument always have a nonzero divisor.
        /// </summary>
        private float m_zoom;
        public FlowTextBox()
        {
            InitializeComponent();
            m_zoom = 1;
        }

        /// <summary>
        /// Holds the elements under the last click point, and m_currentIndex is the one currently
        /// selected among them.
        /// </summary>
        IFlowElement[] m_currentPosition;
        int m_currentIndex;
        /// <summary>
        /// The element currently drawn with the highlight brush, or null when nothing is selected.
        /// </summary>
        IFlowElement m_currentSelection;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var transform = e.Graphics.Transform;
            
            if (m_document != null)
            {
                e.Graphics.ScaleTransform(Zoom,Zoom);
                e.Graphics.SmoothingMode = SmoothingMode;
                e.Graphics.TextRenderingHint = TextRenderingHint;
                m_document.Draw(e.Graphics);
                // Restoring the saved transform undoes the zoom scaling after the document is
                // drawn.
                e.Graphics.Transform = transform;
            }
        }

        public FlowLayoutDocument Document 
        {
            get { return m_document; }
            
            set 
            { 
                m_document = value; 
                // Assigning null skips both layout and repaint.
                if (m_document != null) 
                {
                    DoLayout();
                    this.Invalidate();
                }
            }
        }

        protected void DoLayout()
        {
            Graphics g = this.CreateGraphics();
            g.ScaleTransform(Zoom, Zoom);
            Document.Layout(new FlowLayout(g,0, false));
            g.Dispose();
        }
        public float Zoom
        {
            get {
                if (m_zoom == 0)
                {
                    m_zoom = 1;
                }
                return m_zoom;
            }

            set {
                if (value != 0)
                {
                    m_zoom = value; if (Document != null)
                    {
                        // A new zoom only triggers a repaint. The layout computed when Document
                        // was assigned is not rerun.
                        Invalidate();
                    }
                }
            }
        }

        private void Select(IFlowElement element)
        {
            if (m_currentSelection != element)
            {
                if (m_currentSelection != null)
                {
                    // Clears the highlight brush from the old element before the new element gets
                    // Bisque.
                    m_currentSelection.Format.SetProperty(CellProp.brush, null);
                }
                m_currentSelection = element;
                if (m_currentSelection != null)
                {
                    m_currentSelection.Format.brush = Brushes.Bisque;
                }
                Invalidate();
            }
        }

        IFlowElement[] m_currentToolTip;
        private static bool PositionChanged(IFlowElement[] oldPosition,IFlowElement[] newPosition)
        {
            // A null old array means nothing was recorded yet, so the position always counts as
            // changed.
            if (oldPosition == null)
            {
                return true;
            }

            if (newPosition == null)
            {
                // Callers check for a null or empty array before calling, so a null here throws.
                throw new ArgumentNullException();
            }

            // Positions match only when both arrays hold equal elements in the same order.
            return !oldPosition.SequenceEqual(newPosition);
        }

        private Point MouseToDocument()
        {
            Point pt = Control.MousePosition;
            pt = this.PointToClient(pt);
            // Converts from zoomed client pixels to document units: at zoom 1.5 the point (30,45)
            // maps to (20,30).
            pt.X = (int)Math.Round(pt.X/m_zoom);
            pt.Y = (int)Math.Round(pt.Y / m_zoom);
            return pt;
        }
        private void FlowTextBox_Click(object sender, EventArgs e)
        {
            if (m_document != null)
            {
                IFlowElement[] position = m_document[MouseToDocument()];
                if (position != null && position.Length > 0)
                {
                    // A new spot selects its first element. Clicking the same spot again advances
                    // and wraps, so three stacked elements give indices 0, 1, 2, 0.
                    if (PositionChanged(m_currentPosition, position))
                    {
                        m_currentPosition = position;
                        m_currentIndex = 0;
                        Select(m_currentPosition[m_currentIndex]);
                    }
                    else
                    {
                        m_currentIndex++;
                        if (m_currentIndex >= m_currentPosition.Length)
                        {
                            m_currentIndex = 0;
                        }
                        Select(m_currentPosition[m_currentIndex]);
                    }
                }
                else
                {
                    // A click where no element lies clears the highlight.
                    Select(null);
                }
            }

        }

        private void FlowTextBox_MouseMove(object sender, MouseEventArgs e)
        {
            if (m_document != null)
            {
                IFlowElement[] position = m_document[MouseToDocument()];
                bool found = false;
                if (position != null && position.Length > 0)
                {
                    // The tooltip search runs only on entering a new element array. Moving within
                    // the same array keeps the current tooltip.
                    if (PositionChanged(m_currentToolTip, position))
                    {
                        m_currentToolTip = position;
                        // The first element in the array with a non-empty ToolTip wins.
                        foreach (IFlowElement element in position)
                        {
                            if (!string.IsNullOrEmpty(element.ToolTip))
                            {
                                toolTip1.SetToolTip(this, element.ToolTip);
                                toolTip1.Active = true;
                                found = true;
                                break;
                            }
                        }
                    }
                    else
                    {
                        found = true;
                    }
                }
                // Clearing m_currentToolTip lets the tooltip show again when the mouse returns to
                // the same spot.
                if (!found)
                {
                    toolTip1.Active = false;
                    m_currentToolTip = null;
                }
            }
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
            this.components = new Container();
            this.toolTip1 = new ToolTip(this.components);
            this.SuspendLayout();
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Name = "FlowTextBox";
            this.Click += new EventHandler(this.FlowTextBox_Click);
            this.MouseMove += new MouseEventHandler(this.FlowTextBox_MouseMove);
            this.ResumeLayout(false);
        }
    }
}
