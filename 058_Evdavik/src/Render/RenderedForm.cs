/*
 * Hosts the controls for a Report's statements, one per row of a single-column TableLayoutPanel
 * that fills the form. SetReport subscribes to the report's Refresh event, and RefreshReport
 * rebuilds the controls from Report.Statements(). render lays out the first paragraph and sizes
 * each RenderControl from its RenderInfo and the zoom. Each statement's SelectedChanged is routed
 * to OnSelectionChanged, which keeps one selected RenderInfo in m_selection and raises the static
 * SelectionChanged event that all forms share. Zoom and size changes re-render only after render
 * has run once.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Basics;
using Evdavik.Services;

#endregion

namespace Evdavik.Render;

public class RenderedForm : BaseCtrl.BaseControl
{
    public delegate void SelectionChangedEventHandler(RenderedForm form);

    public static event SelectionChangedEventHandler SelectionChanged;
    protected List<Control> m_charts;
    private Report m_report;
    /// <summary>
    /// True until the first render call; while it is set, zoom and size changes don't trigger a
    /// render.
    /// </summary>
    private bool bFirstRender;
    protected float m_zoom;
    protected List<RenderInfo> m_selection;
    protected TableLayoutPanel m_tab;
    private IContainer components;

    public RenderedForm()
    {
        bFirstRender = true;
        InitializeComponent();
        m_zoom = 1f;
        m_selection = new List<RenderInfo>();
        m_charts = new List<Control>();
        m_tab = new TableLayoutPanel { BackColor = Color.Transparent, ColumnCount = 1 };
        m_tab.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
        m_tab.Dock = DockStyle.Fill;
        m_tab.AutoScroll = true;
        m_tab.GrowStyle = TableLayoutPanelGrowStyle.AddRows;
        Controls.Add(m_tab);
    }

    public RenderedForm(Report r) : this()
    {
        SetReport(r);
    }

    public Report Report => m_report;

    public RenderInfo[] Selection => m_selection.ToArray();

    public TableLayoutPanel tab => m_tab;

    /// <summary>
    /// Setting the zoom passes it to each RenderControl, then re-renders so their sizes follow.
    /// </summary>
    public float zoom
    {
        get => m_zoom;
        set
        {
            m_zoom = value;
            foreach (var c in m_charts.OfType<RenderControl>())
            {
                c.zoom = value;
            }

            if (!bFirstRender)
            {
                render();
            }
        }
    }

    protected void AddChart(Control r)
    {
        m_charts.Add(r);
        // Clearing both horizontal anchors makes the table panel center the control in its cell.
        if (r is RenderControl control && control.HorzCenterOnPage())
        {
            r.Anchor &= ~(AnchorStyles.Left | AnchorStyles.Right);
        }

        m_tab.Controls.Add(r);
        m_tab.RowStyles.Add(new RowStyle(SizeType.AutoSize));
        m_tab.RowCount = m_tab.RowCount + 1;
    }

    /// <summary>
    /// Overlays go in the form's own Controls rather than the table, and index sets their z-order
    /// among them.
    /// </summary>
    public void AddOverlay(Control c, int index)
    {
        Controls.Add(c);
        Controls.SetChildIndex(c, index);
    }

    protected void ClearCharts()
    {
        // Controls are removed from the table before they are disposed. The selection is cleared
        // because it holds RenderInfos of the old statements.
        var old = m_charts.ToArray();
        m_charts.Clear();
        m_tab.Controls.Clear();
        foreach (var c in old)
        {
            c.Dispose();
        }
        m_tab.RowStyles.Clear();
        m_tab.RowCount = 0;
        m_selection.Clear();
    }

    public void ClearSelection()
    {
        m_selection.Clear();
        foreach (var c in m_charts.OfType<RenderControl>())
        {
            c.RenderInfo.Selected = false;
        }

        SelectionChanged?.Invoke(this);
    }

    public TableRenderInfo[] GetTables()
    {
        List<TableRenderInfo> l = new();
        foreach (var C in m_charts.OfType<RenderControl>())
        {
            // Copy-disabled tables are skipped, line infos add their nested tables, and any other
            // RenderInfo adds nothing.
            switch (C.RenderInfo)
            {
                case TableRenderInfo t:
                {
                    if (t.DisableCopy())
                    {
                        continue;
                    }

                    l.Add(t);
                    continue;
                }
                case LineRenderInfo li:
                    l.AddRange(li.GetTables());
                    break;
            }
        }

        return l.ToArray();
    }

    protected void OnRefreshReport(Report sender)
    {
        RefreshReport();
        render();
    }

    public void OnSelectionChanged(RenderInfo Sender)
    {
        // Only one RenderInfo stays selected: every other selected one is deselected, then the
        // list is reset to hold just Sender. The loop runs over a copy, so the list may change
        // while it runs.
        if (Sender.Selected)
        {
            if (m_selection.Count > 0)
            {
                foreach (var ri in m_selection.ToArray())
                {
                    if (ri != Sender & ri.Selected)
                    {
                        ri.Selected = false;
                    }
                }

                m_selection.Clear();
            }

            m_selection.Add(Sender);
        }
        else
        {
            m_selection.Remove(Sender);
        }

        SelectionChanged?.Invoke(this);
    }

    protected override void OnSizeChanged(EventArgs e)
    {
        if (!bFirstRender)
        {
            // While render runs, a CollectPromptConsole wrapping the current console replaces it
            // in Central. The finally block restores the previous console even if render throws.
            var cp = new ServiceStack<IConsole>(Central.Instance, Sole.Console,
                new CollectPromptConsole(Central.Instance.Console()));
            try
            {
                render();
            }
            finally
            {
                cp.Restore();
            }
        }

        base.OnSizeChanged(e);
    }

    public Image PaintSelectionToImage()
    {
        float ah = 0f;
        float mw = 0f;
        var selection = Selection;
        if (selection.Length == 0)
        {
            throw new InvalidOperationException(Central.Instance.Translator()["NoSelection"]);
        }

        // Selections are stacked vertically. For example, sizes 100x40 and 80x30 give a 100x70
        // bitmap, and the translate in the next loop draws the second one at y 40.
        for (int I = 0, loopTo = selection.Length - 1; I <= loopTo; I++)
        {
            var sz = selection[I].size;
            ah += sz.Height;
            sz = selection[I].size;
            mw = Math.Max(mw, sz.Width);
        }

        var pic = new Bitmap((int)Math.Ceiling(mw), (int)Math.Ceiling(ah), System.Drawing.Imaging.PixelFormat.Format32bppArgb);
        var g = Graphics.FromImage(pic);
        g.FillRectangle(Brushes.White, 0f, 0f, mw, ah);
        for (int I = 0, loopTo1 = selection.Length - 1; I <= loopTo1; I++)
        {
            selection[I].Draw(g, 0, false);
            var sz = selection[I].size;
            g.TranslateTransform(0f, sz.Height);
        }

        g.Dispose();
        return pic;
    }

    public Image PaintToImage()
    {
        // Returns null when AutoScrollMinSize is empty; otherwise returns a new ARGB bitmap of
        // that size.
        return AutoScrollMinSize.IsEmpty ? null : (Image)new Bitmap(AutoScrollMinSize.Width, AutoScrollMinSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb);
    }

    protected void RefreshReport()
    {
        ClearCharts();
        if (m_report == null) return;

        RenderInfo[] stmts = Report.Statements();
        for (var n = 0; n <= stmts.Length - 1; n++)
        {
            // Removing before adding keeps a statement from being subscribed twice when the report
            // is refreshed again.
            stmts[n].SelectedChanged -= OnSelectionChanged;
            stmts[n].SelectedChanged += OnSelectionChanged;
            var ctrl = stmts[n].CreateControl();
            ctrl.BackgroundImage = DefaultBackgroundImage;
            ctrl.TabIndex = n;
            ctrl.Left = 2;
            AddChart(ctrl);
        }

        // A lone statement with a single render info is made unselectable and preselected, so
        // Selection and PaintSelectionToImage work without a click.
        if (stmts.Length == 1 && stmts[0].RenderInfoCount == 1)
        {
            stmts[0].Selectable = false;
            m_selection.Add(stmts[0]);
        }
    }

    public void render()
    {
        // A temporary Graphics from the form is used for layout and then disposed. Clearing
        // bFirstRender here enables re-rendering on zoom and size changes.
        var g = CreateGraphics();
        rendercharts(g);
        g.Dispose();
        Invalidate();
        bFirstRender = false;
    }

    protected virtual void rendercharts(Graphics g)
    {
        // Only the first paragraph is laid out. Nothing happens when there is no report, no
        // paragraph, or the first paragraph has no statements.
        if (m_report == null || !m_report.Paragraphs.Any()) return;
        if (m_report.Paragraphs[0].Statements().Length == 0) return;

        // The available size is the client area less 4 pixels, the form's padding, and the table's
        // margin and padding, with 20 more pixels taken from the width.
        var sz = new SizeF(ClientSize.Width - 4, ClientSize.Height - 4);
        sz.Width -= Padding.Horizontal + m_tab.Margin.Horizontal + m_tab.Padding.Horizontal;
        sz.Height -= Padding.Vertical + m_tab.Margin.Vertical + m_tab.Padding.Vertical;
        sz.Width -= 20f;
        m_report.Paragraphs[0].RenderDisplay(g, sz);
        for (var n = 0; n < m_charts.Count; n++)
        {
            float bp = n < m_charts.Count ? m_charts[n].Padding.Bottom : 0f;
            if (m_charts[n] is RenderControl ctrl)
            {
                var sz2 = ctrl.RenderInfo.size;
                // For example, size 200x100 at zoom 1.5 with bottom padding 3 gives 302x155.
                m_charts[n].Size = new Size((int)Math.Round(sz2.Width * zoom + 2f),
                    (int)Math.Round(sz2.Height * zoom + 2f + bp));
            }
        }
    }

    public void SelfSize()
    {
        // Sizes the form to the first chart plus 5 pixels; there must be at least one chart.
        Size = new Size(m_charts[0].Width + 5, m_charts[0].Height + 5);
    }

    public void SetBackgroundColor(Color c)
    {
        BackgroundImage = null;
        BackColor = c;
        foreach (var C in m_charts)
        {
            C.BackgroundImage = null;
            C.BackColor = c;
        }
    }

    /// <summary>
    /// The form owns its report: the previous one is unsubscribed, removed from abos and disposed.
    /// A null report leaves the form with no charts.
    /// </summary>
    public void SetReport(Report rep)
    {
        if (m_report != null)
        {
            m_report.Refresh -= OnRefreshReport;
            m_report.abos.Remove(this);
            ((IDisposable)m_report)?.Dispose();
        }

        m_report = rep;
        if (m_report != null)
        {
            m_report.Refresh += OnRefreshReport;
            m_report.abos.Add(this);
        }

        RefreshReport();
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
        components = new Container();
        AutoScaleMode = AutoScaleMode.Font;
    }
}
