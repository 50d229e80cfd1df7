/*
 * A read-only form row showing a caption, a bordered value label and a unit label. CreateTransfer
 * binds the value label to JAMember through a read-only transfer, with a percent variant for
 * percent style. Setting Currency derives the unit text from numberstyle. The two layout passes
 * follow the other rows: GetFormAlign reports minimum column widths, then SetFormAlign places the
 * controls.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.TransferItems;

namespace norlebex.uprofil;

public class IstSummeControl : UserControl, IJAControl, IFormAlign
{
    protected INumberConvertible<double> m_currency;

    private IContainer components;

    public System.Windows.Forms.Label CurrencyControl;

    public System.Windows.Forms.Label LabelControl;

    public System.Windows.Forms.Label Summe;

    public INumberConvertible<double> Currency
    {
        get
        {
            return m_currency;
        }
        set
        {
            m_currency = value;
            // As in the input row, set numberstyle before Currency, because the unit text is fixed
            // at that moment.
            CurrencyControl.Text = numberstyle switch
            {
                numberstyle.percentoneoptionaldigit => "%",
                numberstyle.unitless => string.Empty,
                _ => value.unit(),
            };
        }
    }

    /// <summary>
    /// There is no input control, so errors are shown on the value label.
    /// </summary>
    public Control ErrorControl => Summe;

    public string JAMember { get; set; }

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

    public numberstyle numberstyle { get; set; } = numberstyle.normal;

    public IstSummeControl()
    {
        InitializeComponent();
        SetStyle(ControlStyles.SupportsTransparentBackColor, value: true);
        BackColor = Color.Transparent;
        // The row has nothing to edit, so it is left out of tab navigation.
        TabStop = false;
        // These shared colours replace the designer's LightSteelBlue and DarkBlue.
        Summe.BackColor = BaseColors.ContrastBackground;
        LabelControl.ForeColor = BaseColors.DarkBackground;
    }

    public TransferItem CreateTransfer(object container)
    {
        // Only percent style gets the percent transfer; normal and unitless both use the plain
        // read-only double transfer.
        if (numberstyle != numberstyle.percentoneoptionaldigit)
        {
            return new TransferReadOnlyDouble(Summe, container, JAMember);
        }
        return new TransferReadonlyPercent(Summe, container, JAMember);
    }

    public void GetFormAlign(FormAlignLayout pfl)
    {
        SizeF sizeF = pfl.g.MeasureString(LabelControl.Text, LabelControl.Font);
        pfl[0].InnerMinimum((int)Math.Round(sizeF.Width + 1f));
        sizeF = pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font);
        CurrencyControl.Width = (int)Math.Round(sizeF.Width + 1f);
        // With the designer's 98-pixel value label and a unit measured at 11 pixels, column 1
        // needs 98+4+11+20 = 133.
        pfl[1].InnerMinimum(Summe.Width + 4 + CurrencyControl.Width + 20);
    }

    public void SetFormAlign(FormAlignLayout pfl)
    {
        LabelControl.Left = pfl[0].InnerLeft;
        LabelControl.Width = pfl[0].InnerWidth;
        // The value is shifted 20 pixels into column 1, spending the same 20 pixels that
        // GetFormAlign adds to the minimum.
        Summe.Left = pfl[1].InnerLeft + 20;
        CurrencyControl.Left = Summe.Right + 4;
        // This overrides the measured width from GetFormAlign, letting the unit label span the
        // whole inner column.
        CurrencyControl.Width = pfl[1].InnerWidth;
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
        CurrencyControl = new System.Windows.Forms.Label();
        Summe = new System.Windows.Forms.Label();
        LabelControl = new System.Windows.Forms.Label();
        SuspendLayout();

        CurrencyControl.Location = new Point(410, 0);
        CurrencyControl.Name = "CurrencyControl";
        CurrencyControl.Size = new Size(28, 18);
        CurrencyControl.TabIndex = 72;
        CurrencyControl.Text = "€";
        CurrencyControl.TextAlign = ContentAlignment.MiddleLeft;

        Summe.BackColor = Color.LightSteelBlue;
        Summe.BorderStyle = BorderStyle.FixedSingle;
        Summe.Location = new Point(306, 0);
        Summe.Name = "Summe";
        Summe.Size = new Size(98, 18);
        Summe.TabIndex = 71;
        Summe.TextAlign = ContentAlignment.TopRight;

        LabelControl.ForeColor = Color.DarkBlue;
        LabelControl.Name = "LabelControl";
        LabelControl.Size = new Size(302, 18);
        LabelControl.TabIndex = 70;
        LabelControl.Text = "Gesamtleistung";
        LabelControl.TextAlign = ContentAlignment.MiddleLeft;

        Controls.AddRange(new Control[] { CurrencyControl, Summe, LabelControl });
        Name = "IstSummeControl";
        Size = new Size(432, 18);
        ResumeLayout(false);
    }
}
