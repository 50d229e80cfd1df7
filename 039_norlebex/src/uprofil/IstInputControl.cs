/*
 * A form row with a caption, a right-aligned numeric text box and a unit label, bound by member
 * name to a data container. CreateTransfer turns the row into a TransferDouble, using a format
 * chosen by numberstyle along with the sign and range settings. Setting Currency derives the unit
 * text from numberstyle. GetFormAlign measures the caption and the unit to report minimum column
 * widths. SetFormAlign then places the controls in the resolved columns.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using teldarel.common;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.TransferItems;

namespace norlebex.uprofil;

public class IstInputControl : UserControl, IJAControl, IFormAlign
{
    protected INumberConvertible<double> m_currency;

    protected string m_member;

    private IContainer components;

    public System.Windows.Forms.Label CurrencyControl;

    public TextBox InputControl;

    public System.Windows.Forms.Label LabelControl;

    /// <summary>
    /// Not used by the row itself; it is only handed to TransferDouble in CreateTransfer.
    /// </summary>
    public bool allownegative { get; set; }

    public INumberConvertible<double> Currency
    {
        get
        {
            return m_currency;
        }
        set
        {
            m_currency = value;
            // The unit text is chosen when Currency is set: percent style gives "%", unitless
            // gives empty, and any other style takes the unit from the value. Set numberstyle
            // before Currency, because later changes to numberstyle do not update the label.
            CurrencyControl.Text = numberstyle switch
            {
                numberstyle.percentoneoptionaldigit => "%",
                numberstyle.unitless => string.Empty,
                _ => value.unit(),
            };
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

    /// <summary>
    /// Both bounds default to null and are passed through unchanged to TransferDouble.
    /// </summary>
    public double? MaxValue { get; set; } = null;

    public double? MinValue { get; set; } = null;

    public numberstyle numberstyle { get; set; } = numberstyle.normal;

    public IstInputControl()
    {
        InitializeComponent();
        SetStyle(ControlStyles.SupportsTransparentBackColor, value: true);
        BackColor = Color.Transparent;
    }

    public TransferItem CreateTransfer(object container)
    {
        if (m_member == null)
        {
            return null;
        }
        INumberConvertible<double> formatString;
        // Maps each of the three known styles to a format. Any other enum value throws
        // NotSupportedException, so a new style must be added here and in the Currency setter.
        switch (numberstyle)
        {
            case numberstyle.percentoneoptionaldigit:
                formatString = currency.percentoneoptionaldigit;
                break;
            case numberstyle.unitless:
                formatString = currency.unitless;
                break;
            case numberstyle.normal:
                formatString = TransferDouble.DefaultFormatString;
                break;
            default:
                throw new NotSupportedException();
        }
        return new TransferDouble(InputControl, container, m_member, formatString, allownegative, MinValue, MaxValue);
    }

    public void GetFormAlign(FormAlignLayout pfl)
    {
        SizeF sizeF = pfl.g.MeasureString(LabelControl.Text, LabelControl.Font);
        pfl[0].InnerMinimum((int)Math.Round(sizeF.Width + 1f));
        sizeF = pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font);
        CurrencyControl.Width = (int)Math.Round(sizeF.Width + 1f);
        // The 20 pixels are spare room after the unit. With a 100-pixel box and a unit measured at
        // 10.4 pixels, which rounds to 11, column 1 needs 100+4+11+20 = 135.
        pfl[1].InnerMinimum(InputControl.Width + 4 + CurrencyControl.Width + 20);
    }

    public void SetFormAlign(FormAlignLayout pfl)
    {
        LabelControl.Left = pfl[0].InnerLeft;
        LabelControl.Width = pfl[0].InnerWidth;
        InputControl.Left = pfl[1].InnerLeft;
        // The unit label sits 4 pixels right of the text box, the gap reserved in GetFormAlign.
        CurrencyControl.Left = InputControl.Right + 4;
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
        InputControl = new TextBox();
        LabelControl = new System.Windows.Forms.Label();
        SuspendLayout();

        CurrencyControl.BackColor = Color.Transparent;
        CurrencyControl.Location = new Point(376, 0);
        CurrencyControl.Name = "CurrencyControl";
        CurrencyControl.Size = new Size(28, 20);
        CurrencyControl.TabIndex = 38;
        CurrencyControl.Text = "€";
        CurrencyControl.TextAlign = ContentAlignment.MiddleLeft;

        InputControl.Location = new Point(272, 0);
        InputControl.Name = "InputControl";
        InputControl.TabIndex = 37;
        InputControl.Text = "";
        InputControl.TextAlign = HorizontalAlignment.Right;

        LabelControl.BackColor = Color.Transparent;
        LabelControl.Name = "LabelControl";
        LabelControl.Size = new Size(276, 20);
        LabelControl.TabIndex = 36;
        LabelControl.Text = "";
        LabelControl.TextAlign = ContentAlignment.MiddleLeft;

        Controls.AddRange(new Control[] { CurrencyControl, InputControl, LabelControl });
        Name = "IstInputControl";
        Size = new Size(400, 20);
        ResumeLayout(false);
    }
}
