/*
 * A cell editor that paints string values and, on a focused writable cell, a combo arrow at the
 * right edge. Clicking that arrow on an already focused cell, or pressing F4, begins editing with
 * a TextDropDownEdit holding the same value list and opens its list at once.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

using Evdavik.Services;
using System.Drawing;

namespace Evdavik.Elements.Table
{
    public class TextDropDownEditor : CellEditor
    {
        protected string[] m_values;
        protected object oldValue;

        public TextDropDownEditor(string[] values)
            : base(typeof(string))
        {
            m_values = values;
        }

        public override ITableEdit GetEditControl()
        {
            return new TextDropDownEdit(m_values);
        }

        public override void Paint(Graphics g, CellArgs a)
        {
            string str = string.Empty;
            object value = a.cell.Value;
            if (value != null)
                str = value.ToString();
            // Null or empty values paint no text, but the arrow may still be drawn.
            if (str.Length > 0)
            {
                StringFormat fmt = a.cell.StringFormat;
                // No trimming or wrapping, so long text is clipped by the rectangle rather than
                // shortened.
                fmt.Trimming = StringTrimming.None;
                fmt.FormatFlags = StringFormatFlags.NoWrap;
                g.DrawString(str, a.cell.Font, a.cell.foreground, a.PaddedRectangle, fmt);
            }
            if ((a.state & CellState.focused) != 0
                && !a.cell.ReadOnly)
            {
                Rectangle rc = Rectangle.Round(a.FullRectangleScrolledZoomed);
                // The arrow is 16 pixels wide at the right edge, or the whole cell if narrower: a
                // 100-wide cell at X=0 gives X=84, Width=16; a 10-wide cell gives X=0, Width=10.
                rc.X = rc.Right - Math.Min(16, rc.Width);
                rc.Width = Math.Min(16, rc.Width);
                ControlPaint.DrawComboButton(g,rc,ButtonState.Normal);
            }
        }

        public override bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            // A click that only just focused the cell does not open the list; it must be focused
            // already.
            if ((a.state & CellState.focused) != 0
                    && !a.cell.ReadOnly 
                    && !justfocused)
            {
                Rectangle rc = Rectangle.Round(a.FullRectangleScrolledZoomed);
                rc.X = rc.Right - Math.Min(16, rc.Width);
                rc.Width = Math.Min(16, rc.Width);
                // This hit area matches the rectangle Paint draws the arrow in.
                if (rc.Contains(posX, posY))
                {
                    this.BeginEdit(a, '\0');
                    // True reports the click as handled.
                    return true;
                }
            }
            return false;
        }

        public override void BeginEdit(CellArgs a, char firstchar)
        {
            // Read-only cells never start editing.
            if (a.cell.ReadOnly)
                return;
            base.BeginEdit(a, firstchar);
            ((ComboBox)a.tv.TableEdit.Control).DroppedDown = true;
        }

        public override bool InputKey(CellArgs a, Keys k)
        {
            // F4 opens the drop-down from the keyboard.
            if (k == Keys.F4)
            {
                BeginEdit(a, '\0');
                return true;
            }
            return base.InputKey(a, k);
        }


    }
}
