/*
 * A WinForms control edits a LiquiditaetsParameter object. SetDP loads the object's values into
 * two formula editors, a key-figure control, two amount boxes and a style combo box. The
 * validation handlers write each edited value straight back into that same object, so SetDP must
 * run before any edit is validated. An optional Kreditrahmen fills a side calculator, which is
 * hidden when none is given. SetCurrency and OnCultureChanged only relabel units, number formats
 * and texts.
 */
using norlebex.KreditSpiegel.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


using Evdavik;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Formatting;

using teldarel.common;
using teldarel.data;
using teldarel.KRahmen;


namespace norlebex.KreditSpiegel
{
    public class FormLiquiditaetsParameter : BaseControl,ICultureChanged
    {
        /// <summary>
        /// The object passed to SetDP and shared with its caller; edits change it in place, and
        /// there is no separate save step.
        /// </summary>
        private LiquiditaetsParameter m_dp;
        protected bool m_percent;

        public FormLiquiditaetsParameter()
        {
            this.InitializeComponent();
            ResourceCulture.Handle(this);

            formKreditrahmenRechner1.UseButtonsVisible = false;
            ILocalizeString trans = Central.Instance.Translator();

            // The item order must match the numeric values of MaxKreditrahmenStyle, because SetDP
            // and boxMaxKreditrahmenStyle_Validated cast directly between the enum and
            // SelectedIndex.
            boxMaxKreditrahmenStyle.Items.Add(trans["Kreditparam.KreditrahmenStyle.MaxAll"]);
            boxMaxKreditrahmenStyle.Items.Add(trans["Kreditparam.KreditrahmenStyle.MaxExceptLong"]);
            boxMaxKreditrahmenStyle.Items.Add(trans["Kreditparam.KreditrahmenStyle.MaxDispo"]);

            
            // This is the default number format, used until SetCurrency supplies the active
            // currency.
            UnterKreditrahmen.NumberFormat = teldarel.common.currency.N;
            this.MaxLimi.NumberFormat = teldarel.common.currency.N;
        }

        public void OnCultureChanged()
        {
           
            ILocalizeString trans = Central.Instance.Translator();

            GroupBoxMain.Text = trans["Kreditrahmen.KontokorrentEinstellungen"];
            Label4.Text = trans["Kreditrahmen.SchwelleHoheLiquideMittelZurKontokorrenttilgungBenutzenNull"];
            // The formula headers carry the rating-dependent text set by SetDP; this label
            // holds the text for a key figure worse than the lower limit.
            this.Label12.Text = trans["Kreditrahmen.KennzahlSchlechterAlsKennzahlUntergrenze"];
        }


        public void SetCurrency(INumberConvertible<double> currency)
        {

            // Both unit labels, the calculator and both amount boxes follow the given currency, so
            // call this again whenever the currency changes.
            cur6.Text = currency.unit();
            cur7.Text = currency.unit();




            formKreditrahmenRechner1.formatstring = currency;

            MaxLimi.NumberFormat = currency;
            UnterKreditrahmen.NumberFormat= currency;
  
        }

        public void SetDP(LiquiditaetsParameter dp, Jahresabschluss j, Kreditrahmen kr)
        {
            m_dp = dp;

            m_dp.FormelObergrenze.Ensure3();
            m_dp.FormelMitte.Ensure3();


            MaxLimi.SetDoubleValue(m_dp.MaxLimi);

            formulaOben.SetDP(m_dp.FormelObergrenze);
            formulaMitte.SetDP(m_dp.FormelMitte);

            liquiditätsunterscheidungskennzahlControl1.SetDP(dp, j);


            UnterKreditrahmen.SetDoubleValue(m_dp.UntererKreditrahmen);

            // The comparison word follows the direction of the rating scale: if a large rating
            // means AAA, a better key figure is "größer", otherwise "kleiner". string.Format
            // inserts it into both translated headers.
            string besser = m_dp.Param.GrossesRatingIsAAA ? "größer" : "kleiner";
            this.formulaMitte.header = string.Format(Central.Instance.Translator()["Kreditrahmen.FromatKennzahlBesserAlsKennzahlUntergrenze"], besser);
            this.formulaOben.header = string.Format(Central.Instance.Translator()["Kreditrahmen.FormatKennzahlBesserAlsKennzahlObergrenze"], besser);




            // The stored style becomes the list index directly. For example, the third enum value
            // selects the third item, MaxDispo.
            this.boxMaxKreditrahmenStyle.SelectedIndex = (int)m_dp.MaxKreditrahmenStyle;
            // With no Kreditrahmen, the calculator is hidden and the method returns before setting
            // planung, so the calculator keeps any planung from an earlier call.
            if (kr == null)
            {
                formKreditrahmenRechner1.Visible = false;
                return;
            }
            formKreditrahmenRechner1.Visible = true;
            // The Kreditrahmen is loaded into the calculator first, and only then is the
            // Jahresabschluss attached as its planung.
            formKreditrahmenRechner1.CreateTransferer(kr).DataToForm();
            formKreditrahmenRechner1.planung = j;
           
        }

