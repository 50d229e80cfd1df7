/*
 * A form row that shows a read-only reference value, a percentage box and an editable amount, and
 * keeps them consistent. Applying the button sets the amount to the reference value raised by the
 * percentage. Validating a typed amount works back to the percentage instead. When a
 * `Jahresabschluss` is attached, each validated amount is stored under "zinsaufwendungen" and its
 * "ImpliziterZinssatz" entry is shown as a percent. Column layout is measured in `GetFormAlign`
 * and applied in `SetFormAlign`.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.Formatting;
using Evdavik.TransferItems;
using Evdavik.BaseCtrl;
using teldarel.common;

namespace norlebex.uprofil.Forms
{
    public class PlanZinsControl : UserControl, IPlanControl, IJAControl, IFormAlign
    {
        protected DoubleBox InputControl;
        private System.ComponentModel.IContainer components;
        protected Label LabelControl;
        protected Label LabelProzent;
        public PercentBox ProzentControl;
        public Label VorgabeControl;
        internal Label Zinssatz;
        protected Label CurrencyControl;
        internal ErrorProvider ErrorProvider1;
        protected Button ApplyButton;

        public PlanZinsControl()
        {
            InitializeComponent();
            // The style must be enabled before `BackColor` is set, because WinForms rejects a
            // transparent back colour on controls without this style.
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            this.BackColor = System.Drawing.Color.Transparent;

            VorgabeControl.BackColor = BaseColors.ContrastBackground;
            ApplyButton.BackColor = BaseColors.LighterBackground;

            // Hooked to `Validated`, not `TextChanged`, so the handler runs only after the amount
            // box loses focus and passes validation.
            InputControl.Validated += InputControl_TextChanged;
            ApplyButton.Click += ApplyButton_Click;

        }
        /// <summary>
        /// Writes the computed amount first, then raises `ForceDataToForm` so the owning form
        /// refreshes from the new value.
        /// </summary>
        void ApplyButton_Click(object sender, EventArgs e)
        {
            UpdateResult();
            if (ForceDataToForm != null) ForceDataToForm(this);
        }

        public bool allownegative { get; set; }

        protected Input.PropertyTransfer j;

        public Evdavik.Formatting.INumberConvertible<double> Currency
        {
            get { return m_currency; }
            // The unit label follows `numberstyle` as it is when this setter runs, so
            // `numberstyle` should be assigned before `Currency`.
            set 
            {
                m_currency = value;
                InputControl.NumberFormat = value;
                switch (numberstyle)
                {
                    case Evdavik.Formatting.numberstyle.Percent:
                        CurrencyControl.Text = "%";
                        break;
                    case Evdavik.Formatting.numberstyle.Number:
                        CurrencyControl.Text = string.Empty;
                        break;
                    default:
                        CurrencyControl.Text = value.unit();
                        break;
                }
            }
        }
        protected INumberConvertible<double> m_currency;

        /// <summary>
        /// For percent style a fixed percent format is used. Otherwise it falls back to
        /// `m_currency`, which stays null until `Currency` is set.
        /// </summary>
        Evdavik.Formatting.INumberConvertible<double> FormatString { get { 
            if (numberstyle == Evdavik.Formatting.numberstyle.Percent) return teldarel.common.currency.percentoneoptionaldigit;
            return m_currency;
        } }

        /// <summary>
        /// Set while `UpdateResult` writes the amount, so that percent recalculation does not feed
        /// back into the percentage being applied.
        /// </summary>
        protected bool LockPercent = false;

        protected teldarel.data.Jahresabschluss m_j = null;
        public void ComputeZinssatz(teldarel.data.Jahresabschluss j)
        {
            m_j = j;
            ComputeZinssatz();
        }
        public void ComputeZinssatz()
        {
            // The format scales by 100 and keeps at most one decimal, e.g. 0.125 shows as "12.5%".
            if(m_j != null) Zinssatz.Text = string.Format("{0:0.#%}",m_j["ImpliziterZinssatz"]);
        }

        #region IControl Members

        public Control ErrorControl { get { return this.InputControl; } }

        public void UpdateResult()
        {
            LockPercent = true;

            double v, p;
            if (Vorgabe(out v) && Prozent(out p))
            {
                // Example: reference 1000 and percentage 0.05 give 1000 × 1.05 = 1050, which is
                // written to the box and reported through `ForceModifyMember` under `JAMember`.
                v *= p + 1;
                InputControl.DoubleValue = v;
                if (ForceModifyMember != null) ForceModifyMember(this, JAMember, v);
            }
            LockPercent = false;
        }

        public void UpdatePercent()
        {
            double v, i;
            // Skipped while `UpdateResult` holds the lock. Example: reference 1000 and amount 1100
            // give (1100 − 1000) / 1000 = 0.1. A zero reference shows "0" instead of dividing by
            // zero.
            if(!LockPercent && Vorgabe(out v) & Input(out i))
            {
                if (v != 0) ProzentControl.SetDoubleValue((i - v) / v);
                else ProzentControl.Text = "0";               
            }
        }

        bool Vorgabe(out double v){ return FormatString.TryParse(VorgabeControl.Text, out v); }
        /// <summary>
        /// The percentage is always parsed with the one-digit percent format, independent of
        /// `Currency`.
        /// </summary>
        bool Prozent(out double p) { return ((INumberConvertible<double>)currency.percentonedigit).TryParse(ProzentControl.Text, out p); }
        bool Input(out double p) { return FormatString.TryParse(InputControl.Text, out p); }

        public string Label
        {
            get { return this.LabelControl.Text; }
            set { this.LabelControl.Text = value; }
        }

        public void GetFormAlign(Evdavik.BaseCtrl.FormAlignLayout pfl)
        {
            var s = pfl.g.MeasureString(this.LabelControl.Text, this.LabelControl.Font);
            // Adds one pixel after rounding the measured text width.
            pfl[0].InnerMinimum((int)Math.Round(s.Width + 1));

            pfl[1].InnerMinimum(VorgabeControl.Width);

            // Column 2 must hold everything from the percentage box to the right edge of the
            // button.
            pfl[2].InnerMinimum(ApplyButton.Right - ProzentControl.Left);

            s = pfl.g.MeasureString(this.CurrencyControl.Text, this.CurrencyControl.Font);
            this.CurrencyControl.Width = (int)Math.Round(s.Width + 1);
            // The amount box, a 4-pixel gap, the unit label, and 20 pixels of slack.
            pfl[3].InnerMinimum(this.InputControl.Width + 4 + CurrencyControl.Width + 20);
        }

        public void SetFormAlign(FormAlignLayout pfl)
        {
            this.LabelControl.Left = pfl[0].InnerLeft;
            this.LabelControl.Width = pfl[0].InnerWidth;
            VorgabeControl.Left = pfl[1].InnerLeft;
            // The percentage box, its "%" label and the button move by the same offset, which
            // keeps the spacing measured in `GetFormAlign`.
            int dif = pfl[2].InnerLeft - ProzentControl.Left;
            ProzentControl.Left += dif;
            LabelProzent.Left += dif;
            ApplyButton.Left += dif;
            InputControl.Left = pfl[3].InnerLeft;
            CurrencyControl.Left = InputControl.Left + InputControl.Width + 4;
            Zinssatz.Left = pfl[4].InnerLeft;
            // One pixel past the right edge of the last layout column.
            this.Width = pfl.LastColumn.AbsoluteRight + 1;
        }

        #endregion

        #region IJAControl Members

        public string JAMember { get; set; }

        #endregion

        #region IPlanControl Members

        Control IPlanControl.VorgabeControl { get { return VorgabeControl; } }

        public TransferItem CreateTransfer(object container)
        {
            if (JAMember != null)
            {
                // The container is kept in `j` and must be an `Input.PropertyTransfer`, otherwise
                // the cast throws. Without `JAMember` no transfer is created.
                j = (Input.PropertyTransfer)container;
                if(numberstyle != Evdavik.Formatting.numberstyle.Percent) return new TransferDouble(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
                else return new Evdavik.TransferItems.TransferPercent(InputControl, container, JAMember, null, allownegative, MinValue, MaxValue);
            }
            return null;
        }

        public double? MaxValue { get; set; }
        public double? MinValue { get; set; }
        public numberstyle numberstyle { get; set; }

        public Control ToControl()
        {
            return this;
        }

        public event IPlanControl.ForceDataToFormEventHandler ForceDataToForm;
        public event IPlanControl.ForceModifyMemberEventHandler ForceModifyMember;

        #endregion

        void InputControl_TextChanged(object sender, EventArgs e)
        {
            UpdatePercent();
            double p;
            // The amount is stored only when it parses and a `Jahresabschluss` has been attached
            // via `ComputeZinssatz`.
            if(InputControl.GetDoubleValue(out p) && m_j != null)
            {
                m_j["zinsaufwendungen"] = p;
            }
            ComputeZinssatz();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.ApplyButton = new Button();
            this.LabelProzent = new Label();
            this.VorgabeControl = new Label();
            this.ProzentControl = new PercentBox();
            this.ErrorProvider1 = new ErrorProvider(this.components);
            this.CurrencyControl = new Label();
            this.InputControl = new DoubleBox();
            this.LabelControl = new Label();
            this.Zinssatz = new Label();
            this.SuspendLayout();
            // 
            // ApplyButton
            // 
            this.ApplyButton.BackColor = System.Drawing.Color.Lavender;
            this.ApplyButton.FlatStyle = FlatStyle.Popup;
            this.ApplyButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ApplyButton.Location = new System.Drawing.Point(438, 1);
            this.ApplyButton.Name = "ApplyButton";
            this.ApplyButton.Size = new System.Drawing.Size(20, 18);
            this.ApplyButton.TabIndex = 242;
            this.ApplyButton.TabStop = false;
            this.ApplyButton.Text = ">";
            // 
            // LabelProzent
            // 
            this.LabelProzent.Location = new System.Drawing.Point(422, 0);
            this.LabelProzent.Name = "LabelProzent";
            this.LabelProzent.Size = new System.Drawing.Size(12, 20);
            this.LabelProzent.TabIndex = 246;
            this.LabelProzent.Text = "%";
            this.LabelProzent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // VorgabeControl
            // 
            this.VorgabeControl.BackColor = System.Drawing.Color.LightSteelBlue;
            this.VorgabeControl.BorderStyle = BorderStyle.Fixed3D;
            this.VorgabeControl.Location = new System.Drawing.Point(274, 0);
            this.VorgabeControl.Name = "VorgabeControl";
            this.VorgabeControl.Size = new System.Drawing.Size(100, 20);
            this.VorgabeControl.TabIndex = 245;
            this.VorgabeControl.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ProzentControl
            // 
            this.ProzentControl.ErrorProvider = this.ErrorProvider1;
            this.ProzentControl.Location = new System.Drawing.Point(378, 0);
            this.ProzentControl.MaxValue = double.MaxValue;
            this.ProzentControl.Name = "ProzentControl";
            this.ProzentControl.Size = new System.Drawing.Size(44, 20);
            this.ProzentControl.TabIndex = 241;
            this.ProzentControl.TabStop = false;
            this.ProzentControl.Text = "";
            this.ProzentControl.TextAlign = HorizontalAlignment.Right;
            // 
            // ErrorProvider1
            // 
            this.ErrorProvider1.DataMember = null;
            // 
            // CurrencyControl
            // 
            this.CurrencyControl.Location = new System.Drawing.Point(572, 0);
            this.CurrencyControl.Name = "CurrencyControl";
            this.CurrencyControl.Size = new System.Drawing.Size(28, 20);
            this.CurrencyControl.TabIndex = 244;
            this.CurrencyControl.Text = "€";
            this.CurrencyControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // InputControl
            // 
            this.InputControl.ErrorProvider = this.ErrorProvider1;
            this.InputControl.Location = new System.Drawing.Point(468, 0);
            this.InputControl.Name = "InputControl";
            this.InputControl.TabIndex = 243;
            this.InputControl.Text = "";
            this.InputControl.TextAlign = HorizontalAlignment.Right;
            // 
            // LabelControl
            // 
            this.LabelControl.Name = "LabelControl";
            this.LabelControl.Size = new System.Drawing.Size(278, 20);
            this.LabelControl.TabIndex = 247;
            this.LabelControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Zinssatz
            // 
            this.Zinssatz.Location = new System.Drawing.Point(606, 0);
            this.Zinssatz.Name = "Zinssatz";
            this.Zinssatz.Size = new System.Drawing.Size(100, 20);
            this.Zinssatz.TabIndex = 248;
            this.Zinssatz.Text = "Label1";
            this.Zinssatz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // PlanZinsControl
            // 
            this.Controls.AddRange(new Control[] {
                this.Zinssatz,
                this.ApplyButton,
                this.LabelProzent,
                this.VorgabeControl,
                this.ProzentControl,
                this.CurrencyControl,
                this.InputControl,
                this.LabelControl});
            this.Name = "PlanZinsControl";
            this.Size = new System.Drawing.Size(690, 20);
            this.ResumeLayout(false);
        }
    }
}
