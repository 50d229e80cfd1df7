/*
 * Keeps shared, lazily created table cell styles and frame colours, plus a global style registry
 * built once from them. It also provides editors that paint cells and turn mouse and keyboard
 * input into cell values or in-place edit controls. CellEditor.PaintAll draws a cell's background,
 * then its frame, then its content. InputKey, InputChar and the double-click handler lead to
 * BeginEdit, which puts an edit control over the cell. Subclasses change how content is drawn,
 * which edit control is made, and how clicks and keys change the value.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.Elements.Table
{
    public class TableStyles
    {
        /// <summary>
        /// Backing fields for the three base styles stay null until their property getter first
        /// runs; assigning null through a setter makes the next read rebuild the default.
        /// </summary>
        protected static TableItem m_title;
        protected static TableItem m_regular;
        protected static TableItem m_header;
        protected static Color m_outerframecolor = Color.DarkBlue;
        protected static Color m_innerframecolor = Color.LightGray;

        /// <summary>
        /// Each setter stores the colour and then raises FrameColorChanged. The event is protected,
        /// so only subclasses can subscribe; with no subscribers the null-conditional invoke does
        /// nothing.
        /// </summary>
        [ExternalSwitch("Tabelle Außenrahmen", Category = "Application;Farben")]
        public static Color OuterFrameColor
        {
            get { return m_outerframecolor; }
            set
            {
                m_outerframecolor = value;
                FrameColorChanged?.Invoke();
            }
        }

        [ExternalSwitch("Tabelle Innenrahmen", Category = "Application;Farben")]
        public static Color InnerFrameColor
        {
            get { return m_innerframecolor; }
            set
            {
                m_innerframecolor = value;
                FrameColorChanged?.Invoke();
            }
        }

        protected delegate void EmptyHandlder();

        /// <summary>
        /// Static, so every subscriber hears a change to either frame colour.
        /// </summary>
        protected static event EmptyHandlder FrameColorChanged;

        /// <summary>
        /// Reading or writing this creates the default Header style if none exists yet, because it
        /// goes through the Header getter.
        /// </summary>
        [ExternalSwitch("TableHeaderBackground", Category = "Application;Farben")]
        public static Brush TableHeaderBackground
        {
            get { return Header.brush; }
            set { Header.brush = value; }
        }

        /// <summary>
        /// Created on first read as a bold 12pt centred cell with 10 units of top and bottom
        /// padding, then cached for all later reads.
        /// </summary>
        public static TableItem Title
        {
            get
            {
                var ret = m_title;
                if (ret == null)
                {
                    ret = new TableCell();
                    ret.bold = true;
                    ret.fontsize = 12f;
                    ret.align = ContentAlignment.MiddleCenter;
                    ret.BottomPadding = 10;
                    ret.TopPadding = 10;
                    m_title = ret;
                }
                return ret;
            }
            set { m_title = value; }
        }

        /// <summary>
        /// Same lazy pattern as Title: bold, 10pt, centred, with 6 units of top and bottom padding.
        /// </summary>
        public static TableItem Regular
        {
            get
            {
                var ret = m_regular;
                if (ret == null)
                {
                    ret = new TableCell();
                    ret.bold = true;
                    ret.fontsize = 10f;
                    ret.align = ContentAlignment.MiddleCenter;
                    ret.BottomPadding = 6;
                    ret.TopPadding = 6;
                    m_regular = ret;
                }
                return ret;
            }
            set { m_regular = value; }
        }

        /// <summary>
        /// The default header has white bold text on a solid dark blue brush. DefaultTableFrame
        /// reads the colour of that brush.
        /// </summary>
        public static TableItem Header
        {
            get
            {
                var ret = m_header;
                if (ret == null)
                {
                    ret = new TableCell();
                    ret.bold = true;
                    ret.textcolor = Color.White;
                    ret.brush = new SolidBrush(Color.DarkBlue);
                    ret.fontsize = 10f;
                    ret.align = ContentAlignment.MiddleCenter;
                    m_header = ret;
                }
                return ret;
            }
            set { m_header = value; }
        }

        /// <summary>
        /// The outer frame takes the header brush's colour when that brush is a SolidBrush, and
        /// m_outerframecolor only otherwise. With the default header this gives a 2px dark blue
        /// box, whatever OuterFrameColor holds.
        /// </summary>
        public static void DefaultTableFrame(TableDef table)
        {
            var headerBrushColor = TableStyles.Header.brush as SolidBrush;
            Color c = headerBrushColor != null ? headerBrushColor.Color : m_outerframecolor;
            table.BoxFrame = new Pen(c, 2);
            table.setInnerFrame(new Pen(m_innerframecolor, 1));
            table.CellPadding = 4;
        }
    }

    /// <summary>
    /// A registry of named styles with case-insensitive keys, so "Header" and "header" find the
    /// same entry. A missing key reads as null.
    /// </summary>
    public class StyleCollection
    {
        protected Hashtable m_styles;

        /// <summary>
        /// The registered regular, header and title entries are the very instances TableStyles held
        /// at that moment. Assigning a new TableStyles.Regular later does not update them. The
        /// derived entries start from Regular's properties and then override a few.
        /// </summary>
        private StyleCollection()
        {
            m_styles = new Hashtable(StringComparer.InvariantCultureIgnoreCase);
            m_styles["regular"] = TableStyles.Regular;
            m_styles["header"] = TableStyles.Header;
            m_styles["title"] = TableStyles.Title;
            // "result" looks like Regular but adds a 1.5px black top line and bold text.
            var result = new TableCell();
            result.CopyProperties(TableStyles.Regular);
            result.TopFrame = new Pen(Color.Black, 1.5f);
            result.bold = true;
            m_styles["result"] = result;
            var hinweis = new TableCell();
            hinweis.CopyProperties(TableStyles.Regular);
            hinweis.italic = true;
            hinweis.textcolor = Color.Red;
            hinweis.align = ContentAlignment.MiddleCenter;
            m_styles["hinweis"] = hinweis;
            // "underline" starts from a fresh cell and only sets a 2px dark blue bottom line.
            var underline = new TableCell();
            underline.BottomFrame = new Pen(Color.DarkBlue, 2);
            m_styles["underline"] = underline;
        }

        public static StyleCollection Get
        {
            get { return m_global; }
        }

        /// <summary>
        /// Setting goes through Hashtable.Add, so assigning to a key that already exists throws
        /// instead of replacing the entry.
        /// </summary>
        public TableItem this[string key]
        {
            get { return (TableItem) m_styles[key]; }
            set { m_styles.Add(key, value); }
        }

        /// <summary>
        /// Built when the class is first used. Its constructor reads the TableStyles getters, which
        /// forces their defaults into existence.
        /// </summary>
        protected static StyleCollection m_global = new StyleCollection();
    }

    /// <summary>
    /// Edits a boolean value in place through a check box. It returns no edit control, so BeginEdit
    /// leaves early and no text box ever opens. The cell value must be null or a bool, because the
    /// casts throw on anything else.
    /// </summary>
    public class BoolEditor : CellEditor
    {
        public BoolEditor() : base(typeof(bool))
        {
        }

        public override ITableEdit GetEditControl()
        {
            return null;
        }

        public override void Paint(Graphics g, CellArgs a)
        {
            object v = a.cell.Value;
            if (v == null)
                v = false;
            // The box is at most 16px high and centred across the width. For example, a 40x20
            // padded area gives a 16x16 box moved 12px right and left at the top.
            var r = Rectangle.Ceiling(a.PaddedRectangle);
            r.Height = Math.Min(16, r.Height);
            if (r.Width > r.Height)
            {
                r.X += (r.Width - r.Height)/2;
                r.Width = r.Height;
            }
            ControlPaint.DrawCheckBox(g, r, ButtonState.Flat | ((bool) v ? ButtonState.Checked : 0));
        }

        public override bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            if (a.cell.ReadOnly)
                return false;
            var r = a.PaddedRectangle;
            // The click must land strictly within 8px of the padded area's centre on both axes.
            // The toggle turns null or false into true and true into false.
            if (Math.Abs(posX - r.X - r.Width/2) < 8 && Math.Abs(posY - r.Y - r.Height/2) < 8)
            {
                a.cell.Value = (a.cell.Value == null) || (!(bool) a.cell.Value);
                return true;
            }
            return false;
        }

        public override bool OnLButtonDblClick(CellArgs a, int posX, int posY)
        {
            return false;
        }

        public override bool Clear(CellArgs a)
        {
            // Clearing stores null, which paint and toggle treat as unchecked.
            a.cell.Value = null;
            return true;
        }

        /// <summary>
        /// Space toggles the same way a click does. Other keys go to the base, where Delete clears
        /// the value and Return or F2 end in a BeginEdit that opens nothing.
        /// </summary>
        public override bool InputKey(CellArgs a, Keys k)
        {
            if (!a.cell.ReadOnly && k == Keys.Space)
            {
                a.cell.Value = (a.cell.Value == null) || (!(bool) a.cell.Value);
                return true;
            }
            return base.InputKey(a, k);
        }
    }


    /// <summary>
    /// Uses the bool base type through BoolEditor's constructor. Unlike the check box, it can only
    /// set the value to true.
    /// </summary>
    public class RadioEditor : BoolEditor
    {
        public RadioEditor()
        {
        }

        public override void Paint(Graphics g, CellArgs a)
        {
            object v = a.cell.Value;
            if (v == null)
                v = false;
            var r = Rectangle.Ceiling(a.PaddedRectangle);
            r.Height = Math.Min(16, r.Height);
            if (r.Width > r.Height)
            {
                r.X += (r.Width - r.Height)/2;
                r.Width = r.Height;
            }
            // Read-only cells are drawn with the Inactive state, so the button looks disabled.
            ControlPaint.DrawRadioButton(g, r,
                                         ButtonState.Flat | (a.cell.ReadOnly ? ButtonState.Inactive : 0) |
                                         ((bool) v ? ButtonState.Checked : 0));
        }

        public override bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            // A radio button can only be switched on from here; clicking an already checked one
            // does nothing, and a null value counts as unchecked.
            if (a.cell.ReadOnly || (a.cell.Value != null && (bool) a.cell.Value))
                return false;
            var r = a.PaddedRectangle;
            if (Math.Abs(posX - r.X - r.Width/2) < 8 && Math.Abs(posY - r.Y - r.Height/2) < 8)
            {
                a.cell.Value = true;
                return true;
            }
            return false;
        }

        public override bool OnLButtonDblClick(CellArgs a, int posX, int posY)
        {
            return false;
        }

        /// <summary>
        /// Space or Return sets true. Any other key falls through to BoolEditor and then
        /// CellEditor, so Delete still clears the value to null.
        /// </summary>
        public override bool InputKey(CellArgs a, Keys k)
        {
            if (!a.cell.ReadOnly)
            {
                if (k == Keys.Space || k == Keys.Return)
                {
                    a.cell.Value = true;
                    return true;
                }
            }
            return base.InputKey(a, k);
        }
    }

    /// <summary>
    /// The base editor: it paints text and opens an edit control of basetype. Subclasses override
    /// the paint, edit-control and input hooks.
    /// </summary>
    public class CellEditor
    {
        protected validator m_validator;

        protected readonly Type basetype;

        public CellEditor(Type t)
        {
            basetype = t;
        }

        public validator Validator
        {
            set { m_validator = value; }
            get { return m_validator; }
        }

        /// <summary>
        /// Each flag is tested on its own, in the order background, frame, content, so text is
        /// drawn over the fill and the frame.
        /// </summary>
        public void PaintAll(Graphics g, CellArgs a, DrawFlags flags)
        {
            if ((flags & DrawFlags.background) != 0)
                PaintBackground(g, a);
            if ((flags & DrawFlags.frame) != 0)
                PaintFrame(g, a);
            if ((flags & DrawFlags.content) != 0)
                Paint(g, a);
        }

        /// <summary>
        /// A non-null BoxFrame draws the whole rectangle and the four side pens are ignored.
        /// Without one, each side is drawn only when its own pen is set.
        /// </summary>
        public virtual void PaintFrame(Graphics g, CellArgs a)
        {
            var r = a.FullRectangleScrolledZoomed;
            if (a.cell.BoxFrame != null)
                g.DrawRectangle(a.cell.BoxFrame, r.X, r.Y, r.Width, r.Height);
            else
            {
                if (a.cell.TopFrame != null)
                    g.DrawLine(a.cell.TopFrame, r.Left, r.Top, r.Right, r.Top);
                if (a.cell.BottomFrame != null)
                    g.DrawLine(a.cell.BottomFrame, r.Left, r.Bottom, r.Right, r.Bottom);
                if (a.cell.LeftFrame != null)
                    g.DrawLine(a.cell.LeftFrame, r.Left, r.Top, r.Left, r.Bottom);
                if (a.cell.RightFrame != null)
                    g.DrawLine(a.cell.RightFrame, r.Right, r.Top, r.Right, r.Bottom);
            }
        }

        public virtual void PaintBackground(Graphics g, CellArgs a)
        {
            Brush bg = a.cell.brush;
            if (bg != null)
                g.FillRectangle(bg, a.FullRectangleScrolledZoomed);
        }

        /// <summary>
        /// Empty text draws nothing. Otherwise the text is drawn on one line, with no wrapping or
        /// trimming, inside the padded rectangle.
        /// </summary>
        public virtual void Paint(Graphics g, CellArgs a)
        {
            var s = a.cell.StringValue();
            if (s.Length > 0)
            {
                StringFormat format = a.cell.StringFormat;
                format.Trimming = StringTrimming.None;
                format.FormatFlags = StringFormatFlags.NoWrap;
                g.DrawString(s, a.cell.Font, a.cell.foreground, a.PaddedRectangle, format);
                format.Dispose();
            }
        }

        public virtual bool OnLButtonDown(CellArgs a, int posX, int posY, bool justfocused)
        {
            return false;
        }

        public virtual bool OnLButtonDblClick(CellArgs a, int posX, int posY)
        {
            BeginEdit(a, '\0');
            return true;
        }

        public virtual ITableEdit GetEditControl()
        {
            return new TableEdit(basetype);
        }

        /// <summary>
        /// The validator runs only when no earlier handler has cancelled already. Its return value
        /// becomes Cancel, so true rejects the edited value.
        /// </summary>
        protected virtual void OnValidating(object sender, System.ComponentModel.CancelEventArgs c)
        {
            if (!(c.Cancel) && m_validator != null)
                c.Cancel = m_validator(((ITableEdit) sender).CellValue);
        }

        public virtual bool Clear(CellArgs a)
        {
            a.cell.Value = null;
            return true;
        }

        /// <summary>
        /// Does nothing for read-only cells, or when the cell's editor returns no control. The
        /// control is registered on the view as its TableEdit before it gets the value. For text
        /// boxes, a typed first character replaces the loaded text, so typing into a cell starts
        /// the edit with that character.
        /// </summary>
        public virtual void BeginEdit(CellArgs a, char firstchar)
        {
            if (a.cell.ReadOnly)
                return;
            Rectangle r = Rectangle.Round(a.FullRectangleScrolledZoomed);
            object content = a.cell.Value;
            ITableEdit edit = a.cell.Editor.GetEditControl();
            if (edit == null)
                return;
            edit.EditedCell = a.cell.Location;
            a.tv.TableEdit = edit;
            edit.ActivatedByTyping = firstchar;
            SetEditValue(edit, a);
            edit.EditedCell = new Point(a.cell.column, a.cell.row);

            if (edit.Control.GetType().IsSubclassOf(typeof(TextBoxBase)))
            {
                ((TextBoxBase) edit.Control).BorderStyle = BorderStyle.FixedSingle;
                if (firstchar != '\0')
                    edit.Control.Text = firstchar.ToString();
            }
            // The control covers the cell's scrolled and zoomed rectangle, rounded to whole
            // pixels, and uses a font scaled by the view's zoom.
            edit.Control.SetBounds(r.Left, r.Top, r.Width, r.Height, BoundsSpecified.All);
            edit.Control.Font = a.cell.ScaledFont(a.tv.zoom, 8);
            edit.Control.Visible = true;
        }

        /// <summary>
        /// SetEditValue and GetEditValue move the value between the cell and the control in
        /// opposite directions. Subclasses can override both to convert it.
        /// </summary>
        public virtual void SetEditValue(ITableEdit control, CellArgs args)
        {
            control.CellValue = args.cell.Value;
        }

        public virtual void GetEditValue(ITableEdit control, CellArgs args)
        {
            args.cell.Value = control.CellValue;
        }

        /// <summary>
        /// Return or F2 opens the editor with no first character. Delete reports handled only when
        /// Clear succeeds; any other key is left unhandled.
        /// </summary>
        public virtual bool InputKey(CellArgs a, Keys k)
        {
            if (k == Keys.Return || k == Keys.F2)
            {
                BeginEdit(a, '\0');
                return true;
            }
            if (k == Keys.Delete && Clear(a))
                return true;
            return false;
        }

        /// <summary>
        /// Every typed character opens the editor and is passed in as the first character.
        /// </summary>
        public virtual bool InputChar(CellArgs a, char c)
        {
            BeginEdit(a, c);
            return true;
        }
    }

    /// <summary>
    /// A typed editor whose edit control converts text to and from T through the given converter.
    /// </summary>
    public class CellEditor<T> : CellEditor
    {
        private readonly Evdavik.Formatting.IConvertibleType<T> m_converter;

        public CellEditor(Evdavik.Formatting.IConvertibleType<T> converter)
            : base(typeof(T))
        {
            m_converter = converter;
        }

        public override ITableEdit GetEditControl()
        {
            return new ConvertibleEdit<T>(m_converter);
        }
    }


    /// <summary>
    /// The type passed in is only stored. The edit control is always a
    /// ConvertibleEdit&lt;double?&gt; using PercentConvertible, whatever t is.
    /// </summary>
    [Obsolete("Replace with CellEditor<double> and a PercentConvertible")]
    public class PercentEditor : CellEditor
    {
        public PercentEditor(Type t) : base(t)
        {
        }

        public override ITableEdit GetEditControl()
        {
            return new ConvertibleEdit<double?>(new PercentConvertible());
        }
    }


    /// <summary>
    /// Shows a display string for a stored key. values and keys are parallel arrays matched by
    /// index, so unequal lengths throw after the fields are stored.
    /// </summary>
    public class DropDownEditor : TextDropDownEditor
    {
        protected object[] m_keys;

        protected object m_unselected;

        public DropDownEditor(string[] values, object[] keys, object unselected) : base(values)
        {
            m_keys = keys;
            m_unselected = unselected;
            if (values.Length != keys.Length)
                throw new InvalidOperationException("DropDownEditor values and keys must have same Length");
        }

        public override ITableEdit GetEditControl()
        {
            return new DropDownEdit(m_values, m_keys, m_unselected);
        }

        /// <summary>
        /// The cell value is looked up in m_keys with Equals, and the display text is taken at the
        /// same index. For example, values {"A","B"}, keys {1,2} and a value of 2 give index 1,
        /// which draws "B". Null, the unselected value, or a value not among the keys draws no
        /// text.
        /// </summary>
        public override void Paint(Graphics g, CellArgs a)
        {
            var v = string.Empty;
            var o = a.cell.Value;
            if (o != null && !o.Equals(m_unselected))
            {
                var idx = Array.IndexOf(m_keys, o);
                if (idx >= 0 && idx < m_values.Length)
                    v = m_values[idx];
            }
            if (v.Length > 0)
            {
                StringFormat format = a.cell.StringFormat;
                format.Trimming = StringTrimming.None;
                format.FormatFlags = StringFormatFlags.NoWrap;
                g.DrawString(v, a.cell.Font, a.cell.foreground, a.PaddedRectangle, format);
                format.Dispose();
            }
            // Focused, editable cells get a combo button in their rightmost 16px. For a cell at X
            // 10 with width 100, the button sits at X 94 and is 16px wide; a cell narrower than
            // 16px is covered entirely.
            if ((a.state & CellState.focused) == CellState.focused && !a.cell.ReadOnly)
            {
                var r = Rectangle.Round(a.FullRectangleScrolledZoomed);
                r.X = r.Right - Math.Min(16, r.Width);
                r.Width = Math.Min(16, r.Width);
                ControlPaint.DrawComboButton(g, r, ButtonState.Normal);
            }
        }

        /// <summary>
        /// Clearing stores an empty string, not null and not the unselected value.
        /// </summary>
        public override bool Clear(CellArgs a)
        {
            a.cell.Value = string.Empty;
            return true;
        }
    }
}
