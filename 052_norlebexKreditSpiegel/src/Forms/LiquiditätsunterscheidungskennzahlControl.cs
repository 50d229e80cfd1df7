/*
 * A WinForms control for editing a liquidity parameter. It lets the user pick a ratio, pick a
 * reference period (previous or current), and set lower and upper bounds, and it shows the ratio's
 * current value. SetDP binds the parameter and annual statement and fills the ratio list. The
 * selection handlers write into that parameter and then call SetParam. SetParam reads the ratio's
 * template number style to choose percent or N2 formatting, sets the bound ranges, reloads the
 * stored bounds and recomputes the current value. At runtime the control also follows the global
 * rating-weights instance to show or hide the current-value row.
 */
using System;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel.Forms
{
    public class LiquiditätsunterscheidungskennzahlControl : UserControl, Evdavik.ICultureChanged
    {
        /// <summary>
        /// Backing field for Percent; written only through the setter, so the two bound boxes'
        /// formats stay in step with it.
        /// </summary>
        bool __percent;
        /// <summary>
        /// One error provider shared by both bound boxes; the constructor sets this control as its
        /// container and hands it to each box.
        /// </summary>
        private ErrorProvider m_error = new ErrorProvider();

        public LiquiditätsunterscheidungskennzahlControl()
        {
            InitializeComponent();
            var translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);

            // Starts in plain number format (N2) until SetParam reads the real ratio's style.
            this.Percent = false;
            // Item order is meaningful: index 0 is the previous period and index 1 the current
            // one, which is how SetDP and the period handler map BezugAktuellesJahr.
            BoxBezugsPeriode.Items.Add(translator["Kreditparam.Rating.Vorperiode"]);
            BoxBezugsPeriode.Items.Add(translator["Kreditparam.Rating.AktPeriode"]);

            m_error.ContainerControl = this;
            this.RatingUntergrenze.ErrorProvider = m_error;
            this.RatingObergrenze.ErrorProvider = m_error;

            Evdavik.Basics.ResourceCulture.Handle(this);
        }

        /// <summary>
        /// Switching only changes the display format of both bound boxes; ranges and values are set
        /// separately in SetParam.
        /// </summary>
        bool Percent
        {
            get { return __percent; }
            set
            {
                __percent = value;
                if (value)
                {
                    RatingObergrenze.NumberFormat = teldarel.common.currency.percentoneoptionaldigit;
                    RatingUntergrenze.NumberFormat = teldarel.common.currency.percentoneoptionaldigit;
                }
                else
                {
                    RatingObergrenze.NumberFormat = teldarel.common.currency.N2;
                    RatingUntergrenze.NumberFormat = teldarel.common.currency.N2;
                }
            }
        }
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Subscription and visibility are done only at runtime, and Dispose unsubscribes under
            // the same condition so the two stay paired.
            if (!DesignMode)
            {
                UpdateRatingSectionVisibility();
                teldarel.data.GewichteFinanzrating.CurrentInstance.PropertyChanged += OnPropertyChanged;
            }
        }

        public void OnCultureChanged()
        {
            var translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            LRatingAktuell.Text = translator["Kreditrahmen.AktuellerWert"];
            LabelObergrenze.Text = translator["Kreditrahmen.KennzahlObergrenze"];
            LabelUntergrenze.Text = translator["Kreditrahmen.KennzahlUntergrenze"];
            LabelKennzahl.Text = translator["Kreditrahmen.Kennzahl"];
        }

        private void BoxKennzahl_SelectedIndexChanged(object sender, EventArgs e)
        {
            DispoKennzahlen dispos = KSSetup.Dispokennzahlen();
            if (dispos != null)
            {
                // The box index maps straight into dispos.Kennzahlen because SetDP filled the box
                // in the same order. When no list exists, the box holds a single name and the
                // parameter is left as it is.
                m_dp.Param = dispos.Kennzahlen[BoxKennzahl.SelectedIndex];
                SetParam(m_dp.Param);
            }
        }

        protected void OnPropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            if (args.PropertyName == nameof(teldarel.data.GewichteFinanzrating.DisableRatingSection))
            {
                UpdateRatingSectionVisibility();
            }
        }

        protected void UpdateRatingSectionVisibility()
        {
            // The caption and the value are shown or hidden together.
            LRatingAktuell.Visible = RatingAktuell.Visible = !teldarel.data.GewichteFinanzrating.CurrentInstance.DisableRatingSection;
        }

        /// <summary>
        /// The passed newvalue is not used; the parsed value is re-read from the box and stored as
        /// the parameter's upper bound.
        /// </summary>
        private void RatingObergrenze_ValueValidated(double newvalue)
        {
            double returnStr;
            this.RatingObergrenze.GetDoubleValue(out returnStr);
            m_dp.RatingObergrenze = returnStr;
        }

        private void RatingUntergrenze_ValueValidated(double newvalue)
        {
            double returnStr;
            this.RatingUntergrenze.GetDoubleValue(out returnStr);
            m_dp.RatingUntergrenze = returnStr;
        }

        private void BoxBezugsPeriode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 1 means the current year. The ratio is then refreshed, and SetParam recomputes
            // the current value for the chosen period.
            m_dp.BezugAktuellesJahr = BoxBezugsPeriode.SelectedIndex == 1;
            DispoKennzahlen dispos = KSSetup.Dispokennzahlen();
            if (dispos != null)
            {
                m_dp.Param = dispos.Kennzahlen[BoxKennzahl.SelectedIndex];
            }
            SetParam(m_dp.Param);
        }

        /// <summary>
        /// Binds the control to a parameter. The handler is removed from any previously bound
        /// parameter first. A null dp throws before anything changes, but a null j throws after dp
        /// is already bound.
        /// </summary>
        public void SetDP(LiquiditaetsParameter dp, teldarel.data.Jahresabschluss j)

        {
            if (m_dp != null)
            {
                m_dp.PropertyChanged -= M_dp_PropertyChanged;
            }
            m_dp = dp ?? throw new ArgumentNullException(nameof(dp));
            m_dp.PropertyChanged += M_dp_PropertyChanged;
            m_j = j ?? throw new ArgumentNullException(nameof(j));

            BoxKennzahl.Items.Clear();

            DispoKennzahlen dispos = KSSetup.Dispokennzahlen();
            if (dispos == null)
            {
                // Without a ratio list, the box shows only the bound parameter's own ratio.
                BoxKennzahl.Items.Add(dp.Param.DisplayName);
                BoxKennzahl.SelectedIndex = 0;

            }
            else
            {
                bool found = false;
                var templates = Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).isttemplate;
                foreach (var kz in dispos.Kennzahlen)
                {
                    templates.GetSafeTemplate(kz.member);
                    BoxKennzahl.Items.Add(kz.DisplayName);
                    // Setting SelectedItem raises BoxKennzahl_SelectedIndexChanged, which runs
                    // SetParam. If no list entry equals the stored ratio, the method throws.
                    if (m_dp.Param == kz)
                    {
                        BoxKennzahl.SelectedItem = kz.DisplayName;
                        found = true;
                    }
                }
                if (!found)
                {
                    throw new InvalidOperationException("invalid kennzahl in File, should be handled in serialization");
                }
            }

            // This also raises the period handler. SetParam may therefore run several times here,
            // but it rebuilds its state entirely from m_dp and m_j each time.
            BoxBezugsPeriode.SelectedIndex = (dp.BezugAktuellesJahr) ? 1 : 0;
            SetParam(m_dp.Param);
        }

        private void M_dp_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Param")
            {
                return;
            }
        }

        void SetParam(DispoKennzahl dk)
        {

            // The ratio's template member decides the number style. Only the percent style
            // switches the boxes to percent format.
            var cultAttr = Evdavik.Aggr.CultureAttributes.NumberStyleFormat(Evdavik.Services._GlobalTemplates.GlobalTemplates(Evdavik.Central.Instance).isttemplate.SourceTemplate.GetTemplate(dk.member));
            Percent = cultAttr == Evdavik.Formatting.numberstyle.percent;
            if (Percent)
            {
                // Percent ratios are stored as fractions; the percent format shows them scaled by
                // 100 and parses them back, so the range stays in fractions. Min and Max are used
                // because BestCase may lie above or below WorstCase: BestCase 0.2 and WorstCase
                // 0.05 give a range of 0.05 to 0.2 (5 % to 20 %).
                RatingObergrenze.MinValue = Math.Min(dk.BestCase, dk.WorstCase);
                RatingObergrenze.MaxValue = Math.Max(dk.BestCase, dk.WorstCase);
                RatingUntergrenze.MinValue = Math.Min(dk.BestCase, dk.WorstCase);
                RatingUntergrenze.MaxValue = Math.Max(dk.BestCase, dk.WorstCase);

                // Values are set after the new range, so they are checked against the current
                // ratio's limits.
                RatingObergrenze.SetDoubleValue(m_dp.RatingObergrenze);
                RatingUntergrenze.SetDoubleValue(m_dp.RatingUntergrenze);

                ObergrenzeEmpfehlung.Text = "%";
                UntergrenzeEmpfehlung.Text = "%";
            }
            else
            {
                RatingObergrenze.MinValue = Math.Min(dk.BestCase, dk.WorstCase);
                RatingObergrenze.MaxValue = Math.Max(dk.BestCase, dk.WorstCase);
                RatingUntergrenze.MinValue = Math.Min(dk.BestCase, dk.WorstCase);
                RatingUntergrenze.MaxValue = Math.Max(dk.BestCase, dk.WorstCase);

                RatingObergrenze.SetDoubleValue(m_dp.RatingObergrenze);
                RatingUntergrenze.SetDoubleValue(m_dp.RatingUntergrenze);

                ObergrenzeEmpfehlung.Text = string.Empty;
                UntergrenzeEmpfehlung.Text = string.Empty;
            }
            // Validates the child boxes so that a stored bound outside the new range is flagged
            // through the shared error provider.
            ValidateChildren();

            RatingDescription.Text = dk.ScaleDescription;

            // Because ?: binds looser than ??, the false branch uses the previous year, or the
            // current statement if there is no previous year. For example, BezugAktuellesJahr
            // false with Vorjahr null gives m_j.
            var jab = m_dp.BezugAktuellesJahr ? m_j : m_j.Vorjahr ?? m_j;

            // The current value is formatted with the ratio's own format string, not the boxes'
            // number format.
            RatingAktuell.Text = m_dp.RatingValue(jab).ToString(dk.FormatString);
        }

        protected override void Dispose(bool disposing)
        {
            // Mirrors the condition under which OnLoad subscribed to the shared instance.
            if (disposing && !DesignMode)
            {
                teldarel.data.GewichteFinanzrating.CurrentInstance.PropertyChanged -= OnPropertyChanged;
            }
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            TableLayoutPanel1 = new TableLayoutPanel();
            ObergrenzeEmpfehlung = new Label();
            LRatingAktuell = new Label();
            LabelObergrenze = new Label();
            LabelUntergrenze = new Label();
            RatingAktuell = new Label();
            RatingDescription = new Label();
            RatingObergrenze = new Evdavik.BaseCtrl.DoubleBox();
            RatingUntergrenze = new Evdavik.BaseCtrl.DoubleBox();
            BoxKennzahl = new ComboBox();
            LabelKennzahl = new Label();
            LabelBezugsperiode = new Label();
            BoxBezugsPeriode = new ComboBox();
            UntergrenzeEmpfehlung = new Label();
            TableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            //
            // TableLayoutPanel1
            //
            TableLayoutPanel1.AutoSize = true;
            TableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            TableLayoutPanel1.ColumnCount = 3;
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100.0f));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            TableLayoutPanel1.Controls.Add(ObergrenzeEmpfehlung, 2, 3);
            TableLayoutPanel1.Controls.Add(LRatingAktuell, 0, 2);
            TableLayoutPanel1.Controls.Add(LabelObergrenze, 0, 3);
            TableLayoutPanel1.Controls.Add(LabelUntergrenze, 0, 4);
            TableLayoutPanel1.Controls.Add(RatingAktuell, 1, 2);
            TableLayoutPanel1.Controls.Add(RatingDescription, 2, 2);
            TableLayoutPanel1.Controls.Add(RatingObergrenze, 1, 3);
            TableLayoutPanel1.Controls.Add(RatingUntergrenze, 1, 4);
            TableLayoutPanel1.Controls.Add(BoxKennzahl, 1, 0);
            TableLayoutPanel1.Controls.Add(LabelKennzahl, 0, 0);
            TableLayoutPanel1.Controls.Add(LabelBezugsperiode, 0, 1);
            TableLayoutPanel1.Controls.Add(BoxBezugsPeriode, 1, 1);
            TableLayoutPanel1.Controls.Add(UntergrenzeEmpfehlung, 2, 4);
            TableLayoutPanel1.Dock = DockStyle.Fill;
            TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            TableLayoutPanel1.Name = "TableLayoutPanel1";
            TableLayoutPanel1.RowCount = 5;
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
            TableLayoutPanel1.Size = new System.Drawing.Size(489, 119);
            TableLayoutPanel1.TabIndex = 5;
            //
            // ObergrenzeEmpfehlung
            //
            ObergrenzeEmpfehlung.Anchor = AnchorStyles.Left;
            ObergrenzeEmpfehlung.AutoSize = true;
            ObergrenzeEmpfehlung.Location = new System.Drawing.Point(354, 72);
            ObergrenzeEmpfehlung.Margin = new Padding(3, 1, 3, 1);
            ObergrenzeEmpfehlung.Name = "ObergrenzeEmpfehlung";
            ObergrenzeEmpfehlung.Size = new System.Drawing.Size(118, 13);
            ObergrenzeEmpfehlung.TabIndex = 58;
            ObergrenzeEmpfehlung.Text = "ObergrenzeEmpfehlung";
            ObergrenzeEmpfehlung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // LRatingAktuell
            //
            LRatingAktuell.Anchor = AnchorStyles.Left;
            LRatingAktuell.AutoSize = true;
            LRatingAktuell.Location = new System.Drawing.Point(3, 52);
            LRatingAktuell.Margin = new Padding(3, 1, 3, 1);
            LRatingAktuell.Name = "LRatingAktuell";
            LRatingAktuell.Size = new System.Drawing.Size(73, 13);
            LRatingAktuell.TabIndex = 46;
            LRatingAktuell.Text = "aktueller Wert";
            //
            // LabelObergrenze
            //
            LabelObergrenze.Anchor = AnchorStyles.Left;
            LabelObergrenze.AutoSize = true;
            LabelObergrenze.Location = new System.Drawing.Point(3, 72);
            LabelObergrenze.Margin = new Padding(3, 1, 3, 1);
            LabelObergrenze.Name = "LabelObergrenze";
            LabelObergrenze.RightToLeft = RightToLeft.No;
            LabelObergrenze.Size = new System.Drawing.Size(109, 13);
            LabelObergrenze.TabIndex = 37;
            LabelObergrenze.Text = "Kennzahl-Obergrenze";
            //
            // LabelUntergrenze
            //
            LabelUntergrenze.Anchor = AnchorStyles.Left;
            LabelUntergrenze.AutoSize = true;
            LabelUntergrenze.Location = new System.Drawing.Point(3, 98);
            LabelUntergrenze.Margin = new Padding(3, 1, 3, 1);
            LabelUntergrenze.Name = "LabelUntergrenze";
            LabelUntergrenze.Size = new System.Drawing.Size(112, 13);
            LabelUntergrenze.TabIndex = 40;
            LabelUntergrenze.Text = "Kennzahl-Untergrenze";
            //
            // RatingAktuell
            //
            RatingAktuell.Anchor = AnchorStyles.Left;
            RatingAktuell.Location = new System.Drawing.Point(262, 50);
            RatingAktuell.Name = "RatingAktuell";
            RatingAktuell.Size = new System.Drawing.Size(78, 18);
            RatingAktuell.TabIndex = 47;
            RatingAktuell.TextAlign = System.Drawing.ContentAlignment.TopRight;
            //
            // RatingDescription
            //
            RatingDescription.Anchor = AnchorStyles.Left;
            RatingDescription.AutoSize = true;
            RatingDescription.Location = new System.Drawing.Point(354, 52);
            RatingDescription.Margin = new Padding(3, 1, 3, 1);
            RatingDescription.Name = "RatingDescription";
            RatingDescription.Size = new System.Drawing.Size(91, 13);
            RatingDescription.TabIndex = 45;
            RatingDescription.Text = "RatingDescription";
            RatingDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // RatingObergrenze
            //
            RatingObergrenze.AllowNull = false;
            RatingObergrenze.AutoErrorProvider = false;
            RatingObergrenze.ErrorProvider = null;
            RatingObergrenze.Location = new System.Drawing.Point(262, 69);
            RatingObergrenze.Margin = new Padding(3, 1, 3, 1);
            RatingObergrenze.MaxExclusive = false;
            RatingObergrenze.MinExclusive = false;
            RatingObergrenze.Name = "RatingObergrenze";
            RatingObergrenze.Size = new System.Drawing.Size(86, 20);
            RatingObergrenze.TabIndex = 38;
            RatingObergrenze.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            RatingObergrenze.ValueValidated += RatingObergrenze_ValueValidated;
            //
            // RatingUntergrenze
            //
            RatingUntergrenze.AllowNull = false;
            RatingUntergrenze.AutoErrorProvider = false;
            RatingUntergrenze.ErrorProvider = null;
            RatingUntergrenze.Location = new System.Drawing.Point(262, 91);
            RatingUntergrenze.Margin = new Padding(3, 1, 3, 1);
            RatingUntergrenze.MaxExclusive = false;
            RatingUntergrenze.MinExclusive = false;
            RatingUntergrenze.Name = "RatingUntergrenze";
            RatingUntergrenze.Size = new System.Drawing.Size(86, 20);
            RatingUntergrenze.TabIndex = 41;
            RatingUntergrenze.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            RatingUntergrenze.ValueValidated += RatingUntergrenze_ValueValidated;
            //
            // BoxKennzahl
            //
            BoxKennzahl.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            TableLayoutPanel1.SetColumnSpan(BoxKennzahl, 2);
            BoxKennzahl.DropDownStyle = ComboBoxStyle.DropDownList;
            BoxKennzahl.FormattingEnabled = true;
            BoxKennzahl.Location = new System.Drawing.Point(262, 1);
            BoxKennzahl.Margin = new Padding(3, 1, 3, 1);
            BoxKennzahl.Name = "BoxKennzahl";
            BoxKennzahl.Size = new System.Drawing.Size(224, 21);
            BoxKennzahl.TabIndex = 59;
            BoxKennzahl.SelectedIndexChanged += BoxKennzahl_SelectedIndexChanged;
            //
            // LabelKennzahl
            //
            LabelKennzahl.Anchor = AnchorStyles.Left;
            LabelKennzahl.AutoSize = true;
            LabelKennzahl.Location = new System.Drawing.Point(3, 5);
            LabelKennzahl.Margin = new Padding(3, 1, 3, 1);
            LabelKennzahl.Name = "LabelKennzahl";
            LabelKennzahl.Size = new System.Drawing.Size(51, 13);
            LabelKennzahl.TabIndex = 60;
            LabelKennzahl.Text = "Kennzahl";
            LabelKennzahl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // LabelBezugsperiode
            //
            LabelBezugsperiode.Anchor = AnchorStyles.Left;
            LabelBezugsperiode.AutoSize = true;
            LabelBezugsperiode.Location = new System.Drawing.Point(3, 30);
            LabelBezugsperiode.Margin = new Padding(3, 1, 3, 1);
            LabelBezugsperiode.Name = "LabelBezugsperiode";
            LabelBezugsperiode.Size = new System.Drawing.Size(77, 13);
            LabelBezugsperiode.TabIndex = 61;
            LabelBezugsperiode.Text = "Bezugsperiode";
            LabelBezugsperiode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // BoxBezugsPeriode
            //
            BoxBezugsPeriode.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            TableLayoutPanel1.SetColumnSpan(BoxBezugsPeriode, 2);
            BoxBezugsPeriode.DropDownStyle = ComboBoxStyle.DropDownList;
            BoxBezugsPeriode.FormattingEnabled = true;
            BoxBezugsPeriode.Location = new System.Drawing.Point(262, 26);
            BoxBezugsPeriode.Name = "BoxBezugsPeriode";
            BoxBezugsPeriode.Size = new System.Drawing.Size(224, 21);
            BoxBezugsPeriode.TabIndex = 62;
            BoxBezugsPeriode.SelectedIndexChanged += BoxBezugsPeriode_SelectedIndexChanged;
            //
            // UntergrenzeEmpfehlung
            //
            UntergrenzeEmpfehlung.Anchor = AnchorStyles.Left;
            UntergrenzeEmpfehlung.AutoSize = true;
            UntergrenzeEmpfehlung.Location = new System.Drawing.Point(354, 98);
            UntergrenzeEmpfehlung.Margin = new Padding(3, 1, 3, 1);
            UntergrenzeEmpfehlung.Name = "UntergrenzeEmpfehlung";
            UntergrenzeEmpfehlung.Size = new System.Drawing.Size(35, 13);
            UntergrenzeEmpfehlung.TabIndex = 63;
            UntergrenzeEmpfehlung.Text = "label1";
            UntergrenzeEmpfehlung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // LiquiditätsunterscheidungskennzahlControl
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(TableLayoutPanel1);
            Name = "LiquiditätsunterscheidungskennzahlControl";
            Size = new System.Drawing.Size(489, 119);
            TableLayoutPanel1.ResumeLayout(false);
            TableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }

        private System.ComponentModel.IContainer components;
        private TableLayoutPanel TableLayoutPanel1;
        private Label ObergrenzeEmpfehlung;
        private Label LRatingAktuell;
        private Label LabelObergrenze;
        private Label LabelUntergrenze;
        private Label RatingAktuell;
        private Label RatingDescription;
        internal Evdavik.BaseCtrl.DoubleBox RatingObergrenze;
        internal Evdavik.BaseCtrl.DoubleBox RatingUntergrenze;
        private ComboBox BoxKennzahl;
        internal Label LabelKennzahl;
        internal Label LabelBezugsperiode;
        private ComboBox BoxBezugsPeriode;
        private Label UntergrenzeEmpfehlung;
        /// <summary>
        /// Null until SetDP runs; the selection and validation handlers dereference it.
        /// </summary>
        protected LiquiditaetsParameter m_dp;
        /// <summary>
        /// Annual statement set by SetDP; SetParam uses it and its Vorjahr to compute the current
        /// value.
        /// </summary>
        private teldarel.data.Jahresabschluss m_j;
    }
}
