/*
 * Editor row for an InstrumentKreditzins holding a name, an effective date, a duration and a
 * flexible rate definition. Name, date and duration changes are written to the instrument at once,
 * followed by OnModified. m_set suppresses those notifications while the instrument setter fills
 * the inputs. The effective date also serves as the start reference of the duration control.
 */
namespace norlebex.KreditSpiegel {
    public class FormZinsaenderung : System.Windows.Forms.UserControl, IInstrumentControl, Evdavik.ICultureChanged {
        private System.Windows.Forms.TextBox Bezeichnung;
        private System.Windows.Forms.Button ButtonDelete;
        private System.Windows.Forms.DateTimePicker DateTimeEffektiv;
        private norlebex.Divers.DurationControl Duration;
        private norlebex.Divers.FlexZinsControl FlexZins;
        private System.Windows.Forms.Label Label6;
        private System.Windows.Forms.Label LabelTyp;
        private System.ComponentModel.IContainer components;
        protected InstrumentKreditzins m_instrument;
        /// <summary>
        /// True only while the instrument setter pushes values into the inputs, so change events
        /// raised by that loading do not report a modification.
        /// </summary>
        protected bool m_set;

        public FormZinsaenderung() {
            InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);
            this.SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);
            this.BackColor = System.Drawing.Color.Transparent;
            DateTimeEffektiv.ValueChanged += DateTimeEffektiv_ValueChanged;
            Bezeichnung.TextChanged += Bezeichnung_TextChanged;
            Duration.DurationChanged += OnDurationChanged;
            ButtonDelete.Click += ButtonDelete_Click;
        }

        /// <summary>
        /// The name is copied even while loading; only the OnModified notification is held back.
        /// </summary>
        private void Bezeichnung_TextChanged(object sender, System.EventArgs e) {
            m_instrument.Bezeichnung = Bezeichnung.Text;
            if (!m_set) {
                m_instrument.OnModified();
            }
        }

        private void ButtonDelete_Click(object sender, System.EventArgs e) {
            m_instrument.OnDeleteRequested();
        }

        public System.Windows.Forms.Control Control() {
            return this;
        }

        /// <summary>
        /// The start reference is updated in both cases, so the duration stays anchored to the date
        /// currently shown.
        /// </summary>
        private void DateTimeEffektiv_ValueChanged(object sender, System.EventArgs e) {
            if (!m_set) {
                m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
                m_instrument.OnModified();
            }
            Duration.StartReference = DateTimeEffektiv.Value;
        }

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent() {
            this.Bezeichnung = new System.Windows.Forms.TextBox();
            this.LabelTyp = new System.Windows.Forms.Label();
            this.DateTimeEffektiv = new System.Windows.Forms.DateTimePicker();
            this.Label6 = new System.Windows.Forms.Label();
            this.ButtonDelete = new System.Windows.Forms.Button();
            this.FlexZins = new norlebex.Divers.FlexZinsControl();
            this.Duration = new norlebex.Divers.DurationControl();
            this.SuspendLayout();
            //
            // Bezeichnung
            //
            this.Bezeichnung.Location = new System.Drawing.Point(34, 18);
            this.Bezeichnung.Name = "Bezeichnung";
            this.Bezeichnung.Size = new System.Drawing.Size(100, 20);
            this.Bezeichnung.TabIndex = 1;
            //
            // LabelTyp
            //
            this.LabelTyp.Location = new System.Drawing.Point(34, 0);
            this.LabelTyp.Name = "LabelTyp";
            this.LabelTyp.Size = new System.Drawing.Size(100, 16);
            this.LabelTyp.TabIndex = 3;
            this.LabelTyp.Text = "Zinsänderung";
            //
            // DateTimeEffektiv
            //
            this.DateTimeEffektiv.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.DateTimeEffektiv.Location = new System.Drawing.Point(136, 18);
            this.DateTimeEffektiv.Name = "DateTimeEffektiv";
            this.DateTimeEffektiv.Size = new System.Drawing.Size(80, 20);
            this.DateTimeEffektiv.TabIndex = 12;
            //
            // Label6
            //
            this.Label6.Location = new System.Drawing.Point(136, 0);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(76, 16);
            this.Label6.TabIndex = 11;
            this.Label6.Text = "Effektivdatum";
            //
            // ButtonDelete
            //
            this.ButtonDelete.BackgroundImage = norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
            this.ButtonDelete.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.ButtonDelete.Location = new System.Drawing.Point(3, 3);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
            this.ButtonDelete.TabIndex = 30;
            //
            // FlexZins
            //
            this.FlexZins.BackColor = System.Drawing.Color.Transparent;
            this.FlexZins.Location = new System.Drawing.Point(440, 2);
            this.FlexZins.Name = "FlexZins";
            this.FlexZins.Size = new System.Drawing.Size(365, 36);
            this.FlexZins.TabIndex = 38;
            //
            // Duration
            //
            this.Duration.BackColor = System.Drawing.Color.Transparent;
            this.Duration.Location = new System.Drawing.Point(218, -2);
            this.Duration.Name = "Duration";
            this.Duration.Size = new System.Drawing.Size(220, 44);
            this.Duration.TabIndex = 39;
            //
            // FormZinsaenderung
            //
            this.Controls.Add(this.Duration);
            this.Controls.Add(this.FlexZins);
            this.Controls.Add(this.ButtonDelete);
            this.Controls.Add(this.DateTimeEffektiv);
            this.Controls.Add(this.Label6);
            this.Controls.Add(this.LabelTyp);
            this.Controls.Add(this.Bezeichnung);
            this.Name = "FormZinsaenderung";
            this.Size = new System.Drawing.Size(808, 40);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        public void OnCultureChanged() {
            Evdavik.ILocalizeString translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            LabelTyp.Text = translator["VC.Zinsaenderung"];
            Label6.Text = translator["VC.Effektivdatum"];
        }

        /// <summary>
        /// Copies the span into the instrument and notifies only when the user changed it, not
        /// during loading.
        /// </summary>
        private void OnDurationChanged() {
            if (!m_set) {
                m_instrument.Span = Duration.Span;
                m_instrument.OnModified();
            }
        }

        public void SetErrorProvider(System.Windows.Forms.ErrorProvider ep) {
            FlexZins.SetErrorProvider(ep);
        }

        /// <summary>
        /// The rate definition has no change handler and reaches the instrument only through this
        /// getter.
        /// </summary>
        public BaseInstrument instrument {
            get {
                m_instrument.Bezeichnung = Bezeichnung.Text;
                m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
                m_instrument.Span = Duration.Span;
                m_instrument.Zins = FlexZins.Definition;
                return m_instrument;
            }
            set {
                m_set = true;
                // m_instrument must be assigned before Bezeichnung.Text is set, because the
                // TextChanged handler writes to it even while m_set is true.
                m_instrument = (InstrumentKreditzins)value;
                Bezeichnung.Text = m_instrument.Bezeichnung;
                if (System.DateTime.Compare(m_instrument.AnfangWirkung, System.Windows.Forms.DateTimePicker.MinDateTime) < 0) {
                    m_instrument.AnfangWirkung = System.DateTime.Now;
                }
                DateTimeEffektiv.Value = m_instrument.AnfangWirkung;
                // Set explicitly because ValueChanged, and with it the handler that sets
                // StartReference, does not fire when the picker already shows this date. It is set
                // before the span.
                Duration.StartReference = m_instrument.AnfangWirkung;
                Duration.Span = m_instrument.Span;
                FlexZins.Definition = m_instrument.Zins;
                m_set = false;
            }
        }

        public BaseKredit Kredit {
            get {
                return null;
            }
            set {
            }
        }
    }
}
