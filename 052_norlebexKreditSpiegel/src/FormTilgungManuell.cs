/*
 * User control for editing a PhaseTilgungManuell phase, held in m_phase, through a
 * DurationControl, a FlexZinsControl and a ZahlungsweiseBox. Assigning Phase loads the phase's
 * length, payment period and interest definition into those controls. After that, change events
 * from the controls write their values back into m_phase, and a duration change is also passed on
 * through DurationChanged. Reading Phase first copies the selected payment period into the phase.
 * SetStart gives the duration control its reference date.
 */
namespace norlebex.KreditSpiegel
{
    using norlebex.Divers;
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;

    public class FormTilgungManuell : UserControl, IPhaseControl, Evdavik.ICultureChanged
    {
        private DurationControl Duration;
        private ErrorProvider ErrorProvider1;
        private FlexZinsControl FlexZins;
        private Label Label7;
        private Panel Panel1;
        private ToolTip ToolTip1;
        private ZahlungsweiseBox Zahlungsweise;
        private IContainer components;
        protected PhaseTilgungManuell m_phase;

        public event norlebex.KreditSpiegel.DurationChangedEventHandler DurationChanged;

        public FormTilgungManuell()
        {
            this.InitializeComponent();
            Evdavik.Basics.ResourceCulture.Handle(this);
            this.Duration.Text = "Tilgung bis";
            this.Duration.DurationChanged += new DurationControl.DurationChangedEventHandler(this.Duration_DurationChanged);
            this.FlexZins.Load += new EventHandler(this.FlexZins_Load);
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
        /// Stores the new span in the bound phase, then raises DurationChanged with m_phase even
        /// when no phase is bound, so listeners can receive null.
        /// </summary>
        private void Duration_DurationChanged()
        {
            if (this.m_phase != null)
            {
                this.m_phase.TotalLength = this.Duration.Span;
            }
            // The delegate is copied to a local before the null check, so removing a handler
            // between the check and the call cannot leave a null delegate to invoke.
            DurationChangedEventHandler durationChangedEvent = this.DurationChanged;
            if (durationChangedEvent != null)
            {
                durationChangedEvent(this.m_phase);
            }
        }

        /// <summary>
        /// The interest definition is taken from FlexZins only when that control raises Load.
        /// Before a phase is bound, the event is ignored.
        /// </summary>
        private void FlexZins_Load(object sender, EventArgs e)
        {
            if (this.m_phase != null)
            {
                this.m_phase.zins = this.FlexZins.Definition;
            }
        }

        [DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new Container();
            this.ErrorProvider1 = new ErrorProvider(this.components);
            this.Zahlungsweise = new norlebex.KreditSpiegel.ZahlungsweiseBox();
            this.Label7 = new Label();
            this.ToolTip1 = new ToolTip(this.components);
            this.FlexZins = new norlebex.Divers.FlexZinsControl();
            this.Duration = new norlebex.Divers.DurationControl();
            this.Panel1 = new Panel();
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
            base.SuspendLayout();
            this.ErrorProvider1.ContainerControl = this;
            this.ErrorProvider1.DataMember = "";
            this.Zahlungsweise.DropDownStyle = ComboBoxStyle.DropDownList;
            this.Zahlungsweise.Items.AddRange(new object[] { "VC.Monatlich", "VC.Vierteljährlich", "VC.Halbjährlich", "VC.Jährlich" });
            this.Zahlungsweise.Location = new Point(310, 0x16);
            this.Zahlungsweise.Name = "Zahlungsweise";
            this.Zahlungsweise.Size = new Size(0x54, 0x15);
            this.Zahlungsweise.TabIndex = 9;
            this.Label7.BackColor = Color.Transparent;
            this.Label7.Location = new Point(310, 6);
            this.Label7.Name = "Label7";
            this.Label7.Size = new Size(80, 14);
            this.Label7.TabIndex = 14;
            this.Label7.Text = "Zahlungsweise";
            this.FlexZins.BackColor = Color.Transparent;
            this.FlexZins.Location = new Point(0x18a, 6);
            this.FlexZins.Name = "FlexZins";
            this.FlexZins.Size = new Size(0x160, 0x24);
            this.FlexZins.TabIndex = 0x25;
            this.Duration.BackColor = Color.Transparent;
            this.Duration.Location = new Point(1, 1);
            this.Duration.Name = "Duration";
            this.Duration.Size = new Size(220, 0x2b);
            this.Duration.TabIndex = 0x26;
            this.Panel1.Dock = DockStyle.Fill;
            this.Panel1.Location = new Point(0, 0);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new Size(0x2ed, 0x2d);
            this.Panel1.TabIndex = 0x27;
            this.BackColor = Color.WhiteSmoke;
            this.Controls.Add(this.Duration);
            this.Controls.Add(this.FlexZins);
            this.Controls.Add(this.Label7);
            this.Controls.Add(this.Zahlungsweise);
            this.Controls.Add(this.Panel1);
            this.Name = "FormTilgungManuell";
            base.Size = new Size(0x2ed, 0x2d);
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
            base.ResumeLayout(false);
        }

        /// <summary>
        /// Replaces the German captions set in InitializeComponent and the constructor with texts
        /// looked up by key from the central translator.
        /// </summary>
        public void OnCultureChanged()
        {
            Evdavik.ILocalizeString l = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            this.Label7.Text = l["VC.Zahlungsweise"];
            this.Duration.Text = l["VC.TilgungBis"];
        }

        public void SetErrorProvider(ErrorProvider ep)
        {
            this.FlexZins.SetErrorProvider(ep);
        }

        public void SetStart(DateTime start)
        {
            this.Duration.StartReference = start;
        }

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
                // Dereferences m_phase without a check, so a phase must be assigned before the
                // getter is read.
                this.m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
                return this.m_phase;
            }
            set
            {
                // The cast throws InvalidCastException for any other KreditPhase type. m_phase is
                // replaced before the controls are filled, so change events raised by the
                // following assignments write into the new phase.
                this.m_phase = (PhaseTilgungManuell)value;
                this.Duration.Span = this.m_phase.TotalLength;
                this.Zahlungsweise.PeriodInMonths = this.m_phase.PeriodInMonths;
                this.FlexZins.Definition = this.m_phase.zins;
            }
        }
    }
}
