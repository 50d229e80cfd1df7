/*
 * Edits an annuity loan phase. The duration control, payment-frequency box and nominal-rate box
 * each write their value straight into the bound PhaseAnnuitaet when they change, and the Phase
 * setter fills those controls from a phase. The handlers leave the phase alone until one is bound,
 * so Phase must be set before edits take effect.
 */
using norlebex.Divers;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Services;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel {
	public class FormAnnuitaet : UserControl, IPhaseControl, Evdavik.ICultureChanged {
		internal DurationControl Duration;
		internal ErrorProvider ErrorProvider1;
		internal Label Label1;
		internal Label Label7;
		internal Label Label8;
		internal PercentBox Nominalzins;
		internal Panel Panel1;
		internal ToolTip ToolTip1;
		internal ZahlungsweiseBox Zahlungsweise;
		private IContainer components;

	    protected PhaseAnnuitaet m_phase;

	    public FormAnnuitaet() {
			this.InitializeComponent();
			ResourceCulture.Handle(this);
			this.Duration.Text = "Annuität bis";
			this.Duration.DurationChanged += Duration_DurationChanged;
			Nominalzins.TextChanged += Nominalzins_TextChanged;
			Zahlungsweise.SelectedIndexChanged += Zahlungsweise_SelectedIndexChanged;
		}

		public event DurationChangedEventHandler DurationChanged;

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Copies the new span into the phase's TotalLength, then raises DurationChanged with the
		/// phase, which is null if no phase is bound.
		/// </summary>
		private void Duration_DurationChanged() {
			if (m_phase != null) {
				m_phase.TotalLength = Duration.Span;
			}
		    DurationChanged?.Invoke(m_phase);
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.Zahlungsweise = new KreditSpiegel.ZahlungsweiseBox();
			this.Label7 = new System.Windows.Forms.Label();
			this.Label8 = new System.Windows.Forms.Label();
			this.Nominalzins = new Evdavik.BaseCtrl.PercentBox();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.Label1 = new System.Windows.Forms.Label();
			this.Duration = new norlebex.Divers.DurationControl();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// Zahlungsweise
			// 
			this.Zahlungsweise.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Zahlungsweise.Location = new System.Drawing.Point(222, 22);
			this.Zahlungsweise.Name = "Zahlungsweise";
			this.Zahlungsweise.Size = new System.Drawing.Size(84, 21);
			this.Zahlungsweise.TabIndex = 6;
			// 
			// Label7
			// 
			this.Label7.BackColor = System.Drawing.Color.Transparent;
			this.Label7.Location = new System.Drawing.Point(222, 6);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(82, 16);
			this.Label7.TabIndex = 14;
			this.Label7.Text = "Zahlungsweise";
			// 
			// Label8
			// 
			this.Label8.BackColor = System.Drawing.Color.Transparent;
			this.Label8.Location = new System.Drawing.Point(308, 6);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(68, 16);
			this.Label8.TabIndex = 16;
			this.Label8.Text = "Nominalzins";
			// 
			// Nominalzins
			// 
			this.Nominalzins.ErrorProvider = this.ErrorProvider1;
			this.Nominalzins.Location = new System.Drawing.Point(308, 22);
			this.Nominalzins.MaxValue = double.MaxValue;
			this.Nominalzins.MinValue = 0D;
			this.Nominalzins.Name = "Nominalzins";
			this.Nominalzins.Size = new System.Drawing.Size(52, 20);
			this.Nominalzins.TabIndex = 7;
			this.Nominalzins.Text = "";
			this.Nominalzins.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(362, 26);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(12, 16);
			this.Label1.TabIndex = 17;
			this.Label1.Text = "%";
			// 
			// Duration
			// 
			this.Duration.BackColor = System.Drawing.Color.Transparent;
			this.Duration.Location = new System.Drawing.Point(1, 1);
			this.Duration.Name = "Duration";
			this.Duration.Size = new System.Drawing.Size(220, 43);
			this.Duration.TabIndex = 18;
			// 
			// Panel1
			// 
			this.Panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(380, 45);
			this.Panel1.TabIndex = 19;
			// 
			// FormAnnuitaet
			// 
			this.BackColor = System.Drawing.Color.OldLace;
			this.Controls.Add(this.Duration);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.Label8);
			this.Controls.Add(this.Nominalzins);
			this.Controls.Add(this.Label7);
			this.Controls.Add(this.Zahlungsweise);
			this.Controls.Add(this.Panel1);
			this.Name = "FormAnnuitaet";
			this.Size = new System.Drawing.Size(380, 45);
			this.ResumeLayout(false);

		}

		private void Nominalzins_TextChanged(object sender, System.EventArgs e) {
			if (m_phase != null) {
				double v;
				// Runs on every text change, so the phase's fixed rate follows the text as it is
				// typed rather than only after validation.
				Nominalzins.GetPercentValue(out v);
				m_phase.Zinssatz.Festzins = v;
			}
		}

		public void OnCultureChanged() {
			ILocalizeString strings = _CentralServices.Translator(Central.Instance);
			Label7.Text = strings["VC.Zahlungsweise"];
			Label8.Text = strings["VC.Nominalzins"];
		}

		public void SetErrorProvider(ErrorProvider ep) {
			Nominalzins.ErrorProvider = ep;
		}

		public void SetStart(DateTime start) {
			this.Duration.StartReference = start;
		}

		private void Zahlungsweise_SelectedIndexChanged(object sender, System.EventArgs e) {
			if (m_phase != null) {
				m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
			}
		}

        public KreditPhase Phase {
          get {
	        // Reloads PeriodInMonths from the box before returning, so the caller gets the current
	        // selection; a phase must already be bound.
	        m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
            return m_phase;
          }
	      set {
	        // The cast throws for any KreditPhase that is not a PhaseAnnuitaet. m_phase is
	        // assigned before the controls are filled, so any change events raised while filling
	        // them write into this phase.
	        m_phase = (PhaseAnnuitaet)value;
	        this.Duration.Span = m_phase.TotalLength;
	        this.Zahlungsweise.PeriodInMonths = m_phase.PeriodInMonths;
	        this.Nominalzins.SetPercentValue(m_phase.Zinssatz.Festzins);
		    }
	    }
	}
}
