/*
 * Editor row for one interest collar instrument. Each input writes its value back into the held
 * instrument when it validates. The instrument setter loads the instrument into the inputs and
 * replaces dates the picker cannot show. It also hides the lower or upper limit input when the
 * instrument holds the double.MinValue or double.MaxValue sentinel for it. The getter copies the
 * current inputs back into the same object and returns it. Every handler dereferences
 * m_instrument, so the instrument property must be set before the user edits any field.
 */
namespace norlebex.KreditSpiegel {
    public class FormZinsCollar : System.Windows.Forms.UserControl, IInstrumentControl, Evdavik.ICultureChanged {
        private System.Windows.Forms.TextBox Bezeichnung;
        private System.Windows.Forms.Button ButtonDelete;
        private System.Windows.Forms.DateTimePicker DateTimeAnfang;
        private System.Windows.Forms.DateTimePicker DateTimeEffektiv;
        private System.Windows.Forms.DateTimePicker DateTimeEnde;
        private System.Windows.Forms.Label Label10;
        private System.Windows.Forms.Label Label2;
        private System.Windows.Forms.Label Label3;
        private System.Windows.Forms.Label Label4;
        private System.Windows.Forms.Label Label5;
        private System.Windows.Forms.Label Label6;
        private System.Windows.Forms.Label LabelTyp;
        private System.Windows.Forms.Label LObergrenze;
        private System.Windows.Forms.Label LUntergrenze;
        private Evdavik.BaseCtrl.DoubleBox Nominal;
        private Evdavik.BaseCtrl.PercentBox Obergrenze;
        private Evdavik.BaseCtrl.DoubleBox Preis;
        private Evdavik.BaseCtrl.PercentBox Untergrenze;
        private norlebex.Divers.WaehrungBox Waehrung;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// The instrument is edited in place: the setter stores the passed reference, and both the
        /// handlers and the getter change that object and return it.
        /// </summary>
        protected ZinsCollar m_instrument;
        internal System.Windows.Forms.ErrorProvider errorProvider1;

