/*
 * User control for editing a Tilgungsaussetzung instrument through a name text box, an
 * effective-date picker and a DurationControl, with a button that calls the instrument's
 * OnDeleteRequested. The instrument setter fills the controls while m_set is true. The change
 * handlers fired during that filling therefore skip OnModified, while user edits afterwards update
 * m_instrument and call it. The instrument getter copies all three control values back before
 * returning. Kredit and SetErrorProvider do nothing.
 */
namespace norlebex.KreditSpiegel
{
    using norlebex.Divers;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;

    public class FormTilgungsaussetzung : UserControl, IInstrumentControl, Evdavik.ICultureChanged
    {
        private TextBox Bezeichnung;
        private Button ButtonDelete;
        private DateTimePicker DateTimeEffektiv;
        private DurationControl Duration;
        private Label Label6;
        private Label LabelTyp;
        private IContainer components;
        protected Tilgungsaussetzung m_instrument;
        /// <summary>
        /// True only while the instrument setter is loading values into the controls. It separates
        /// programmatic changes from user edits.
        /// </summary>
        protected bool m_set;

        public FormTilgungsaussetzung()
        {
            this.InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);
            base.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            this.BackColor = Color.Transparent;
            this.ButtonDelete.Click += new EventHandler(this.ButtonDelete_Click);
            this.Bezeichnung.TextChanged += new EventHandler(this.Bezeichnung_TextChanged);
            this.Duration.DurationChanged += new DurationControl.DurationChangedEventHandler(this.Duration_DurationChanged);
            this.DateTimeEffektiv.ValueChanged += new EventHandler(this.DateTimeEffektiv_ValueChanged);
        }

        /// <summary>
        /// Copies the name on every change, including during loading, but reports a modification
        /// only for user edits. m_instrument must already be assigned, or this throws
        /// NullReferenceException.
        /// </summary>
        private void Bezeichnung_TextChanged(object sender, EventArgs e)
        {
            this.m_instrument.Bezeichnung = this.Bezeichnung.Text;
            if (!this.m_set)
            {
                this.m_instrument.OnModified();
            }
        }

        private void ButtonDelete_Click(object sender, EventArgs e)
        {
            this.m_instrument.OnDeleteRequested();
        }

        public Control Control()
        {
            return this;
        }

        /// <summary>
        /// During loading, the date is not written back, because the setter already holds it in the
        /// instrument. The duration control's start reference follows the picker in both cases.
        /// </summary>
        private void DateTimeEffektiv_ValueChanged(object sender, EventArgs e)
        {
            if (!this.m_set)
            {
                this.m_instrument.AnfangWirkung = this.DateTimeEffektiv.Value;
                this.m_instrument.OnModified();
            }
            this.Duration.StartReference = this.DateTimeEffektiv.Value;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Span changes during loading are ignored here. The setter assigns Span to the control
        /// from the instrument itself.
        /// </summary>
        private void Duration_DurationChanged()
        {
            if (!this.m_set)
            {
                this.m_instrument.Span = this.Duration.Span;
                this.m_instrument.OnModified();
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.Bezeichnung = new TextBox();
            this.LabelTyp = new Label();
            this.DateTimeEffektiv = new DateTimePicker();
            this.Label6 = new Label();
            this.ButtonDelete = new Button();
            this.Duration = new norlebex.Divers.DurationControl();
            base.SuspendLayout();
            this.Bezeichnung.Location = new Point(0x22, 0x12);
            this.Bezeichnung.Name = "Bezeichnung";
            this.Bezeichnung.Size = new Size(100, 0x14);
            this.Bezeichnung.TabIndex = 1;
            this.LabelTyp.Location = new Point(0x22, 0);
            this.LabelTyp.Name = "LabelTyp";
            this.LabelTyp.Size = new Size(110, 0x10);
            this.LabelTyp.TabIndex = 3;
            this.LabelTyp.Text = "Tilgungsaussetzung";
            this.DateTimeEffektiv.Format = DateTimePickerFormat.Short;
            this.DateTimeEffektiv.Location = new Point(0x88, 0x12);
            this.DateTimeEffektiv.Name = "DateTimeEffektiv";
            this.DateTimeEffektiv.Size = new Size(80, 0x14);
            this.DateTimeEffektiv.TabIndex = 12;
            this.Label6.Location = new Point(0x88, 0);
            this.Label6.Name = "Label6";
            this.Label6.Size = new Size(0x4c, 0x10);
            this.Label6.TabIndex = 11;
            this.Label6.Text = "Effektivdatum";
            this.ButtonDelete.BackgroundImage = Properties.Resources.ButtonDelete;
            this.ButtonDelete.BackgroundImageLayout = ImageLayout.Center;
            this.ButtonDelete.Location = new Point(3, 3);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.Size = new Size(0x1c, 0x1a);
            this.ButtonDelete.TabIndex = 30;
            this.Duration.BackColor = Color.Transparent;
            this.Duration.Location = new Point(220, -2);
            this.Duration.Name = "Duration";
            this.Duration.Size = new Size(220, 0x2c);
            this.Duration.TabIndex = 0x27;
            base.Controls.Add(this.Duration);
            base.Controls.Add(this.ButtonDelete);
            base.Controls.Add(this.DateTimeEffektiv);
            base.Controls.Add(this.Label6);
            base.Controls.Add(this.LabelTyp);
            base.Controls.Add(this.Bezeichnung);
            this.Name = "FormTilgungsaussetzung";
            base.Size = new Size(0x1ba, 40);
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        public void OnCultureChanged()
        {
            Evdavik.ILocalizeString l = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            this.LabelTyp.Text = l["VC.Tilgungsaussetzung"];
            this.Label6.Text = l["VC.Effektivdatum"];
        }

        public void SetErrorProvider(ErrorProvider ep)
        {
        }

        public BaseInstrument instrument
        {
            // Overwrites name, date and span from the controls, so the returned object matches the
            // screen even where handlers skipped writing during loading.
            get
            {
                this.m_instrument.Bezeichnung = this.Bezeichnung.Text;
                this.m_instrument.AnfangWirkung = this.DateTimeEffektiv.Value;
                this.m_instrument.Span = this.Duration.Span;
                return this.m_instrument;
            }
            set
            {
                this.m_set = true;
                this.m_instrument = (Tilgungsaussetzung)value;
                this.Bezeichnung.Text = this.m_instrument.Bezeichnung;
                // DateTimePicker throws ArgumentOutOfRangeException for values below MinDateTime.
                // An earlier date, such as default(DateTime), is therefore replaced by the current
                // time, and this replacement is written into the instrument itself.
                if (DateTime.Compare(this.m_instrument.AnfangWirkung, DateTimePicker.MinDateTime) < 0)
                {
                    this.m_instrument.AnfangWirkung = DateTime.Now;
                }
                // StartReference is set before Span, so the duration control has its reference
                // date when it receives the span. Assigning the picker value also sets it again
                // through the ValueChanged handler.
                this.Duration.StartReference = this.m_instrument.AnfangWirkung;
                this.DateTimeEffektiv.Value = this.m_instrument.AnfangWirkung;
                this.Duration.Span = this.m_instrument.Span;
                this.m_set = false;
            }
        }

        /// <summary>
        /// Always returns null and ignores any assigned value.
        /// </summary>
        public BaseKredit Kredit
        {
            get
            {
                return null;
            }
            set
            {
            }
        }
    }
}
