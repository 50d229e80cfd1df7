/*
 * User control for editing a PhaseTilgungsfrei phase with a DurationControl for its length, a
 * FlexZinsControl for its rate and a ZahlungsweiseBox for the payment period. Two radio buttons
 * choose whether interest is paid at the end or per period. Assigning Phase loads the phase's
 * values into these controls. Afterwards the change handlers write the duration, period and
 * interest-payment choice back whenever a phase is bound, and duration changes are also raised as
 * DurationChanged carrying the phase. The Phase getter returns m_phase as it stands.
 */
namespace norlebex.KreditSpiegel
{
    using norlebex.Divers;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;

    public class FormTilgungsfrei : UserControl, IPhaseControl, Evdavik.ICultureChanged
    {
        private DurationControl Duration;
        private ErrorProvider ErrorProvider1;
        private FlexZinsControl FlexZins;
        private Label Label1;
        private Label Label7;
        private Panel Panel1;
        private RadioButton RadioEnde;
        private RadioButton RadioPeriode;
        private ZahlungsweiseBox Zahlungsweise;
        private IContainer components;
        protected PhaseTilgungsfrei m_phase;

        public event norlebex.KreditSpiegel.DurationChangedEventHandler DurationChanged;

        public FormTilgungsfrei()
        {
            this.InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);
            this.Duration.Text = "Tilgungsfrei bis";
            this.Duration.DurationChanged += new DurationControl.DurationChangedEventHandler(this.Duration_DurationChanged);
            this.RadioEnde.CheckedChanged += new EventHandler(this.RadioEnde_CheckedChanged);
            // Both radio buttons share one handler, which reads only RadioPeriode. Whichever
            // button fires, Zinszahlung ends up true exactly when RadioPeriode is checked.
            this.RadioPeriode.CheckedChanged += new EventHandler(this.RadioEnde_CheckedChanged);
            this.Zahlungsweise.SelectedIndexChanged += new EventHandler(this.Zahlungsweise_SelectedIndexChanged);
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
        /// Same flow as in the manual phase control: the span goes into the bound phase, then
        /// listeners get m_phase, which may be null.
        /// </summary>
        private void Duration_DurationChanged()
        {
            if (this.m_phase != null)
            {
                this.m_phase.TotalLength = this.Duration.Span;
            }
            DurationChangedEventHandler durationChangedEvent = this.DurationChanged;
            if (durationChangedEvent != null)
            {
                durationChangedEvent(this.m_phase);
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            this.ErrorProvider1 = new ErrorProvider(this.components);
            this.FlexZins = new norlebex.Divers.FlexZinsControl();
            this.Duration = new norlebex.Divers.DurationControl();
            this.Label7 = new Label();
            this.Zahlungsweise = new norlebex.KreditSpiegel.ZahlungsweiseBox();
            this.RadioEnde = new RadioButton();
            this.RadioPeriode = new RadioButton();
            this.Label1 = new Label();
            this.Panel1 = new Panel();
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
            base.SuspendLayout();
            this.ErrorProvider1.ContainerControl = this;
            this.ErrorProvider1.DataMember = "";
            this.FlexZins.BackColor = Color.Transparent;
            this.FlexZins.Location = new Point(0x18a, 6);
            this.FlexZins.Name = "FlexZins";
            this.FlexZins.Size = new Size(0x153, 0x24);
            this.FlexZins.TabIndex = 0x25;
            this.Duration.BackColor = Color.Transparent;
            this.Duration.Location = new Point(1, 1);
            this.Duration.Name = "Duration";
            this.Duration.Size = new Size(220, 0x2b);
            this.Duration.TabIndex = 0x26;
            this.Label7.BackColor = Color.Transparent;
            this.Label7.Location = new Point(220, 1);
            this.Label7.Name = "Label7";
            this.Label7.Size = new Size(0x58, 14);
            this.Label7.TabIndex = 40;
            this.Label7.Text = "Zinsberechnung";
            this.Zahlungsweise.DropDownStyle = ComboBoxStyle.DropDownList;
            this.Zahlungsweise.Items.AddRange(new object[] { "VC.Monatlich", "VC.Vierteljährlich", "VC.Halbjährlich", "VC.Jährlich" });
            this.Zahlungsweise.Location = new Point(310, 0x16);
            this.Zahlungsweise.Name = "Zahlungsweise";
            this.Zahlungsweise.Size = new Size(0x54, 0x15);
            this.Zahlungsweise.TabIndex = 0x27;
            this.RadioEnde.Location = new Point(230, 14);
            this.RadioEnde.Name = "RadioEnde";
            this.RadioEnde.Size = new Size(0x48, 14);
            this.RadioEnde.TabIndex = 0x29;
            this.RadioEnde.Text = "am Ende";
            this.RadioPeriode.Location = new Point(230, 0x1c);
            this.RadioPeriode.Name = "RadioPeriode";
            this.RadioPeriode.Size = new Size(0x4a, 0x10);
            this.RadioPeriode.TabIndex = 0x2a;
            this.RadioPeriode.Text = "je Periode";
            this.RadioPeriode.TextAlign = ContentAlignment.BottomLeft;
            this.Label1.BackColor = Color.Transparent;
            this.Label1.Location = new Point(310, 6);
            this.Label1.Name = "Label1";
            this.Label1.Size = new Size(80, 14);
            this.Label1.TabIndex = 0x2b;
            this.Label1.Text = "Zahlungsweise";
            this.Panel1.Dock = DockStyle.Fill;
            this.Panel1.Location = new Point(0, 0);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new Size(0x2e0, 0x2d);
            this.Panel1.TabIndex = 0x2c;
            this.BackColor = Color.PapayaWhip;
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.RadioPeriode);
            this.Controls.Add(this.RadioEnde);
            this.Controls.Add(this.Label7);
            this.Controls.Add(this.Zahlungsweise);
            this.Controls.Add(this.Duration);
            this.Controls.Add(this.FlexZins);
            this.Controls.Add(this.Panel1);
            this.Name = "FormTilgungsfrei";
            base.Size = new Size(0x2e0, 0x2d);
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Replaces the German designer captions of the label and both radio buttons with
        /// translated texts looked up by key.
        /// </summary>
        public void OnCultureChanged()
        {
            Evdavik.ILocalizeString l = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            this.Label7.Text = l["VC.Zinsberechnung"];
            this.RadioEnde.Text = l["VC.AmEnde"];
            this.RadioPeriode.Text = l["VC.JePeriode"];
            this.Label1.Text = l["VC.Zahlungsweise"];
        }

        /// <summary>
        /// Switching options changes Checked on both buttons, so this can run twice per click. Each
        /// run stores the same value, taken from RadioPeriode.
        /// </summary>
        private void RadioEnde_CheckedChanged(object sender, EventArgs e)
        {
            if (this.m_phase != null)
            {
                this.m_phase.Zinszahlung = this.RadioPeriode.Checked;
            }
        }

        public void SetErrorProvider(ErrorProvider ep)
        {
            this.FlexZins.SetErrorProvider(ep);
        }

        public void SetStart(DateTime start)
        {
            this.Duration.StartReference = start;
        }

        /// <summary>
        /// Payment-period changes are dropped until a phase is bound. Phase assignment sets the
        /// combo from the phase instead.
        /// </summary>
        private void Zahlungsweise_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.m_phase != null)
            {
                this.m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
            }
        }

        public KreditPhase Phase
        {
            get
            {
                return this.m_phase;
            }
            set
            {
                // m_phase is replaced first, so the change events raised by the following control
                // assignments write into the newly bound phase.
                this.m_phase = (PhaseTilgungsfrei)value;
                this.Duration.Span = this.m_phase.TotalLength;
                this.FlexZins.Definition = this.m_phase.Zinssatz;
                this.Zahlungsweise.PeriodInMonths = this.m_phase.PeriodInMonths;
                // The two buttons are set to opposite values. For example, Zinszahlung false
                // checks RadioEnde and unchecks RadioPeriode, matching the "am Ende" option.
                this.RadioEnde.Checked = !this.m_phase.Zinszahlung;
                this.RadioPeriode.Checked = this.m_phase.Zinszahlung;
            }
        }
    }
}
