/*
 * Edits an overdraft (Dispo) loan phase: its payment frequency, its nominal and overdraft rate
 * definitions, and its weight Gewicht. Frequency and weight changes are written back through event
 * handlers, while the two rate controls receive the phase's ZinsDefinition objects directly.
 * Setting Phase also computes a suggested rate and shows it in the Vorschlag label. That rate is
 * the highest effective rate across all Dispo loans in two document inventories.
 */
using norlebex.Divers;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel {
	public class FormDispo : UserControl, IPhaseControl, Evdavik.ICultureChanged {
        private System.ComponentModel.IContainer components;
		protected IDocument doc;
		protected PhaseDispo m_phase;
		protected FlexZinsControl Ueberziehungszins;
		protected Label Vorschlag;
		protected ZahlungsweiseBox Zahlungsweise;
		protected System.Windows.Forms.Label Label1;
		protected System.Windows.Forms.Label Label2;
		protected System.Windows.Forms.Label Label7;
		protected FlexZinsControl NominalZins;
		protected Panel Panel1;
		protected DoubleBox Gewichtung;
		internal ErrorProvider errorProvider1;

		public FormDispo(IDocument doc) {
			this.InitializeComponent();
			ResourceCulture.Handle(this);
			this.NominalZins.Text = "Nominalzins";
			this.Ueberziehungszins.Text = "Überziehung";
			this.doc = doc;
			this.Zahlungsweise.SelectedIndexChanged += this.Zahlungsweise_SelectedIndexChanged;
			Gewichtung.ValueValidated += Gewichtung_ValueValidated;
		}

		public event DurationChangedEventHandler DurationChanged;

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Writes the validated value into the bound phase; because of EmptyStringValue, empty text
		/// arrives here as NaN.
		/// </summary>
		private void Gewichtung_ValueValidated(double newvalue) {
			m_phase.Gewicht = newvalue;
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			this.Zahlungsweise = new KreditSpiegel.ZahlungsweiseBox();
			this.Label7 = new System.Windows.Forms.Label();
			this.NominalZins = new norlebex.Divers.FlexZinsControl();
			this.Ueberziehungszins = new norlebex.Divers.FlexZinsControl();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.Label2 = new System.Windows.Forms.Label();
			this.Gewichtung = new Evdavik.BaseCtrl.DoubleBox();
			this.Label1 = new System.Windows.Forms.Label();
			this.Vorschlag = new System.Windows.Forms.Label();
			this.Panel1.SuspendLayout();
			this.SuspendLayout();
			this.components = new System.ComponentModel.Container();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
			this.errorProvider1.ContainerControl = this;
			// 
			// Zahlungsweise
			// 
			this.Zahlungsweise.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Zahlungsweise.Items.AddRange(new object[] {
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich"});
			this.Zahlungsweise.Location = new System.Drawing.Point(82, 18);
			this.Zahlungsweise.Name = "Zahlungsweise";
			this.Zahlungsweise.Size = new System.Drawing.Size(102, 21);
			this.Zahlungsweise.TabIndex = 9;
			// 
			// Label7
			// 
			this.Label7.BackColor = System.Drawing.Color.Transparent;
			this.Label7.Location = new System.Drawing.Point(82, 2);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(100, 14);
			this.Label7.TabIndex = 14;
			this.Label7.Text = "Zahlungsweise";
			// 
			// NominalZins
			// 
			this.NominalZins.AutoSize = true;
			this.NominalZins.BackColor = System.Drawing.Color.Transparent;
			this.NominalZins.Location = new System.Drawing.Point(186, 2);
			this.NominalZins.Name = "NominalZins";
			this.NominalZins.Size = new System.Drawing.Size(337, 40);
			this.NominalZins.TabIndex = 37;
			// 
			// Ueberziehungszins
			// 
			this.Ueberziehungszins.AutoSize = true;
			this.Ueberziehungszins.BackColor = System.Drawing.Color.Transparent;
			this.Ueberziehungszins.Location = new System.Drawing.Point(186, 40);
			this.Ueberziehungszins.Name = "Ueberziehungszins";
			this.Ueberziehungszins.Size = new System.Drawing.Size(337, 40);
			this.Ueberziehungszins.TabIndex = 38;
			// 
			// Panel1
			// 
			this.Panel1.Controls.Add(this.Label2);
			this.Panel1.Controls.Add(this.Gewichtung);
			this.Panel1.Controls.Add(this.Label1);
			this.Panel1.Controls.Add(this.Vorschlag);
			this.Panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Panel1.Location = new System.Drawing.Point(0, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(535, 78);
			this.Panel1.TabIndex = 39;
			// 
			// Label2
			// 
			this.Label2.AutoSize = true;
			this.Label2.Location = new System.Drawing.Point(61, 20);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(13, 13);
			this.Label2.TabIndex = 41;
			this.Label2.Text = "€";
			// 
			// Gewichtung
			// 
			this.Gewichtung.EmptyStringValue = double.NaN;
			this.Gewichtung.ErrorProvider = this.errorProvider1;
			this.Gewichtung.Location = new System.Drawing.Point(8, 17);
			this.Gewichtung.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Gewichtung.MaxExclusive = false;
			this.Gewichtung.MaxValue = double.MaxValue;
			this.Gewichtung.MinExclusive = false;
			this.Gewichtung.MinValue = double.MinValue;
			this.Gewichtung.Name = "Gewichtung";
			this.Gewichtung.Size = new System.Drawing.Size(52, 20);
			this.Gewichtung.TabIndex = 40;
			this.Gewichtung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label1
			// 
			this.Label1.AutoSize = true;
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(8, 2);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(61, 13);
			this.Label1.TabIndex = 15;
			this.Label1.Text = "Aushaftung";
			// 
			// Vorschlag
			// 
			this.Vorschlag.Location = new System.Drawing.Point(8, 56);
			this.Vorschlag.Name = "Vorschlag";
			this.Vorschlag.Size = new System.Drawing.Size(168, 16);
			this.Vorschlag.TabIndex = 0;
			// 
			// FormDispo
			// 
			this.BackColor = System.Drawing.Color.PaleGoldenrod;
			this.Controls.Add(this.Ueberziehungszins);
			this.Controls.Add(this.NominalZins);
			this.Controls.Add(this.Label7);
			this.Controls.Add(this.Zahlungsweise);
			this.Controls.Add(this.Panel1);
			this.Name = "FormDispo";
			this.Size = new System.Drawing.Size(535, 78);
			this.Panel1.ResumeLayout(false);
			this.Panel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		public void OnCultureChanged() {
			ILocalizeString strings = _CentralServices.Translator(Central.Instance);
			this.NominalZins.Text = strings["VC.Nominalzins"];
			this.Ueberziehungszins.Text = strings["VC.Ueberziehung"];
			this.Label7.Text = strings["VC.Zahlungsweise"];
			this.Label1.Text = strings["VC.Aushaftung"];
		}

		/// <summary>
		/// Only the two rate controls get the shared provider; Gewichtung keeps its own
		/// errorProvider1.
		/// </summary>
		public void SetErrorProvider(ErrorProvider ep) {
			this.Ueberziehungszins.SetErrorProvider(ep);
			this.NominalZins.SetErrorProvider(ep);
		}

		/// <summary>
		/// Does nothing; the start date has no effect on this view.
		/// </summary>
		public void SetStart(DateTime start) {
		}

		/// <summary>
		/// Gives the effective rate of a definition: the fixed rate if it is fixed, otherwise the
		/// risk factor's expected value at 0, scaled by Factor, plus marge. For example, an
		/// expected value of 2.0 with Factor 1 and marge 0.5 gives 2.5.
		/// </summary>
		protected double VarZins(Risikofaktor.Faktoreninventar rf, ZinsDefinition z) {
			if (z.IsFixZins()) {
				return z.Festzins;
			}
			return (rf[z.Varzins].Erwartungswert(0) * z.Factor) + z.marge;
		}

		private void Zahlungsweise_SelectedIndexChanged(object sender, System.EventArgs e) {
			if (m_phase != null) {
				m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
			}
		}

        public KreditPhase Phase {
          get {
	        m_phase.PeriodInMonths = this.Zahlungsweise.PeriodInMonths;
            return m_phase;
          }
	      set {
	        m_phase = (PhaseDispo)value;
	        this.Zahlungsweise.PeriodInMonths = m_phase.PeriodInMonths;
	        this.Ueberziehungszins.Definition = m_phase.uezins;
	        this.NominalZins.Definition = m_phase.zins;
	        this.Gewichtung.SetDoubleValue(m_phase.Gewicht);
			// m starts at 0, so the suggestion is never below 0 and stays 0 when neither inventory
			// exists or holds any Dispo loans.
			double m = 0D;
			Kreditinventar ki = doc.Get<Kreditinventar>(KS.Kredite);
			Risikofaktor.Faktoreninventar rf = _RFExtensionMember.RisikofaktorenInventar(doc);
			if (ki != null) {
				foreach (BaseKredit k in ki.DispoKredite.kredite) {
					// Only the first phase of each Dispo loan is read, and it must be a PhaseDispo
					// or the cast throws.
					PhaseDispo p = (PhaseDispo)k.Phasen[0];
					m = Math.Max(Math.Max(m, this.VarZins(rf, p.Zinssatz)), this.VarZins(rf, p.uezins));
				}
			}
			// The same running maximum continues over a second inventory stored under this key, so
			// the suggestion covers loans from both.
			ki = (Kreditinventar)this.doc["RatNav.Kreditspiegel"];
			if (ki != null) {
				foreach (BaseKredit k in ki.DispoKredite.kredite) {
					PhaseDispo p = (PhaseDispo)k.Phasen[0];
					m = Math.Max(Math.Max(m, this.VarZins(rf, p.Zinssatz)), this.VarZins(rf, p.uezins));
				}
			}
			this.Vorschlag.Text = string.Format(_CentralServices.Translator(Central.Instance)["VC.FormatVorschlag"], m);
		    }
	    }
	}

}
