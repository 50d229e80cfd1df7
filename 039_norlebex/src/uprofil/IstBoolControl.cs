/*
 * A form row with a caption and a check box, bound by member name to a data container. Setting
 * JAMember stores the name and copies it into Tag. CreateTransfer builds the checkbox transfer
 * item from that name. Layout works in two passes: GetFormAlign reports the minimum widths of the
 * caption column and the input column, then SetFormAlign places the child controls in the resolved
 * columns. The unit label is kept empty, so it adds only a minimal width.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using Evdavik.Services;

namespace norlebex.uprofil;

public class IstBoolControl : UserControl, IJAControl, IFormAlign
{
    protected INumberConvertible<double> m_currency;

    protected string m_member;

    private IContainer components;

    public System.Windows.Forms.Label CurrencyControl;

    public System.Windows.Forms.Label LabelControl;

    internal CheckBox InputControl;

    public INumberConvertible<double> Currency
    {
        get
        {
            return m_currency;
        }
        set
        {
            m_currency = value;
            // Only the value is stored. The unit label is cleared, so a check box row never shows
            // a unit.
            CurrencyControl.Text = string.Empty;
        }
    }

    public Control ErrorControl => InputControl;

    public string JAMember
    {
        get
        {
            return m_member;
        }
        set
        {
            m_member = value;
            Tag = m_member;
        }
    }

    public string Label
    {
        get
        {
            return LabelControl.Text;
        }
        set
        {
            LabelControl.Text = value;
        }
    }

    public IstBoolControl()
    {
        InitializeComponent();
        SetStyle(ControlStyles.SupportsTransparentBackColor, value: true);
        BackColor = Color.Transparent;
        // Removes the designer's "€" so the empty unit text is in place before the first layout
        // pass.
        CurrencyControl.Text = string.Empty;
    }

    public Evdavik.TransferItems.TransferItem CreateTransfer(object container)
    {
        // With no member name there is nothing to bind, so callers receive null instead of a
        // transfer item.
        if (m_member == null)
        {
            return null;
        }
        return new Evdavik.TransferItems.TransferCheckbox(InputControl, container, m_member);
    }

    public void GetFormAlign(FormAlignLayout pfl)
    {
        SizeF sizeF = pfl.g.MeasureString(LabelControl.Text, LabelControl.Font);
        // The measured width is padded by one pixel and rounded, e.g. 120.4 becomes round(121.4) =
        // 121.
        pfl[0].InnerMinimum((int)Math.Round(sizeF.Width + 1f));
        sizeF = pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font);
        CurrencyControl.Width = (int)Math.Round(sizeF.Width + 1f);
        // Column 1 needs the check box, a 4-pixel gap, the unit label and 20 spare pixels. With a
        // 15-pixel box and an empty unit measured as 1 pixel, that is 15+4+1+20 = 40.
        pfl[1].InnerMinimum(InputControl.Width + 4 + CurrencyControl.Width + 20);
    }

    public void SetFormAlign(FormAlignLayout pfl)
    {
        LabelControl.Left = pfl[0].InnerLeft;
        LabelControl.Width = pfl[0].InnerWidth;
        InputControl.Left = pfl[1].InnerLeft;
        // Uses the same 4-pixel gap that GetFormAlign reserved.
        CurrencyControl.Left = InputControl.Right + 4;
        // The control ends one pixel past column 1's absolute right edge.
        Width = pfl[1].AbsoluteRight + 1;
    }

    public Control ToControl()
    {
        return this;
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    [DebuggerStepThrough]
    private void InitializeComponent()
    {
        LabelControl = new System.Windows.Forms.Label();
        InputControl = new CheckBox();
        CurrencyControl = new System.Windows.Forms.Label();
        SuspendLayout();

        LabelControl.BackColor = Color.Transparent;
        LabelControl.Location = new Point(0, 0);
        LabelControl.Name = "LabelControl";
        LabelControl.Size = new Size(276, 20);
        LabelControl.TabIndex = 36;
        LabelControl.TextAlign = ContentAlignment.MiddleLeft;

        InputControl.AutoSize = true;
        InputControl.Location = new Point(282, 3);
        InputControl.Name = "InputControl";
        InputControl.Size = new Size(15, 14);
        InputControl.TabIndex = 39;
        InputControl.UseVisualStyleBackColor = true;

        CurrencyControl.BackColor = Color.Transparent;
        CurrencyControl.Location = new Point(376, 0);
        CurrencyControl.Name = "CurrencyControl";
        CurrencyControl.Size = new Size(28, 20);
        CurrencyControl.TabIndex = 38;
        CurrencyControl.Text = "€";
        CurrencyControl.TextAlign = ContentAlignment.MiddleLeft;

        Controls.Add(InputControl);
        Controls.Add(CurrencyControl);
        Controls.Add(LabelControl);
        Name = "IstBoolControl";
        Size = new Size(400, 20);
        ResumeLayout(false);
        PerformLayout();
    }
}