        /// <summary>
        /// DoubleBox raises this only after a value passes its own validation, and the value is
        /// written into m_dp at once.
        /// </summary>
        private void UnterKreditrahmen_ValueValidated(double newvalue)
        {
            m_dp.UntererKreditrahmen = newvalue;
        }

        private void MaxLimi_ValueValidated(double newvalue)
        {
            m_dp.MaxLimi = newvalue;
        }



        /// <summary>
        /// Hidden from the designer and never serialized, so the caption comes only from runtime
        /// code and OnCultureChanged.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string BoxHeader
        {
            get { return this.GroupBoxMain.Text; }
            set { this.GroupBoxMain.Text = value; }
        }

        private void boxMaxKreditrahmenStyle_Validated(object sender, EventArgs e)
        {
            // SelectedIndex is -1 when nothing is selected, and in that case the previously stored
            // style is kept.
            if (boxMaxKreditrahmenStyle.SelectedIndex >= 0)
            {
                m_dp.MaxKreditrahmenStyle =(MaxKreditrahmenStyle) boxMaxKreditrahmenStyle.SelectedIndex;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The parameter group is laid out at the left and the calculator at x 443 to its right,
        /// inside a scrolling control.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.GroupBoxMain = new System.Windows.Forms.GroupBox();
            this.liquiditätsunterscheidungskennzahlControl1 = new norlebex.KreditSpiegel.Forms.LiquiditätsunterscheidungskennzahlControl();
            this.formulaMitte = new FormulaControl();
            this.formulaOben = new FormulaControl();
            this.Label1 = new System.Windows.Forms.Label();
            this.Panel4 = new System.Windows.Forms.Panel();
            this.Label12 = new System.Windows.Forms.Label();
            this.Panel3 = new System.Windows.Forms.Panel();
            this.Panel2 = new System.Windows.Forms.Panel();
            this.Panel1 = new System.Windows.Forms.Panel();
            this.cur7 = new System.Windows.Forms.Label();
            this.UnterKreditrahmen = new Evdavik.BaseCtrl.DoubleBox();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.cur6 = new System.Windows.Forms.Label();
            this.MaxLimi = new Evdavik.BaseCtrl.DoubleBox();
            this.Label4 = new System.Windows.Forms.Label();
            this.formKreditrahmenRechner1 = new teldarel.KRahmen.FormKreditrahmenRechner();
            this.boxMaxKreditrahmenStyle = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.GroupBoxMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // GroupBoxMain
            // 
            this.GroupBoxMain.BackColor = System.Drawing.Color.Transparent;
            this.GroupBoxMain.Controls.Add(this.label2);
            this.GroupBoxMain.Controls.Add(this.boxMaxKreditrahmenStyle);
            this.GroupBoxMain.Controls.Add(this.liquiditätsunterscheidungskennzahlControl1);
            this.GroupBoxMain.Controls.Add(this.formulaMitte);
            this.GroupBoxMain.Controls.Add(this.formulaOben);
            this.GroupBoxMain.Controls.Add(this.Label1);
            this.GroupBoxMain.Controls.Add(this.Panel4);
            this.GroupBoxMain.Controls.Add(this.Label12);
            this.GroupBoxMain.Controls.Add(this.Panel3);
            this.GroupBoxMain.Controls.Add(this.Panel2);
            this.GroupBoxMain.Controls.Add(this.Panel1);
            this.GroupBoxMain.Controls.Add(this.cur7);
            this.GroupBoxMain.Controls.Add(this.UnterKreditrahmen);
            this.GroupBoxMain.Controls.Add(this.cur6);
            this.GroupBoxMain.Controls.Add(this.MaxLimi);
            this.GroupBoxMain.Controls.Add(this.Label4);
            this.GroupBoxMain.Location = new System.Drawing.Point(4, 0);
            this.GroupBoxMain.Name = "GroupBoxMain";
            this.GroupBoxMain.Size = new System.Drawing.Size(436, 582);
            this.GroupBoxMain.TabIndex = 4;
            this.GroupBoxMain.TabStop = false;
            this.GroupBoxMain.Text = "Liquiditäts-Einstellungen";
            // 
            // liquiditätsunterscheidungskennzahlControl1
            // 
            this.liquiditätsunterscheidungskennzahlControl1.Location = new System.Drawing.Point(5, 19);
            this.liquiditätsunterscheidungskennzahlControl1.Margin = new System.Windows.Forms.Padding(6);
            this.liquiditätsunterscheidungskennzahlControl1.Name = "liquiditätsunterscheidungskennzahlControl1";
            this.liquiditätsunterscheidungskennzahlControl1.Size = new System.Drawing.Size(425, 124);
            this.liquiditätsunterscheidungskennzahlControl1.TabIndex = 66;
            // 
            // formulaMitte
            // 
            this.formulaMitte.header = "Wenn Kennzahl zwischen Ober- und Untergrenze";
            this.formulaMitte.Location = new System.Drawing.Point(3, 324);
            this.formulaMitte.Margin = new System.Windows.Forms.Padding(6);
            this.formulaMitte.Name = "formulaMitte";
            this.formulaMitte.Size = new System.Drawing.Size(427, 144);
            this.formulaMitte.TabIndex = 65;
            // 
            // formulaOben
            // 
            this.formulaOben.header = "Wenn Kennzahl besser (kleiner) als Kennzahl-Obergrenze";
            this.formulaOben.Location = new System.Drawing.Point(5, 168);
            this.formulaOben.Margin = new System.Windows.Forms.Padding(6);
            this.formulaOben.Name = "formulaOben";
            this.formulaOben.Size = new System.Drawing.Size(427, 148);
            this.formulaOben.TabIndex = 64;
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(20, 498);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(166, 20);
            this.Label1.TabIndex = 58;
            this.Label1.Text = "maximaler Kreditrahmen =";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Panel4
            // 
            this.Panel4.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Panel4.Location = new System.Drawing.Point(2, 522);
            this.Panel4.Name = "Panel4";
            this.Panel4.Size = new System.Drawing.Size(424, 4);
            this.Panel4.TabIndex = 57;
            // 
            // Label12
            // 
            this.Label12.AutoSize = true;
            this.Label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label12.Location = new System.Drawing.Point(8, 479);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(356, 13);
            this.Label12.TabIndex = 55;
            this.Label12.Text = "Wenn Kennzahl schlechter (größer) als Kennzahl-Untergrenze";
            // 
            // Panel3
            // 
            this.Panel3.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Panel3.Location = new System.Drawing.Point(2, 470);
            this.Panel3.Name = "Panel3";
            this.Panel3.Size = new System.Drawing.Size(424, 4);
            this.Panel3.TabIndex = 54;
            // 
            // Panel2
            // 
            this.Panel2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Panel2.Location = new System.Drawing.Point(6, 318);
            this.Panel2.Name = "Panel2";
            this.Panel2.Size = new System.Drawing.Size(424, 4);
            this.Panel2.TabIndex = 49;
            // 
            // Panel1
            // 
            this.Panel1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Panel1.Location = new System.Drawing.Point(6, 163);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new System.Drawing.Size(424, 4);
            this.Panel1.TabIndex = 48;
            // 
            // cur7
            // 
            this.cur7.AutoSize = true;
            this.cur7.Location = new System.Drawing.Point(286, 500);
            this.cur7.Name = "cur7";
            this.cur7.Size = new System.Drawing.Size(13, 13);
            this.cur7.TabIndex = 33;
            this.cur7.Text = "€";
            // 
            // UnterKreditrahmen
            // 
            this.UnterKreditrahmen.AllowNull = false;
            this.UnterKreditrahmen.AutoErrorProvider = false;
            this.UnterKreditrahmen.ErrorProvider = this.errorProvider1;
            this.UnterKreditrahmen.Location = new System.Drawing.Point(194, 498);
            this.UnterKreditrahmen.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.UnterKreditrahmen.MaxExclusive = false;
            this.UnterKreditrahmen.MinExclusive = false;
            this.UnterKreditrahmen.Name = "UnterKreditrahmen";
            this.UnterKreditrahmen.Size = new System.Drawing.Size(86, 20);
            this.UnterKreditrahmen.TabIndex = 32;
            this.UnterKreditrahmen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.UnterKreditrahmen.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.UnterKreditrahmen_ValueValidated);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // cur6
            // 
            this.cur6.AutoSize = true;
            this.cur6.Location = new System.Drawing.Point(286, 543);
            this.cur6.Name = "cur6";
            this.cur6.Size = new System.Drawing.Size(13, 13);
            this.cur6.TabIndex = 30;
            this.cur6.Text = "€";
            // 
            // MaxLimi
            // 
            this.MaxLimi.AllowNull = false;
            this.MaxLimi.AutoErrorProvider = false;
            this.MaxLimi.ErrorProvider = this.errorProvider1;
            this.MaxLimi.Location = new System.Drawing.Point(194, 539);
            this.MaxLimi.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.MaxLimi.MaxExclusive = false;
            this.MaxLimi.MinExclusive = false;
            this.MaxLimi.Name = "MaxLimi";
            this.MaxLimi.Size = new System.Drawing.Size(86, 20);
            this.MaxLimi.TabIndex = 29;
            this.MaxLimi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.MaxLimi.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.MaxLimi_ValueValidated);
            // 
            // Label4
            // 
            this.Label4.Location = new System.Drawing.Point(8, 531);
            this.Label4.Name = "Label4";
            this.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.Label4.Size = new System.Drawing.Size(178, 45);
            this.Label4.TabIndex = 28;
            this.Label4.Text = "Schwelle ab der hohe liquide Mittel zur Kontokorrenttilgung benutzt werden (0=nie)";
            // 
            // formKreditrahmenRechner1
            // 
            this.formKreditrahmenRechner1.AutoScroll = true;
            this.formKreditrahmenRechner1.Location = new System.Drawing.Point(443, -6);
            this.formKreditrahmenRechner1.Margin = new System.Windows.Forms.Padding(6);
            this.formKreditrahmenRechner1.Name = "formKreditrahmenRechner1";
            this.formKreditrahmenRechner1.Size = new System.Drawing.Size(689, 316);
            this.formKreditrahmenRechner1.TabIndex = 5;
            // 
            // boxMaxKreditrahmenStyle
            // 
            this.boxMaxKreditrahmenStyle.FormattingEnabled = true;
            this.boxMaxKreditrahmenStyle.Location = new System.Drawing.Point(158, 137);
            this.boxMaxKreditrahmenStyle.Name = "boxMaxKreditrahmenStyle";
            this.boxMaxKreditrahmenStyle.Size = new System.Drawing.Size(254, 21);
            this.boxMaxKreditrahmenStyle.TabIndex = 68;
            this.boxMaxKreditrahmenStyle.Validated += new System.EventHandler(this.boxMaxKreditrahmenStyle_Validated);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(8, 140);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(143, 13);
            this.label2.TabIndex = 69;
            this.label2.Text = "Kreditrahmen verwenden für:";
            // 
            // FormLiquiditaetsParameter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.formKreditrahmenRechner1);
            this.Controls.Add(this.GroupBoxMain);
            this.Name = "FormLiquiditaetsParameter";
            this.Size = new System.Drawing.Size(1143, 593);
            this.GroupBoxMain.ResumeLayout(false);
            this.GroupBoxMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
        }

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox GroupBoxMain;
        private System.Windows.Forms.Label Label1;
        private System.Windows.Forms.Panel Panel4;
        private System.Windows.Forms.Label Label12;
        private System.Windows.Forms.Panel Panel3;
        private System.Windows.Forms.Panel Panel2;
        private System.Windows.Forms.Panel Panel1;
        private System.Windows.Forms.Label cur7;
        internal Evdavik.BaseCtrl.DoubleBox UnterKreditrahmen;
        private System.Windows.Forms.Label cur6;
        internal Evdavik.BaseCtrl.DoubleBox MaxLimi;
        private System.Windows.Forms.Label Label4;
        private FormulaControl formulaOben;
        internal System.Windows.Forms.ErrorProvider errorProvider1;
        private FormulaControl formulaMitte;
        private norlebex.KreditSpiegel.Forms.LiquiditätsunterscheidungskennzahlControl liquiditätsunterscheidungskennzahlControl1;
        internal teldarel.KRahmen.FormKreditrahmenRechner formKreditrahmenRechner1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox boxMaxKreditrahmenStyle;
    }
}
