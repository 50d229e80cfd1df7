// Stand-in for Telerik UI for WinForms controls (Telerik.WinControls.UI): plain WinForms controls
// with the Telerik member names the parts call.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public enum RadVerticalAlignment { Stretch, Top, Center, Bottom }
    public enum RadDropDownStyle { DropDown, DropDownList }
    public enum ToggleState { Off, On, Indeterminate }

    public class LayoutControlItemBase : RadItem
    {
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
    }

    /// <summary>Places its AssociatedControl on its bounds.</summary>
    public class LayoutControlItem : LayoutControlItemBase
    {
        public Control AssociatedControl { get; set; }
        public RadVerticalAlignment ControlVerticalAlignment { get; set; }
        public bool DrawText { get; set; }
    }

    /// <summary>A caption drawn by the layout control.</summary>
    public class LayoutControlLabelItem : LayoutControlItemBase
    {
        public bool DrawText { get; set; } = true;
    }

    public class LayoutControlSplitterItem : LayoutControlItemBase { }

    /// <summary>A captioned group; its items are laid out below the caption.</summary>
    public class LayoutControlGroupItem : LayoutControlItemBase
    {
        public RadItemCollection Items { get; } = new RadItemCollection();
        public bool ShowHeaderLine { get; set; } = true;
    }

    /// <summary>Lays out controls at the bounds of its items and draws the captions of labels and groups.</summary>
    public class RadLayoutControl : Panel, ISupportInitialize
    {
        internal const int GroupHeader = 20;
        public RadItemCollection Items { get; } = new RadItemCollection();
        public RadItemCollection HiddenItems { get; } = new RadItemCollection();
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { PerformLayout(); }

        private IEnumerable<(RadItem item, Rectangle bounds)> Placed(IEnumerable<RadItem> items, Point offset, bool visible)
        {
            foreach (var i in items)
            {
                var r = i.Bounds; r.Offset(offset);
                bool v = visible && i.Visibility == ElementVisibility.Visible;
                yield return (i, v ? r : Rectangle.Empty);
                if (i is LayoutControlGroupItem g)
                    foreach (var x in Placed(g.Items, new Point(r.X + 2, r.Y + GroupHeader), v)) yield return x;
            }
        }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            foreach (var (item, r) in Placed(Items, AutoScrollPosition, true))
                if (item is LayoutControlItem li && li.AssociatedControl != null)
                {
                    li.AssociatedControl.Visible = !r.IsEmpty;
                    if (!r.IsEmpty) li.AssociatedControl.Bounds = Rectangle.Inflate(r, -2, -2);
                }
            foreach (var item in HiddenItems.OfType<LayoutControlItem>())
                if (item.AssociatedControl != null) item.AssociatedControl.Visible = false;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (var (item, r) in Placed(Items, AutoScrollPosition, true))
            {
                if (r.IsEmpty) continue;
                if (item is LayoutControlLabelItem l && l.DrawText)
                    TextRenderer.DrawText(e.Graphics, l.Text, Font, r, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
                else if (item is LayoutControlGroupItem g)
                {
                    TextRenderer.DrawText(e.Graphics, g.Text, new Font(Font, FontStyle.Bold), new Rectangle(r.X, r.Y, r.Width, GroupHeader), ForeColor, TextFormatFlags.VerticalCenter);
                    e.Graphics.DrawLine(SystemPens.ControlDark, r.X, r.Y + GroupHeader - 2, r.Right, r.Y + GroupHeader - 2);
                }
            }
        }
    }

    public class RadLabel : Label, ISupportInitialize
    {
        public RadLabel() { AutoSize = true; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        /// <summary>
        /// The theme name is only stored in this stub; Telerik applies the named theme to the
        /// control.
        /// </summary>
        public string ThemeName { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadTextBoxControl : TextBox, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        /// <summary>
        /// NullText is only stored in this stub and never shown, while Telerik shows it as a prompt
        /// while the box is empty.
        /// </summary>
        public string NullText { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadTextBox : RadTextBoxControl { }

    public class RadDateTimePicker : DateTimePicker, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        /// <summary>
        /// Setting null is ignored here and the getter never gives null, so the picker keeps its
        /// last date; Telerik's picker clears to an empty date on null and then gives null.
        /// </summary>
        public DateTime? NullableValue { get => Value; set { if (value.HasValue) Value = value.Value; } }
        /// <summary>Telerik's picker takes DateTime.MinValue (its null date) as "no date"; the plain picker refuses it (before MinDate).</summary>
        public new DateTime Value { get => base.Value; set { if (value != DateTime.MinValue) base.Value = value; } }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>An entry of a Telerik list: text plus value; shown by its text.</summary>
    public class RadListDataItem : RadItem
    {
        public RadListDataItem() { }
        public RadListDataItem(string text) { Text = text; }
        public RadListDataItem(string text, object value) { Text = text; Value = value; }
        public object Value { get; set; }
        public bool Selected { get; set; }
        /// <summary>
        /// DataBoundItem is the same object as Value in this stub; in Telerik it is the bound
        /// source object, while Value comes from the ValueMember.
        /// </summary>
        public object DataBoundItem => Value;
        public override string ToString() => Text;
    }

    public class RadDropDownList : ComboBox, ISupportInitialize
    {
        public RadDropDownList() { base.DropDownStyle = ComboBoxStyle.DropDownList; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public bool DropDownAnimationEnabled { get; set; }
        /// <summary>
        /// NullText is kept but never drawn in this stub, unlike Telerik, which shows it while
        /// nothing is selected.
        /// </summary>
        public string NullText { get; set; }
        public new RadDropDownStyle DropDownStyle
        {
            get => base.DropDownStyle == ComboBoxStyle.DropDownList ? RadDropDownStyle.DropDownList : RadDropDownStyle.DropDown;
            set => base.DropDownStyle = value == RadDropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
        }
        public void BeginInit() { }
        public void EndInit() { }
        /// <summary>The list follows a BindingSource that gets another list (Mono's ComboBox keeps the items it read first).</summary>
        protected override void OnDataSourceChanged(EventArgs e)
        {
            base.OnDataSourceChanged(e);
            if (DataSource is BindingSource bs && !m_followed.Contains(bs)) { m_followed.Add(bs); bs.DataSourceChanged += Rebind; }
        }
        readonly List<BindingSource> m_followed = new List<BindingSource>();
        void Rebind(object sender, EventArgs e)
        {
            if (DataSource != sender) return;
            string display = DisplayMember, value = ValueMember;
            DataSource = null; DataSource = sender; DisplayMember = display; ValueMember = value;
        }
    }

    public class RadListControl : ListBox, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadCheckBox : CheckBox, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        public ToggleState ToggleState
        {
            get => CheckState == CheckState.Checked ? ToggleState.On : CheckState == CheckState.Indeterminate ? ToggleState.Indeterminate : ToggleState.Off;
            set => CheckState = value == ToggleState.On ? CheckState.Checked : value == ToggleState.Indeterminate ? CheckState.Indeterminate : CheckState.Unchecked;
        }
        public bool IsChecked { get => Checked; set => Checked = value; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadPanel : Panel, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadButton : Button, ISupportInitialize
    {
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RadMenuItem : RadItem
    {
        public RadMenuItem() { }
        public RadMenuItem(string text) { Text = text; }
        public RadItemCollection Items { get; } = new RadItemCollection();
    }

    /// <summary>A button that opens a menu of its items; clicking an item runs its Click handlers.</summary>
    public class RadDropDownButton : Button, ISupportInitialize
    {
        public RadItemCollection Items { get; } = new RadItemCollection();
        public string SvgImageXml { get; set; }
        public string ThemeName { get; set; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            var menu = new ContextMenuStrip();
            foreach (var item in Items) menu.Items.Add(Build(item));
            menu.Show(this, new Point(0, Height));
        }

        private static ToolStripItem Build(RadItem item)
        {
            var t = new ToolStripMenuItem(item.Text) { Tag = item };
            t.Click += (s, e) => item.PerformClick();
            if (item is RadMenuItem m)
                foreach (var c in m.Items) t.DropDownItems.Add(Build(c));
            return t;
        }
    }

    public class TrackBarRange
    {
        private readonly RadTrackBar owner;
        internal TrackBarRange(RadTrackBar owner) { this.owner = owner; }
        /// <summary>
        /// Start is only stored in this stub and moves no thumb; only End follows the slider value.
        /// </summary>
        public float Start { get; set; }
        public float End { get => owner.Value; set => owner.Value = (int)Math.Max(owner.Minimum, Math.Min(owner.Maximum, value)); }
    }

    public class LabelFormattingEventArgs : EventArgs
    {
        public LabelFormattingEventArgs(RadElement label) { LabelElement = label; }
        public RadElement LabelElement { get; }
    }

    /// <summary>The range whose value changed.</summary>
    public class RangeChangedEventArgs : EventArgs
    {
        public RangeChangedEventArgs(TrackBarRange range) { ChangedRange = range; }
        public TrackBarRange ChangedRange { get; }
    }

    public class RadTrackBar : TrackBar, ISupportInitialize
    {
        public RadTrackBar() { Ranges = new List<TrackBarRange> { new TrackBarRange(this) }; SetStyle(ControlStyles.SupportsTransparentBackColor, true); }
        /// <summary>Raised when the range end (the slider value) changes.</summary>
        public event EventHandler<RangeChangedEventArgs> RangeValueChanged;
        protected override void OnValueChanged(EventArgs e) { base.OnValueChanged(e); RangeValueChanged?.Invoke(this, new RangeChangedEventArgs(Ranges[0])); }
        public List<TrackBarRange> Ranges { get; }
        /// <summary>
        /// Here the large and small tick frequencies are mapped onto LargeChange and TickFrequency,
        /// so setting the large one changes the paging step; in Telerik they only set the spacing
        /// of the tick marks.
        /// </summary>
        public int LargeTickFrequency { get => LargeChange; set => LargeChange = value; }
        public int SmallTickFrequency { get => TickFrequency; set => TickFrequency = value; }
        /// <summary>
        /// This event is never raised in this stub, so no label formatting handler runs, unlike
        /// Telerik, which raises it for each tick label.
        /// </summary>
        public event EventHandler<LabelFormattingEventArgs> LabelFormatting;
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Size settings of a split panel (kept; the stand-in splits evenly).</summary>
    public class SplitPanelSizeInfo
    {
        public SizeF AutoSizeScale { get; set; }
        public Size SplitterCorrection { get; set; }
        public Size AbsoluteSize { get; set; }
    }

    public class SplitPanel : Panel, ISupportInitialize
    {
        /// <summary>
        /// SizeInfo is never read in this stub: the container splits evenly and has no splitter to
        /// drag, unlike Telerik's split container.
        /// </summary>
        public SplitPanelSizeInfo SizeInfo { get; } = new SplitPanelSizeInfo();
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>Lays its split panels side by side (or stacked) with equal shares.</summary>
    public class RadSplitContainer : TableLayoutPanel, ISupportInitialize
    {
        public ControlCollection SplitPanels => Controls;
        public Orientation Orientation { get; set; } = Orientation.Vertical;
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            e.Control.Dock = DockStyle.Fill;
            int n = Controls.Count;
            ColumnStyles.Clear(); RowStyles.Clear();
            if (Orientation == Orientation.Vertical) { ColumnCount = n; RowCount = 1; for (int i = 0; i < n; i++) ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f / n)); }
            else { RowCount = n; ColumnCount = 1; for (int i = 0; i < n; i++) RowStyles.Add(new RowStyle(SizeType.Percent, 100f / n)); }
        }
    }

    public class RadPageViewPage : TabPage
    {
        public RadPageViewPage() { }
        public RadPageViewPage(string text) : base(text) { }
    }

    public class RadPageView : TabControl, ISupportInitialize
    {
        public TabPageCollection Pages => TabPages;
        public RadPageViewPage SelectedPage { get => SelectedTab as RadPageViewPage; set => SelectedTab = value; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public void BeginInit() { }
        public void EndInit() { }
    }
}
