/*
 * Shows one RenderInfo as a control at a chosen zoom. Painting is scaled up by zoom, while mouse
 * positions are divided by zoom before they reach the RenderInfo, so the RenderInfo works in
 * unzoomed units. When the RenderInfo reports a selection change, the control invalidates itself
 * to repaint, and Dispose drops that subscription. For HTML export it writes the RenderInfo's HTML
 * text, or a picture of the control when there is no text.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Services;

#endregion

namespace Evdavik.Render;

public class RenderControl : UserControl, IHTMLFormatable
{
    private IContainer components;

    public RenderControl(RenderInfo ri)
    {
        InitializeComponent();
        RenderInfo = ri;
        // This handler is removed again in Dispose; otherwise the RenderInfo would keep this
        // control reachable after it is gone.
        ri.SelectedChanged += OnSelectedChanged;
        zoom = 1f;
        BackgroundImage = BaseCtrl.BaseControl.DefaultBackgroundImage;
        SetStyle(ControlStyles.SupportsTransparentBackColor, true);
        BackColor = Color.Transparent;
    }

    public RenderInfo RenderInfo { get; }

    public bool HorzCenterOnPage()
    {
        return RenderInfo.HorzCenterOnPage;
    }

    public HTMLFormat HTMLFormatable()
    {
        return HTMLFormat.Text;
    }

    /// <summary>
    /// An empty or null HTML string falls back to a picture of the control via PhotoControl.
    /// </summary>
    public void HTMLText(HTMLFormatter hfa)
    {
        var text = RenderInfo.HtmlCopyString();
        if (string.IsNullOrEmpty(text))
        {
            hfa.PhotoControl(this);
        }
        else
        {
            hfa.hs.WriteLine(text);
        }
    }

    protected override void OnMouseDown(MouseEventArgs e)
    {
        // Converts to unzoomed coordinates. For example, zoom 2 and X 101 give 50.5, which
        // Math.Round turns into 50 because it rounds halves to even. The base handler still gets
        // the original event.
        var me = new MouseEventArgs(e.Button, e.Clicks, (int)Math.Round(e.X / zoom),
            (int)Math.Round(e.Y / zoom), (int)Math.Round(e.Delta / zoom));
        if (RenderInfo != null)
        {
            RenderInfo.OnMouseDown(me, this);
        }

        // Focus is taken only after the RenderInfo has handled the press.
        Focus();
        base.OnMouseDown(e);
    }

    protected override void OnMouseHover(EventArgs e)
    {
        if (RenderInfo != null)
        {
            RenderInfo.OnMouseHover(e, this);
        }

        base.OnMouseHover(e);
    }

    protected override void OnMouseMove(MouseEventArgs e)
    {
        var me = new MouseEventArgs(e.Button, e.Clicks, (int)Math.Round(e.X / zoom),
            (int)Math.Round(e.Y / zoom), (int)Math.Round(e.Delta / zoom));
        if (RenderInfo != null)
        {
            RenderInfo.OnMouseMove(me, this);
        }

        base.OnMouseMove(e);
    }

    protected override void OnMouseUp(MouseEventArgs e)
    {
        var me = new MouseEventArgs(e.Button, e.Clicks, (int)Math.Round(e.X / zoom),
            (int)Math.Round(e.Y / zoom), (int)Math.Round(e.Delta / zoom));
        if (RenderInfo != null)
        {
            RenderInfo.OnMouseUp(me, this);
        }

        base.OnMouseUp(e);
    }

    protected override void OnPaint(PaintEventArgs pe)
    {
        base.OnPaint(pe);
        // The graphic and the selection are drawn scaled. The selection is drawn in finally, before
        // the scale is undone, so it is drawn even when the graphic fails.
        pe.Graphics.ScaleTransform(zoom, zoom);
        try
        {
            PaintGraphic(pe.Graphics);
        }
        catch (Exception ex)
        {
            Central.Instance.ErrorHandler().ReportError(ex);
        }
        finally
        {
            PaintSelection(pe.Graphics);
            pe.Graphics.ScaleTransform(1f / zoom, 1f / zoom);
        }
    }

    protected void OnSelectedChanged(RenderInfo sender)
    {
        Invalidate();
    }

    public void PaintGraphic(Graphics g)
    {
        RenderInfo?.Draw(g, 0, false);
    }

    public void PaintSelection(Graphics g)
    {
        RenderInfo?.DrawSelection(g);
    }

    /// <summary>
    /// Scale factor used by OnPaint and the mouse handlers; it starts at 1 and RenderedForm.zoom
    /// keeps it in step.
    /// </summary>
    public float zoom { get; set; }

    protected override void Dispose(bool disposing)
    {
        if (disposing && RenderInfo != null)
        {
            RenderInfo.SelectedChanged -= OnSelectedChanged;
        }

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
