/*
 * Two nearly identical plan-row user controls each show a label, a read-only reference value, a
 * percent box with an apply button and an editable input with a unit label; the quote variant adds
 * a quote box with its own apply button. Typing in the input recomputes the percent change from
 * the reference, and the apply button runs the other way, writing reference × (1 + percent) into
 * the input and raising ForceModifyMember and then ForceDataToForm. The LockPercent flag stops
 * that write from re-triggering the percent calculation. For layout, GetFormAlign reports minimum
 * widths for five columns and SetFormAlign places the child controls in the columns it is given.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
//using Evdavik.Formatting.Definitions;
using Evdavik.Formatting;
using Evdavik.BaseCtrl;
using Evdavik.Properties;
using Evdavik.TransferItems;

namespace norlebex.uprofil
{
    public partial class PlanInputControl : UserControl, IPlanControl, IJAControl, IFormAlign
    {
        /// <summary>
        /// InitializeComponent has to run first because every child control field is null until it
        /// does.
        /// </summary>
        public PlanInputControl()
        {
            InitializeComponent();

            // WinForms only accepts Color.Transparent as a BackColor once this style is enabled,
            // so these two lines must stay in this order.
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.Transparent;

            VorgabeControl.BackColor = BaseColors.ContrastBackground;
            ApplyButton.BackColor = BaseColors.LighterBackground;

            InputControl.TextChanged += InputControl_TextChanged;
            ApplyButton.Click += ApplyButton_Click;
        }

        protected INumberConvertible<double> m_currency;
        public INumberConvertible<double> Currency
        {
            get { return m_currency; }
            // The unit text is picked from numberstyle at the moment of assignment, so numberstyle
            // must already be set; changing numberstyle later leaves the label as it was.
            set
            {
                m_currency = value;
                CurrencyControl.Text = numberstyle == numberstyle.percentage ? "%" : numberstyle == numberstyle.numeric ? string.Empty : value.unit();
            }
        }

        public bool allownegative { get; set; }

        public Control ErrorControl => InputControl;

        /// <summary>
        /// Percentage rows parse and format both the reference and the input with the percent
        /// converter, and every other row uses the assigned currency converter.
        /// </summary>
        private INumberConvertible<double> FormatString =>
            numberstyle == numberstyle.percentage ?
            teldarel.common.currency.percentoneoptionaldigit : m_currency;

        public string JAMember { get; set; }

        Control IPlanControl.VorgabeControl => VorgabeControl;

        public string Label 
        {
            get => LabelControl.Text;
            set => LabelControl.Text = value;
        }

        public double? MaxValue { get; set; }
        public double? MinValue { get; set; }

        public numberstyle numberstyle { get; set; }

        /// <summary>
        /// Returns null when no member name is set; otherwise the transfer is bound to InputControl
        /// only, with the numberstyle choosing the percent or the plain double variant.
        /// </summary>
        public TransferItem CreateTransfer(object container)
        {
            if (JAMember == null) return null;

            if (numberstyle != numberstyle.percentage)
                return new TransferDouble(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
            else
                return new TransferPercent(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
        }

        /// <summary>
        /// Column 2 covers the percent box through the apply button, with the designer positions
        /// 458 − 378 = 80 pixels. Column 3 is the input width plus a 4-pixel gap, the measured unit
        /// text and 20 pixels of spare room. As a side effect, CurrencyControl is resized to fit
        /// its text. Column 4 gets no minimum because this row has no quote box.
        /// </summary>
        public void GetFormAlign(FormAlignLayout pfl)
        {
            var size = pfl.g.MeasureString(LabelControl.Text, LabelControl.Font);
            pfl[0].InnerMinimum((int)Math.Round(size.Width + 1));

            pfl[1].InnerMinimum(VorgabeControl.Width);

            pfl[2].InnerMinimum(ApplyButton.Right - ProzentControl.Left);

            size = pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font);
            CurrencyControl.Width = (int)Math.Round(size.Width + 1);
            pfl[3].InnerMinimum(InputControl.Width + 4 + CurrencyControl.Width + 20);

            pfl[4].InnerMinimum(0);
        }

        private void InputControl_TextChanged(object sender, EventArgs e) => UpdatePercent();

        /// <summary>
        /// The percent box, its "%" label and the apply button are all shifted by the same amount,
        /// so their spacing from the designer is kept.
        /// </summary>
        public void SetFormAlign(FormAlignLayout pfl)
        {
            LabelControl.Left = pfl[0].InnerLeft;
            LabelControl.Width = pfl[0].InnerWidth;

            VorgabeControl.Left = pfl[1].InnerLeft;

            var dif = pfl[2].InnerLeft - ProzentControl.Left;
            ProzentControl.Left += dif;
            LabelProzent.Left += dif;
            ApplyButton.Left += dif;

            InputControl.Left = pfl[3].InnerLeft;
            CurrencyControl.Left = InputControl.Left + InputControl.Width + 4;

            Width = pfl.LastColumn.AbsoluteRight + 1;
        }

        public Control ToControl() => this;

        /// <summary>
        /// Example: a reference of 200 and an input of 230 give (230 − 200) / 200 = 0.15, which the
        /// percent converter formats. A reference of 0 writes "0" so that no division happens. If
        /// either text fails to parse, the percent box is left unchanged.
        /// </summary>
        public void UpdatePercent()
        {
            double v, i;

            if (LockPercent) return;

            if (Vorgabe(out v) && Input(out i))
            {
                if (v != 0)
                    ProzentControl.Text = teldarel.common.currency.percentoneoptionaldigit.Format((i - v) / v);
                else
                    ProzentControl.Text = "0";
            }
        }
        /// <summary>
        /// This flag is true only while UpdateResult writes InputControl, so the TextChanged
        /// handler does not overwrite the percent the user just applied with a value recomputed
        /// from the rounded input.
        /// </summary>
        protected bool LockPercent;

        public event IPlanControl.ForceDataToFormEventHandler ForceDataToForm;

        private void ApplyButton_Click(object sender, EventArgs e)
        {
            UpdateResult();
            ForceDataToForm?.Invoke(this);
        }

        public event IPlanControl.ForceModifyMemberEventHandler ForceModifyMember;
        /// <summary>
        /// Example: a reference of 200 and a percent of 0.15 give 200 × 1.15 = 230, which is
        /// written to the input and passed to ForceModifyMember. The percent is parsed with
        /// percentonedigit, while UpdatePercent displays values with percentoneoptionaldigit.
        /// </summary>
        public void UpdateResult()
        {
            LockPercent = true;

            double v, p;

            if (Vorgabe(out v) && Prozent(out p))
            {
                v *= (p + 1);

                InputControl.Text = FormatString.Format(v);

                ForceModifyMember?.Invoke(this, JAMember, v);
            }

            LockPercent = false;
        }

        private bool Vorgabe(out double v) { return FormatString.TryParse(VorgabeControl.Text, out v); }


        private bool Prozent(out double p) { return teldarel.common.currency.percentonedigit.TryParse(ProzentControl.Text, out p); }

        private bool Input(out double p) { return FormatString.TryParse(InputControl.Text, out p); }
    }

    public partial class PlanQuoteControl : UserControl, IPlanControl, IJAControl, IFormAlign
    {
        /// <summary>
        /// The form is kept only for ApplyQuote_Click, which reads the yearly "umsatz" value from
        /// it; a null form makes that click do nothing.
        /// </summary>
        public PlanQuoteControl(norlebex.uprofil.Forms.Input form)
        {
            InitializeComponent();

            this.form = form;

            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            BackColor = Color.Transparent;

            VorgabeControl.BackColor = BaseColors.ContrastBackground;
            ApplyButton.BackColor = BaseColors.LighterBackground;
            ApplyQuote.BackColor = BaseColors.LighterBackground;

               ApplyQuote.Click += ApplyQuote_Click;
            ApplyButton.Click += ApplyButton_Click;
            InputControl.TextChanged += InputControl_TextChanged;
        }
        norlebex.uprofil.Forms.Input form;

        protected INumberConvertible<double> m_currency;
        public INumberConvertible<double> Currency
        {
            get { return m_currency; }
            set
            {
                m_currency = value;
                CurrencyControl.Text = numberstyle == numberstyle.percentage ? "%" : numberstyle == numberstyle.numeric ? string.Empty : value.unit();
            }
        }

        public bool allownegative { get; set; }

        public Control ErrorControl => InputControl;

        private INumberConvertible<double> FormatString =>
            numberstyle == numberstyle.percentage ?
            teldarel.common.currency.percentoneoptionaldigit : m_currency;

        public string JAMember { get; set; }

        Control IPlanControl.VorgabeControl => VorgabeControl;

        public string Label 
        {
            get => LabelControl.Text;
            set => LabelControl.Text = value;
        }

        public double? MaxValue { get; set; }
        public double? MinValue { get; set; }

        public numberstyle numberstyle { get; set; }

        public TransferItem CreateTransfer(object container)
        {
            if (JAMember == null) return null;

            if (numberstyle != numberstyle.percentage)
                return new TransferDouble(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
            else
                return new TransferPercent(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
        }

        /// <summary>
        /// Unlike PlanInputControl, column 4 here covers the quote apply button through its "%"
        /// label, giving 676 − 592 = 84 pixels from the designer positions.
        /// </summary>
        public void GetFormAlign(FormAlignLayout pfl)
        {
            var size = pfl.g.MeasureString(LabelControl.Text, LabelControl.Font);
            pfl[0].InnerMinimum((int)Math.Round(size.Width + 1));

            pfl[1].InnerMinimum(VorgabeControl.Width);

            pfl[2].InnerMinimum(ApplyButton.Right - ProzentControl.Left);

            size = pfl.g.MeasureString(CurrencyControl.Text, CurrencyControl.Font);
            CurrencyControl.Width = (int)Math.Round(size.Width + 1);
            pfl[3].InnerMinimum(InputControl.Width + 4 + CurrencyControl.Width + 20);

            pfl[4].InnerMinimum(ProzentQuote.Right - ApplyQuote.Left);
        }

        private void InputControl_TextChanged(object sender, EventArgs e) => UpdatePercent();

        public void SetFormAlign(FormAlignLayout pfl)
        {
            LabelControl.Left = pfl[0].InnerLeft;
            LabelControl.Width = pfl[0].InnerWidth;

            VorgabeControl.Left = pfl[1].InnerLeft;

            var dif = pfl[2].InnerLeft - ProzentControl.Left;
            ProzentControl.Left += dif;
            LabelProzent.Left += dif;
            ApplyButton.Left += dif;

            InputControl.Left = pfl[3].InnerLeft;
            CurrencyControl.Left = InputControl.Left + InputControl.Width + 4;

            // The quote button is moved straight to the column start, and the quote box and its
            // "%" label follow by the same offset.
            dif = pfl[4].InnerLeft - ApplyQuote.Left;
            ApplyQuote.Left = pfl[4].InnerLeft;
            Quote.Left += dif;
            ProzentQuote.Left += dif;

            Width = pfl.LastColumn.AbsoluteRight + 1;
        }

        public Control ToControl() => this;

        public void UpdatePercent()
        {
            double v, i;

            if (LockPercent) return;

            if (Vorgabe(out v) && Input(out i))
            {
                // The PercentBox is given the raw ratio and does its own formatting, instead of
                // receiving formatted text as in PlanInputControl.
                if (v != 0)
                    ProzentControl.SetDoubleValue((i - v) / v);
                else
                    ProzentControl.Text = "0";
            }
        }
        protected bool LockPercent;

        public event IPlanControl.ForceDataToFormEventHandler ForceDataToForm;

        private void ApplyButton_Click(object sender, EventArgs e)
        {
            UpdateResult();
            ForceDataToForm?.Invoke(this);
        }

        /// <summary>
        /// Example: a quote of 0.1 and an umsatz of 50000 put 5000 into the input. Both events are
        /// raised here directly. LockPercent is not set, so the text change also recomputes the
        /// percent box against the reference.
        /// </summary>
        private void ApplyQuote_Click(object sender, EventArgs e)
        {
            double q;

            if (Quote.GetDoubleValue(out q) && form!=null)
            {
                q *= form.Jahr["umsatz"];

                InputControl.Text = FormatString.Format(q);

                ForceModifyMember?.Invoke(this, JAMember, q);
                ForceDataToForm?.Invoke(this);
            }
        }

        public event IPlanControl.ForceModifyMemberEventHandler ForceModifyMember;
        public void UpdateResult()
        {
            LockPercent = true;

            double v, p;

            if (Vorgabe(out v) && Prozent(out p))
            {
                v *= (p + 1);

                InputControl.Text = FormatString.Format(v);

                ForceModifyMember?.Invoke(this, JAMember, v);
            }

            LockPercent = false;
        }

        protected bool Vorgabe(out double v) { return FormatString.TryParse(VorgabeControl.Text, out v); }

        /// <summary>
        /// Sets the quote to the reference divided by the given umsatz, for example 5000 / 50000 =
        /// 0.1; if the reference text does not parse, the quote box is left unchanged.
        /// </summary>
        public void ComputeQuote(double umsatz)
        {
            if (Vorgabe(out double v)) Quote.SetDoubleValue(v / umsatz);
        }


        private bool Prozent(out double p) { return teldarel.common.currency.percentonedigit.TryParse(ProzentControl.Text, out p); }

        private bool Input(out double p) { return FormatString.TryParse(InputControl.Text, out p); }
    }
}