        public FormZinsCollar() {
            InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);
            // Color.Transparent is only accepted as BackColor once the
            // SupportsTransparentBackColor style is enabled; without the preceding SetStyle this
            // assignment throws.
            this.SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);
            this.BackColor = System.Drawing.Color.Transparent;
            Nominal.ValueValidated += Nominal_ValueValidated;
            Waehrung.Validated += Waehrung_Validated;
            Untergrenze.ValueValidated += Untergrenze_ValueValidated;
            Preis.ValueValidated += Preis_ValueValidated;
            Obergrenze.ValueValidated += Obergrenze_ValueValidated;
            Nominal.ValueValidated += Nominal_ValueValidated;
            // Validated fires after focus leaves a control whose validation passed, so the date,
            // name and currency fields reach the instrument once per edit rather than on every
            // change.
            DateTimeEffektiv.Validated += DateTimeEffektiv_Validated;
            DateTimeEnde.Validated += DateTimeEnde_Validated;
            DateTimeAnfang.Validated += DateTimeAnfang_Validated;
            ButtonDelete.Click += ButtonDelete_Click;
            Bezeichnung.Validated += Bezeichnung_Validated;
        }

        private void Bezeichnung_Validated(object sender, System.EventArgs e) {
            m_instrument.Bezeichnung = Bezeichnung.Text;
        }

        /// <summary>
        /// The control does not remove itself; it only asks the instrument to raise its delete
        /// request, and whoever handles that decides what happens.
        /// </summary>
        private void ButtonDelete_Click(object sender, System.EventArgs e) {
            m_instrument.OnDeleteRequested();
        }

        /// <summary>
        /// Returns this user control itself so the IInstrumentControl host can add it to its own
        /// layout.
        /// </summary>
        public System.Windows.Forms.Control Control() {
            return this;
        }

        /// <summary>
        /// The picker named Anfang feeds Kaufdatum, and the one named Effektiv below feeds
        /// AnfangWirkung, so picker names and instrument properties do not match one to one.
        /// </summary>
        private void DateTimeAnfang_Validated(object sender, System.EventArgs e) {
            m_instrument.Kaufdatum = DateTimeAnfang.Value;
        }

        private void DateTimeEffektiv_Validated(object sender, System.EventArgs e) {
            m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
        }

        private void DateTimeEnde_Validated(object sender, System.EventArgs e) {
            m_instrument.Ende = DateTimeEnde.Value;
        }

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.Bezeichnung = new System.Windows.Forms.TextBox();
            this.Nominal = new Evdavik.BaseCtrl.DoubleBox();
            this.LabelTyp = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label4 = new System.Windows.Forms.Label();
            this.DateTimeAnfang = new System.Windows.Forms.DateTimePicker();
            this.DateTimeEnde = new System.Windows.Forms.DateTimePicker();
            this.Label5 = new System.Windows.Forms.Label();
            this.DateTimeEffektiv = new System.Windows.Forms.DateTimePicker();
            this.Label6 = new System.Windows.Forms.Label();
            this.LObergrenze = new System.Windows.Forms.Label();
            this.Obergrenze = new Evdavik.BaseCtrl.PercentBox();
            this.LUntergrenze = new System.Windows.Forms.Label();
            this.Untergrenze = new Evdavik.BaseCtrl.PercentBox();
            this.Waehrung = new norlebex.Divers.WaehrungBox();
            this.Label10 = new System.Windows.Forms.Label();
            this.Preis = new Evdavik.BaseCtrl.DoubleBox();
            this.ButtonDelete = new System.Windows.Forms.Button();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            //
            // Bezeichnung
            //
            this.Bezeichnung.Location = new System.Drawing.Point(4, 32);
            this.Bezeichnung.Name = "Bezeichnung";
            this.Bezeichnung.Size = new System.Drawing.Size(100, 20);
            this.Bezeichnung.TabIndex = 1;
            //
            // Nominal
            //
            this.Nominal.ErrorProvider = this.errorProvider1;
            this.Nominal.Location = new System.Drawing.Point(110, 32);
            this.Nominal.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Nominal.MaxValue = double.MaxValue;
            this.Nominal.MinValue = double.MinValue;
            this.Nominal.Name = "Nominal";
            this.Nominal.Size = new System.Drawing.Size(100, 20);
            this.Nominal.TabIndex = 1;
            this.Nominal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // LabelTyp
            //
            this.LabelTyp.Location = new System.Drawing.Point(6, 14);
            this.LabelTyp.Name = "LabelTyp";
            this.LabelTyp.Size = new System.Drawing.Size(100, 16);
            this.LabelTyp.TabIndex = 3;
            this.LabelTyp.Text = "Zinscollar";
            //
            // Label2
            //
            this.Label2.Location = new System.Drawing.Point(110, 14);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(100, 16);
            this.Label2.TabIndex = 4;
            this.Label2.Text = "Nominalbetrag";
            //
            // Label3
            //
            this.Label3.Location = new System.Drawing.Point(218, 14);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(52, 16);
            this.Label3.TabIndex = 5;
            this.Label3.Text = "Währung";
            //
            // Label4
            //
            this.Label4.Location = new System.Drawing.Point(278, 14);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(76, 16);
            this.Label4.TabIndex = 7;
            this.Label4.Text = "Kaufdatum";
            //
            // DateTimeAnfang
            //
            this.DateTimeAnfang.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.DateTimeAnfang.Location = new System.Drawing.Point(276, 32);
            this.DateTimeAnfang.Name = "DateTimeAnfang";
            this.DateTimeAnfang.Size = new System.Drawing.Size(80, 20);
            this.DateTimeAnfang.TabIndex = 8;
            //
            // DateTimeEnde
            //
            this.DateTimeEnde.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.DateTimeEnde.Location = new System.Drawing.Point(444, 32);
            this.DateTimeEnde.Name = "DateTimeEnde";
            this.DateTimeEnde.Size = new System.Drawing.Size(80, 20);
            this.DateTimeEnde.TabIndex = 10;
            //
            // Label5
            //
            this.Label5.Location = new System.Drawing.Point(446, 14);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(76, 16);
            this.Label5.TabIndex = 9;
            this.Label5.Text = "Ende";
            //
            // DateTimeEffektiv
            //
            this.DateTimeEffektiv.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.DateTimeEffektiv.Location = new System.Drawing.Point(360, 32);
            this.DateTimeEffektiv.Name = "DateTimeEffektiv";
            this.DateTimeEffektiv.Size = new System.Drawing.Size(80, 20);
            this.DateTimeEffektiv.TabIndex = 12;
            //
            // Label6
            //
            this.Label6.Location = new System.Drawing.Point(362, 14);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(76, 16);
            this.Label6.TabIndex = 11;
            this.Label6.Text = "Effektivdatum";
            //
            // LObergrenze
            //
            this.LObergrenze.Location = new System.Drawing.Point(522, 0);
            this.LObergrenze.Name = "LObergrenze";
            this.LObergrenze.Size = new System.Drawing.Size(66, 26);
            this.LObergrenze.TabIndex = 18;
            this.LObergrenze.Text = "Obergrenze incl. Marge";
            //
            // Obergrenze
            //
            this.Obergrenze.ErrorProvider = this.errorProvider1;
            this.Obergrenze.Location = new System.Drawing.Point(528, 32);
            this.Obergrenze.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Obergrenze.MaxValue = double.MaxValue;
            this.Obergrenze.MinValue = double.MinValue;
            this.Obergrenze.Name = "Obergrenze";
            this.Obergrenze.Size = new System.Drawing.Size(58, 20);
            this.Obergrenze.TabIndex = 17;
            this.Obergrenze.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // LUntergrenze
            //
            this.LUntergrenze.Location = new System.Drawing.Point(586, 0);
            this.LUntergrenze.Name = "LUntergrenze";
            this.LUntergrenze.Size = new System.Drawing.Size(70, 28);
            this.LUntergrenze.TabIndex = 20;
            this.LUntergrenze.Text = "Untergrenze incl. Marge";
            //
            // Untergrenze
            //
            this.Untergrenze.ErrorProvider = this.errorProvider1;
            this.Untergrenze.Location = new System.Drawing.Point(592, 32);
            this.Untergrenze.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Untergrenze.MaxValue = double.MaxValue;
            this.Untergrenze.MinValue = double.MinValue;
            this.Untergrenze.Name = "Untergrenze";
            this.Untergrenze.Size = new System.Drawing.Size(52, 20);
            this.Untergrenze.TabIndex = 19;
            this.Untergrenze.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // Waehrung
            //
            this.Waehrung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.Waehrung.Location = new System.Drawing.Point(218, 32);
            this.Waehrung.Name = "Waehrung";
            this.Waehrung.Size = new System.Drawing.Size(58, 21);
            this.Waehrung.TabIndex = 21;
            //
            // Label10
            //
            this.Label10.Location = new System.Drawing.Point(650, 14);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(66, 16);
            this.Label10.TabIndex = 23;
            this.Label10.Text = "Preis";
            //
            // Preis
            //
            this.Preis.ErrorProvider = this.errorProvider1;
            this.Preis.Location = new System.Drawing.Point(650, 32);
            this.Preis.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Preis.MaxValue = double.MaxValue;
            this.Preis.MinValue = double.MinValue;
            this.Preis.Name = "Preis";
            this.Preis.Size = new System.Drawing.Size(76, 20);
            this.Preis.TabIndex = 22;
            this.Preis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // ButtonDelete
            //
            this.ButtonDelete.Image = norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
            this.ButtonDelete.Location = new System.Drawing.Point(734, 10);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
            this.ButtonDelete.TabIndex = 30;
            //
            // errorProvider1
            //
            this.errorProvider1.ContainerControl = this;
            //
            // FormZinsCollar
            //
            this.Controls.Add(this.ButtonDelete);
            this.Controls.Add(this.Label10);
            this.Controls.Add(this.Preis);
            this.Controls.Add(this.Waehrung);
            this.Controls.Add(this.LUntergrenze);
            this.Controls.Add(this.Untergrenze);
            this.Controls.Add(this.LObergrenze);
            this.Controls.Add(this.Obergrenze);
            this.Controls.Add(this.DateTimeEffektiv);
            this.Controls.Add(this.Label6);
            this.Controls.Add(this.DateTimeEnde);
            this.Controls.Add(this.Label5);
            this.Controls.Add(this.DateTimeAnfang);
            this.Controls.Add(this.Label4);
            this.Controls.Add(this.Label3);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this.LabelTyp);
            this.Controls.Add(this.Nominal);
            this.Controls.Add(this.Bezeichnung);
            this.Name = "FormZinsCollar";
            this.Size = new System.Drawing.Size(766, 54);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void Nominal_ValueValidated(double newvalue) {
            m_instrument.Nominalhoehe = newvalue;
        }

        private void Obergrenze_ValueValidated(double newvalue) {
            // The box value is divided by 100 before storing, for example 3.5 becomes 0.035. The
            // lower limit handler does the same.
            m_instrument.Obergrenze = newvalue / 100d;
        }

        /// <summary>
        /// Re-reads the caption labels from the central translator. LabelTyp is not touched here
        /// because its text depends on the loaded instrument and is chosen in the instrument
        /// setter.
        /// </summary>
        public void OnCultureChanged() {
            Evdavik.ILocalizeString translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            Label2.Text = translator["VC.Nominalbetrag"];
            Label3.Text = translator["VC.Waehrung"];
            Label4.Text = translator["VC.Kaufdatum"];
            Label5.Text = translator["VC.Ende"];
            Label6.Text = translator["VC.Effektivdatum"];
            LObergrenze.Text = translator["VC.ObergrenzeInclMarge"];
            LUntergrenze.Text = translator["VC.UntergrenzeInclMarge"];
            Label10.Text = translator["VC.Preis"];
        }

        private void Preis_ValueValidated(double newvalue) {
            m_instrument.Preis = newvalue;
        }

        /// <summary>
        /// Replaces errorProvider1, which InitializeComponent assigned, on the four numeric boxes,
        /// so their validation errors appear on the provider the host supplies.
        /// </summary>
        public void SetErrorProvider(System.Windows.Forms.ErrorProvider ep) {
            Nominal.ErrorProvider = ep;
            Obergrenze.ErrorProvider = ep;
            Untergrenze.ErrorProvider = ep;
            Preis.ErrorProvider = ep;
        }

        private void Untergrenze_ValueValidated(double newvalue) {
            m_instrument.Untergrenze = newvalue / 100d;
        }

        private void Waehrung_Validated(object sender, System.EventArgs e) {
            // SelectedValue is cast to string, so an empty selection stores null as the currency.
            m_instrument.Waehrung = (string)Waehrung.SelectedValue;
        }

        /// <summary>
        /// The getter refreshes name, dates, nominal and currency from the inputs. The upper and
        /// lower limits reach the instrument only through their ValueValidated handlers.
        /// </summary>
        public BaseInstrument instrument {
            get {
                m_instrument.Bezeichnung = Bezeichnung.Text;
                m_instrument.Kaufdatum = DateTimeAnfang.Value;
                m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
                m_instrument.Ende = DateTimeEnde.Value;
                double nominal;
                Nominal.GetDoubleValue(out nominal);
                m_instrument.Nominalhoehe = nominal;
                m_instrument.Waehrung = (string)Waehrung.SelectedValue;
                Preis.SetDoubleValue(m_instrument.Preis);
                return m_instrument;
            }
            set {
                m_instrument = (ZinsCollar)value;
                Bezeichnung.Text = m_instrument.Bezeichnung;
                // DateTimePicker.Value throws for dates before MinDateTime, such as a default
                // DateTime.MinValue. Such dates are replaced by the current time in the instrument
                // as well as in the picker.
                if (System.DateTime.Compare(m_instrument.Kaufdatum, System.Windows.Forms.DateTimePicker.MinDateTime) < 0) {
                    m_instrument.Kaufdatum = System.DateTime.Now;
                }
                DateTimeAnfang.Value = m_instrument.Kaufdatum;
                if (System.DateTime.Compare(m_instrument.AnfangWirkung, System.Windows.Forms.DateTimePicker.MinDateTime) < 0) {
                    m_instrument.AnfangWirkung = System.DateTime.Now;
                }
                DateTimeEffektiv.Value = m_instrument.AnfangWirkung;
                if (System.DateTime.Compare(m_instrument.Ende, System.Windows.Forms.DateTimePicker.MinDateTime) < 0) {
                    m_instrument.Ende = System.DateTime.Now;
                }
                DateTimeEnde.Value = m_instrument.Ende;
                Nominal.SetDoubleValue(m_instrument.Nominalhoehe);
                Waehrung.SelectedValue = m_instrument.Waehrung;
                Preis.SetDoubleValue(m_instrument.Preis);
                // double.MinValue as the lower limit means no lower limit: the lower box and its
                // label are hidden and the type label takes the VC.ZinsCap text.
                if (m_instrument.Untergrenze == double.MinValue) {
                    Untergrenze.Visible = false;
                    LUntergrenze.Visible = false;
                    LabelTyp.Text = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["VC.ZinsCap"];
                } else {
                    Untergrenze.Visible = true;
                    LUntergrenze.Visible = true;
                    Untergrenze.SetDoubleValue(m_instrument.Untergrenze);
                }
                // double.MaxValue as the upper limit means no upper limit: the upper box and its
                // label are hidden and the type label takes the VC.ZinsFloor text.
                if (m_instrument.Obergrenze == double.MaxValue) {
                    Obergrenze.Visible = false;
                    LObergrenze.Visible = false;
                    LabelTyp.Text = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["VC.ZinsFloor"];
                } else {
                    Obergrenze.Visible = true;
                    LObergrenze.Visible = true;
                    Obergrenze.SetDoubleValue(m_instrument.Obergrenze);
                }
                // Only when neither sentinel is present does the type label switch to the
                // VC.Zins-Collar text.
                if (m_instrument.Obergrenze != double.MaxValue & m_instrument.Untergrenze != double.MinValue) {
                    LabelTyp.Text = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["VC.Zins-Collar"];
                }
            }
        }

        /// <summary>
        /// This control holds no credit: the getter always returns null and the setter discards the
        /// value.
        /// </summary>
        public BaseKredit Kredit {
            get {
                return null;
            }
            set {
            }
        }
    }
}
