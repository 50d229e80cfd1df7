/*
 * Serves as the base for one row of a TableLayoutPanel: the constructor appends a row and
 * remembers its index, and every later AddControl call places a control in that row. RowItems
 * holds the next free column, so the order of the Add calls in a subclass constructor fixes the
 * column layout. The helpers build labels, percent inputs, currency combos, output labels and
 * chart pictures and place them through AddControl. A null control only advances RowItems and
 * leaves an empty cell.
 */
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using System;
using System.Windows.Forms;

namespace norlebex.Risiken.Schwankungen
{
    internal abstract class BasicLine
    {
        private TableLayoutPanel m_panel;

        protected BasicLine(TableLayoutPanel panel)
        {
            m_panel = panel;
            // The new row's index is the style count before the new style is added, so rows are
            // numbered in construction order.
            Row = m_panel.RowStyles.Count;
            m_panel.RowCount++;
            m_panel.RowStyles.Add(new RowStyle());
        }

        protected int Row { get; }

        public int RowItems { get; private set; }

        /// <summary>
        /// Without a column the control goes to RowItems; with one it goes to that column and
        /// RowItems jumps past it. Example: with RowItems at 2, AddControl(c, 2) puts c at column 2
        /// spanning two cells and leaves RowItems at 4.
        /// </summary>
        protected void AddControl(Control ctrl, int span = 1, int Column = -1)
        {
            if (ctrl == null)
            {
                if (Column < 0)
                    RowItems += span;
                else
                    RowItems = Column + span;
                return;
            }
            if (Column < 0)
            {
                m_panel.Controls.Add(ctrl, RowItems, Row);
                RowItems += span;
            }
            else
            {
                m_panel.Controls.Add(ctrl, Column, Row);
                RowItems = Column + span;
            }

            if (span > 1)
                m_panel.SetColumnSpan(ctrl, span);
        }

        /// <summary>
        /// A null text gives a null label, which AddControl turns into a blank cell.
        /// </summary>
        protected static Label Label(string text, int padding = 0)
        {
            return text == null
                ? null
                : new Label { Text = text, Margin = new Padding(padding), TextAlign = System.Drawing.ContentAlignment.MiddleLeft, AutoSize = true, Anchor = AnchorStyles.Bottom | AnchorStyles.Right | AnchorStyles.Top };
        }

        /// <summary>
        /// With twocolumns the label spans two cells and the style of the second column gets the
        /// given width, so that column style must already exist. Example: RowItems goes from 2 to 4
        /// and ColumnStyles[3].Width is set to 20.
        /// </summary>
        protected void AddLabel(string stringtableID, bool twocolumns = false, float widthofsecondcolumn = 20.0f)
        {
            var l = Label(string.IsNullOrEmpty(stringtableID) ? null : Evdavik.Central.Instance.Translator()[stringtableID], 3);
            AddControl(l, twocolumns ? 2 : 1);
            if (twocolumns)
                m_panel.ColumnStyles[RowItems - 1].Width = widthofsecondcolumn;
        }

        protected void AddLabel(string stringtableID, int span)
        {
            AddControl(Label(string.IsNullOrEmpty(stringtableID) ? null : Evdavik.Central.Instance.Translator()[stringtableID], 3), span);
        }

        /// <summary>
        /// Takes two cells: the number box and a "%" label after it.
        /// </summary>
        protected DoubleBox AddInput(ErrorProvider ep, EventHandler validated)
        {
            var txt = new DoubleBox
            {
                Size = new System.Drawing.Size(44, 20),
                ErrorProvider = ep,
                Anchor = AnchorStyles.Right
            };
            if (validated != null)
                txt.Validated += validated.Invoke;
            AddControl(txt);
            var percent = Label("%");
            percent.Margin = new Padding(0, 1, 3, 1);
            AddControl(percent);
            return txt;
        }

        /// <summary>
        /// Combo indexes are mapped back into this array, so its order must match the combo items.
        /// </summary>
        protected object[] CurrencyItems = new string[] { "$", "£", "€", "¥" };

        protected ComboBox AddCombo(ErrorProvider ep, EventHandler validated)
        {
            var cb = new ComboBox();
            cb.Size = new System.Drawing.Size(44, 20);
            // Unlike AddInput, the handler is subscribed without a null check, so callers pass
            // one.
            cb.Validated += validated.Invoke;
            cb.Items.AddRange(CurrencyItems);
            cb.Anchor = AnchorStyles.Right;
            AddControl(cb);

            return cb;
        }

        protected Label AddOutput(string header)
        {
            if (header == null)
                throw new ArgumentNullException(nameof(header));
            var l = Label(header);
            l.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            l.Anchor = AnchorStyles.Right | AnchorStyles.Top;
            AddControl(l);
            return l;
        }

        /// <summary>
        /// Fixed 150 by 20 size, so every chart cell has the same width.
        /// </summary>
        protected PictureBox AddPicture()
        {
            var p = new PictureBox
            {
                Margin = new Padding(3, 0, 3, 0),
                Anchor = AnchorStyles.Left | AnchorStyles.Top,
                Size = new System.Drawing.Size(150, 20)
            };
            AddControl(p);
            return p;
        }

    }    
}
