/*
 * An abstract string cell editor that draws a row of buttons at the right edge of a focused
 * writable cell and calls ShowDialog with the index of a clicked button. Subclasses supply
 * ShowDialog and may override ButtonWidth and PaintButton. Paint and OnLButtonDown lay out the
 * buttons the same way, so drawn buttons and hit areas line up.
 */
using System;

using System.Windows.Forms;
using System.Drawing;

namespace Evdavik.Elements.Table
{
    public abstract class TextWithButtonEditor : CellEditor
    {
        /// <summary>
        /// Defaults to one button.
        /// </summary>
        protected int m_buttoncount;

        protected TextWithButtonEditor() : base(typeof(string))
        {
            m_buttoncount = 1;
        }

        public int ButtonCount
        {
            get { return m_buttoncount; }
            set { m_buttoncount = value; }
        }

        public abstract void ShowDialog(CellArgs a, int button);

        /// <summary>
        /// Each button is 16 pixels wide unless a subclass overrides this.
        /// </summary>
        public virtual int ButtonWidth(int button)
        {
            return 16;
        }

        public virtual void PaintButton(Graphics g, CellArgs a, Rectangle rc, int button)
        {
            // The cell's StringFormat is a new object on each access; it is changed here and disposed.
            using (StringFormat fmt = a.cell.StringFormat)
            {
                fmt.Trimming = StringTrimming.None;
                fmt.FormatFlags = StringFormatFlags.NoWrap;
                fmt.Alignment = StringAlignment.Center;
                g.DrawString("...", a.cell.Font, Brushes.Black, rc, fmt);
            }
        }

        public override void Paint(Graphics g, CellArgs a)
        {
            base.Paint(g, a);
            if ((a.state & CellState.focused) != 0
                && !a.cell.ReadOnly)
            {
                Rectangle rcfull = Rectangle.Round(a.FullRectangleScrolledZoomed);
                Rectangle rc = rcfull;
                // Button 0 is rightmost, and each later button sits to the left of the one before
                // it.
                for (int i = 0; i < m_buttoncount; i++)
                {
                    // Width is capped at what remains of the cell, e.g. a cell at X=0 and 100 wide
                    // with two 16-pixel buttons gives X=84 then X=68.
                    rc.X = rcfull.Right-Math.Min(ButtonWidth(i), rcfull.Width);
                    rc.Width = Math.Min(ButtonWidth(i), rcfull.Width);
                    ControlPaint.DrawButton(g, rc, ButtonState.Normal);

                    PaintButton(g, a, rc, i);
                    
                    // Shrinking the remaining width moves its right edge left for the next button.
                    rcfull.Width -= rc.Width;

                }
            }
        }

        public override bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            if ((a.state & CellState.focused) != 0
                    && !a.cell.ReadOnly 
                    && !justfocused)
            {
                Rectangle rcfull = Rectangle.Round(a.FullRectangleScrolledZoomed);
                Rectangle rc = rcfull;
                for (int i = 0; i < m_buttoncount; i++)
                {
                    rc.X = rcfull.Right - Math.Min(ButtonWidth(i), rcfull.Width);
                    rc.Width = Math.Min(ButtonWidth(i), rcfull.Width);
                    // The first button containing the point wins, and its index goes to
                    // ShowDialog.
                    if (rc.Contains(posX, posY))
                    {
                        ShowDialog(a, i);
                        return true;
                    }
                    rcfull.Width -= rc.Width;

                }
            }
            // False when not focused, read-only, just focused, or the click missed every button.
            return false;
        }
 
    }
}
