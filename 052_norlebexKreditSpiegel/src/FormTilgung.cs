/*
 * Lets the user edit one repayment phase (PhaseTilgung): how long it lasts, the repayment amount,
 * the payment interval and the interest rate. The Phase setter stores the phase and fills the
 * controls. The change handlers then write each edit back, but only once a phase is set. The Phase
 * getter also refreshes the interval before returning the phase. Changes in length are passed on
 * through DurationChanged so that the owner can react.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Formatting;
// using Evdavik.SimBody;

namespace norlebex.KreditSpiegel {
	/// <summary>
	/// Eingabe einer Tilgungsphase
	/// </summary>
	public class FormTilgung : UserControl, IPhaseControl, ICultureChanged {
		/// <summary/>
		protected PhaseTilgung m_phase;
		private Label Label7;
		private norlebex.Divers.DurationControl Duration;
		private norlebex.Divers.FlexZinsControl FlexZins;
		private ErrorProvider ErrorProvider1;
		private Evdavik.BaseCtrl.DoubleBox Tilgung;
		private Label Label5;
		private ZahlungsweiseBox Zahlungsweise;
		private ToolTip ToolTip1;
		private System.ComponentModel.IContainer components;
		private Panel Panel1;

		/// <summary/>
		public event DurationChangedEventHandler DurationChanged;

		/// <summary/>
		public FormTilgung() {
			InitializeComponent();
			ResourceCulture.Handle(this);
			this.Duration.Text = "Tilgung bis";
			Duration.DurationChanged += Duration_DurationChanged;
			FlexZins.Load += FlexZins_Load;
			Zahlungsweise.SelectedIndexChanged += Zahlungsweise_SelectedIndexChanged;
			this.Tilgung.TextChanged += Tilgung_TextChanged;
			// The repayment box is formatted with N2 from teldarel.common.currency.
			this.Tilgung.NumberFormat = teldarel.common.currency.N2;
		}

		/// <summary>
		/// Aufräumen.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}


		#region IPhaseControl Members

		/// <summary/>
		public KreditPhase Phase {
			get {
				// The interval is copied again here, so the phase matches the box even if no
				// change event reached it.
				m_phase.PeriodInMonths = Zahlungsweise.PeriodInMonths;
				return m_phase;
			}
			set {
				// m_phase is set first so that events raised while the controls are filled write
				// into this phase.
				m_phase = (PhaseTilgung)value;
				Duration.Span = m_phase.TotalLength;
				Tilgung.SetDoubleValue(m_phase.tilgungsbetrag);
				Zahlungsweise.PeriodInMonths = m_phase.PeriodInMonths;
				FlexZins.Definition = m_phase.Zinssatz;
			}
		}

		private void Duration_DurationChanged() {
			// Without a phase, a change in length is not stored but is still reported to
			// listeners, with null as the argument.
			if (m_phase != null)
				m_phase.TotalLength = Duration.Span;
			if (DurationChanged != null)
				DurationChanged(m_phase);
		}

		private void FlexZins_Load(object sender, EventArgs e) {
			// The interest definition is copied into the phase only here, when FlexZins loads;
			// neither the Phase getter nor a change handler copies it.
			if (m_phase != null)
				m_phase.Zinssatz = FlexZins.Definition;
		}

		#endregion

		#region Vom Designer generierter Code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			components = new System.ComponentModel.Container();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(components);
			this.Zahlungsweise = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.Label7 = new System.Windows.Forms.Label();
			this.Tilgung = new Evdavik.BaseCtrl.DoubleBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.FlexZins = new norlebex.Divers.FlexZinsControl();
			this.Duration = new norlebex.Divers.DurationControl();
			this.Panel1 = new System.Windows.Forms.Panel();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			this.SuspendLayout();
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			// 
			// Zahlungsweise
			// 
			this.Zahlungsweise.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Zahlungsweise.Items.AddRange(new object[] {
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich"});
			this.Zahlungsweise.Location = new System.Drawing.Point(310, 22);
			this.Zahlungsweise.Name = "Zahlungsweise";
			this.Zahlungsweise.Size = new System.Drawing.Size(84, 21);
			this.Zahlungsweise.TabIndex = 9;
			// 
			// Label7
			// 
			this.Label7.BackColor = System.Drawing.Color.Transparent;
			this.Label7.Location = new System.Drawing.Point(310, 6);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(80, 14);
			this.Label7.TabIndex = 14;
			this.Label7.Text = "Zahlungsweise";
			// 
			// Tilgung
			// 
			this.Tilgung.EmptyStringValue = double.NaN;
			this.Tilgung.ErrorProvider = this.ErrorProvider1;
			this.Tilgung.Location = new System.Drawing.Point(222, 22);
			this.Tilgung.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Tilgung.MaxExclusive = false;
			this.Tilgung.MaxValue = 1.7976931348623157E+308;
			this.Tilgung.MinExclusive = false;
			this.Tilgung.MinValue = -1.7976931348623157E+308;
			this.Tilgung.Name = "Tilgung";
			this.Tilgung.Size = new System.Drawing.Size(84, 20);
			this.Tilgung.TabIndex = 6;
			this.Tilgung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label5
			// 
			this.Label5.BackColor = System.Drawing.Color.Transparent;
			this.Label5.Location = new System.Drawing.Point(224, 6);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(70, 14);
			this.Label5.TabIndex = 27;
			this.Label5.Text = "Tilgung";
			// 
			// FlexZins
			// 
			this.FlexZins.AutoSize = true;
			this.FlexZins.BackColor = System.Drawing.Color.Transparent;
			this.FlexZins.Location = new System.Drawing.Point(394, 6);
			this.FlexZins.Name = "FlexZins";
			this.FlexZins.Size = new System.Drawing.Size(337, 40);
			this.FlexZins.TabIndex = 37;
			// 
			// Duration
			// 
			this.Duration.BackColor = System.Drawing.Color.Transparent;
			this.Duration.Location = new System.Drawing.Point(1, 1);
			this.Duration.Name = "Duration";
			this.Duration.Size = new System.Drawing.Size(220, 43);
			this.Duration.TabIndex = 38;
			// 
			// Panel1
			// 
			this.Panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Panel1.Location = new System.Drawing.Point(0, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(753, 45);
			this.Panel1.TabIndex = 39;
			// 
			// FormTilgung
			// 
			this.BackColor = System.Drawing.Color.WhiteSmoke;
			this.Controls.Add(this.Duration);
			this.Controls.Add(this.FlexZins);
			this.Controls.Add(this.Label5);
			this.Controls.Add(this.Tilgung);
			this.Controls.Add(this.Label7);
			this.Controls.Add(this.Zahlungsweise);
			this.Controls.Add(this.Panel1);
			this.Name = "FormTilgung";
			this.Size = new System.Drawing.Size(753, 45);
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Alle Texte auf Landessprache setzen
		/// </summary>
		public void OnCultureChanged() {
			Evdavik.ILocalizeString texter 	= Evdavik.Services._CentralServices.Translator(Central.Instance);
			Label7.Text						= texter["VC.Zahlungsweise"];
			Label5.Text						= texter["VC.Tilgung"];
			// Replaces the fixed "Tilgung bis" caption set in the constructor with the translated
			// text.
			Duration.Text					= texter["VC.TilgungBis"];
		}

		#region IPhaseControl Members

		/// <summary/>
		public void SetErrorProvider(ErrorProvider ep) {
			FlexZins.SetErrorProvider(ep);
			Tilgung.ErrorProvider = ep;
		}

		/// <summary/>
		public void SetStart(DateTime start) {
			// Gives the duration control its start date, so the phase end can be measured from the
			// start of the phase.
			Duration.StartReference = start;
		}

		#endregion

		
		private void Tilgung_TextChanged(object sender, EventArgs e) {
			// Edits made before a phase is assigned are kept only in the box and are not stored.
			if (m_phase != null) {
				double value;
				Tilgung.GetDoubleValue(out value);
				m_phase.tilgungsbetrag = value;
			}
		}

		private void Zahlungsweise_SelectedIndexChanged(object sender, EventArgs e) {
			if (m_phase != null) {
				m_phase.PeriodInMonths = Zahlungsweise.PeriodInMonths;
			}
		}
	}
}
