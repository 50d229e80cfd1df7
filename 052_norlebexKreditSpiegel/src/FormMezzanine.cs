/*
 * Edits a PhaseMezzanine through a row of input controls. Assigning Phase copies the phase's
 * length, rollup and cash-coupon rate definitions, payment period, interest-payment flag and debt
 * share into the controls. Each control's change handler then writes its value back into that same
 * phase object. The handlers skip the write while no phase is assigned. Duration changes are also
 * passed on through the DurationChanged event, and OnCultureChanged re-translates the static
 * captions.
 */
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel
{
    public class FormMezzanine : System.Windows.Forms.UserControl, IPhaseControl, Evdavik.ICultureChanged
	{
		private norlebex.Divers.DurationControl Duration;
		private System.Windows.Forms.ErrorProvider ErrorProvider1;
		private norlebex.Divers.FlexZinsControl FlexCoupon;
		private norlebex.Divers.FlexZinsControl FlexZins;
		private Evdavik.BaseCtrl.PercentBox Fremdkapitalanteil;
		private System.Windows.Forms.Label Label1;
		private System.Windows.Forms.Label Label14;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label Label7;
		private System.Windows.Forms.Panel Panel1;
		private System.Windows.Forms.RadioButton RadioEnde;
		private System.Windows.Forms.RadioButton RadioPeriode;
		private norlebex.KreditSpiegel.ZahlungsweiseBox Zahlungsweise;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
		/// <summary>
		/// Holds the phase being edited; every handler writes into this object, and it stays null
		/// until Phase is set.
		/// </summary>
		protected PhaseMezzanine m_phase;
		public FormMezzanine()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			Evdavik.Basics.ResourceCulture.Handle(this);
			Duration.Text = "Tilgungsfrei bis";
			FlexZins.Text = "Rollup-Zins";
			FlexCoupon.Text = "Cash-Coupon Zins";

			Duration.DurationChanged += new norlebex.Divers.DurationControl.DurationChangedEventHandler(Duration_DurationChanged);
			RadioEnde.CheckedChanged += new EventHandler(RadioEnde_CheckedChanged);
			// Both radio buttons share one handler, which stores RadioPeriode.Checked as
			// Zinszahlung, so "je Periode" means true and "am Ende" means false.
			RadioPeriode.CheckedChanged += new EventHandler(RadioEnde_CheckedChanged);
			Zahlungsweise.SelectedIndexChanged += new EventHandler(Zahlungsweise_SelectedIndexChanged);
			Fremdkapitalanteil.TextChanged += new System.EventHandler(this.Fremdkapitalanteil_TextChanged);
			}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public KreditPhase Phase { 
			get { return m_phase; }
			// The cast throws if the value is not a PhaseMezzanine, and a null value fails on the
			// next line; m_phase is assigned first so that any change events the controls raise
			// write the same values back into this phase.
			set { m_phase = (PhaseMezzanine)value; 
				Duration.Span = m_phase.TotalLength;
				FlexZins.Definition = m_phase.Zinssatz;
				FlexCoupon.Definition =  m_phase.CashCoupon;
				Zahlungsweise.PeriodInMonths = m_phase.PeriodInMonths;

				RadioEnde.Checked = !m_phase.Zinszahlung;
				RadioPeriode.Checked = m_phase.Zinszahlung;

				Fremdkapitalanteil.SetDoubleValue(m_phase.fremdkapitalanteil);
				
			}
		}
		
		public void SetStart(System.DateTime start) {
			Duration.StartReference = start;
		}

		/// <summary>
		/// Only the two rate controls get this provider; Fremdkapitalanteil keeps ErrorProvider1
		/// from the designer.
		/// </summary>
		public void SetErrorProvider(ErrorProvider ep) {
			FlexZins.SetErrorProvider(ep);
			FlexCoupon.SetErrorProvider(ep);
		}
		
		/// <summary>
		/// The Duration, FlexZins and FlexCoupon captions are set once in the constructor and are
		/// not re-translated here.
		/// </summary>
		public void OnCultureChanged() {
			Evdavik.ICentralServiceProvider l_cs = Evdavik.Central.Instance;
			Evdavik.ILocalizeString l_l = Evdavik.Services._CentralServices.Translator(l_cs);
			Label7.Text = l_l["VC.Zinsberechnung"];
			RadioEnde.Text = l_l["VC.AmEnde"];
			RadioPeriode.Text = l_l["VC.JePeriode"];
			Label1.Text = l_l["VC.Zahlungsweise"];
			Label2.Text = l_l["VC.Fremdkapitalanteil"];
		}

		public event DurationChangedEventHandler DurationChanged;
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.FlexZins = new norlebex.Divers.FlexZinsControl();
			this.Duration = new norlebex.Divers.DurationControl();
			this.Label7 = new System.Windows.Forms.Label();
			this.Zahlungsweise = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.RadioEnde = new System.Windows.Forms.RadioButton();
			this.RadioPeriode = new System.Windows.Forms.RadioButton();
			this.Label1 = new System.Windows.Forms.Label();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.Label14 = new System.Windows.Forms.Label();
			this.Fremdkapitalanteil = new Evdavik.BaseCtrl.PercentBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.FlexCoupon = new norlebex.Divers.FlexZinsControl();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			this.Panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			this.ErrorProvider1.DataMember = "";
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
			// Label7
			// 
			this.Label7.BackColor = System.Drawing.Color.Transparent;
			this.Label7.Location = new System.Drawing.Point(220, 1);
			this.Label7.Name = "Label7";
			this.Label7.Size = new System.Drawing.Size(88, 14);
			this.Label7.TabIndex = 40;
			this.Label7.Text = "Zinsberechnung";
			// 
			// Zahlungsweise
			// 
			this.Zahlungsweise.DropDownStyle =  System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Zahlungsweise.Items.AddRange(new object[] {
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich"});
			this.Zahlungsweise.Location = new System.Drawing.Point(310, 22);
			this.Zahlungsweise.Name = "Zahlungsweise";
			this.Zahlungsweise.Size = new System.Drawing.Size(84, 21);
			this.Zahlungsweise.TabIndex = 39;
			// 
			// RadioEnde
			// 
			this.RadioEnde.Location = new System.Drawing.Point(230, 14);
			this.RadioEnde.Name = "RadioEnde";
			this.RadioEnde.Size = new System.Drawing.Size(72, 14);
			this.RadioEnde.TabIndex = 41;
			this.RadioEnde.Text = "am Ende";
			// 
			// RadioPeriode
			// 
			this.RadioPeriode.Location = new System.Drawing.Point(230, 28);
			this.RadioPeriode.Name = "RadioPeriode";
			this.RadioPeriode.Size = new System.Drawing.Size(74, 16);
			this.RadioPeriode.TabIndex = 42;
			this.RadioPeriode.Text = "je Periode";
			this.RadioPeriode.TextAlign =  System.Drawing.ContentAlignment.BottomLeft;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(310, 6);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(80, 14);
			this.Label1.TabIndex = 43;
			this.Label1.Text = "Zahlungsweise";
			// 
			// Panel1
			// 
			this.Panel1.Controls.Add(this.Label14);
			this.Panel1.Controls.Add(this.Fremdkapitalanteil);
			this.Panel1.Controls.Add(this.Label2);
			this.Panel1.Controls.Add(this.FlexCoupon);
			this.Panel1.Dock =  System.Windows.Forms.DockStyle.Fill;
			this.Panel1.Location = new System.Drawing.Point(0, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(790, 86);
			this.Panel1.TabIndex = 44;
			// 
			// Label14
			// 
			this.Label14.Location = new System.Drawing.Point(284, 66);
			this.Label14.Name = "Label14";
			this.Label14.Size = new System.Drawing.Size(16, 14);
			this.Label14.TabIndex = 44;
			this.Label14.Text = "%";
			// 
			// Fremdkapitalanteil
			// 
			this.Fremdkapitalanteil.EmptyStringValue =  double.NaN;
			this.Fremdkapitalanteil.ErrorProvider =  this.ErrorProvider1;
			this.Fremdkapitalanteil.Location = new System.Drawing.Point(226, 64);
			this.Fremdkapitalanteil.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Fremdkapitalanteil.MaxExclusive = false;
			this.Fremdkapitalanteil.MaxValue = 100;
			this.Fremdkapitalanteil.MinExclusive = false;
			this.Fremdkapitalanteil.MinValue = 0;
			this.Fremdkapitalanteil.Name = "Fremdkapitalanteil";
			this.Fremdkapitalanteil.Size = new System.Drawing.Size(56, 20);
			this.Fremdkapitalanteil.TabIndex = 43;
			this.Fremdkapitalanteil.TextAlign =  System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(224, 48);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(100, 12);
			this.Label2.TabIndex = 39;
			this.Label2.Text = "Fremdkapitalanteil";
			// 
			// FlexCoupon
			// 
			this.FlexCoupon.AutoSize = true;
			this.FlexCoupon.BackColor = System.Drawing.Color.Transparent;
			this.FlexCoupon.Location = new System.Drawing.Point(394, 46);
			this.FlexCoupon.Name = "FlexCoupon";
			this.FlexCoupon.Size = new System.Drawing.Size(337, 40);
			this.FlexCoupon.TabIndex = 38;
			// 
			// FormMezzanine
			// 
			this.BackColor = System.Drawing.Color.PapayaWhip;
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.RadioPeriode);
			this.Controls.Add(this.RadioEnde);
			this.Controls.Add(this.Label7);
			this.Controls.Add(this.Zahlungsweise);
			this.Controls.Add(this.Duration);
			this.Controls.Add(this.FlexZins);
			this.Controls.Add(this.Panel1);
			this.Name = "FormMezzanine";
			this.Size = new System.Drawing.Size(790, 86);
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			this.Panel1.ResumeLayout(false);
			this.Panel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// The event is raised even with no phase assigned, and then subscribers receive null.
		/// </summary>
		private void Duration_DurationChanged() {
			if(m_phase != null) m_phase.TotalLength = Duration.Span;
			DurationChanged?.Invoke(m_phase);
			}
		private void RadioEnde_CheckedChanged(object sender, System.EventArgs e) {
			if(m_phase != null) m_phase.Zinszahlung = RadioPeriode.Checked;
			}
		private void Zahlungsweise_SelectedIndexChanged(object sender, System.EventArgs e) {
			if(m_phase != null) m_phase.PeriodInMonths = Zahlungsweise.PeriodInMonths;
			}
	private void Fremdkapitalanteil_TextChanged(object sender, System.EventArgs e)
	{
		if(m_phase != null) {
			// The box accepts 0 to 100 inclusive and has NaN as its empty-string value; the return
			// of GetDoubleValue is ignored and f is stored as given.
			Fremdkapitalanteil.GetDoubleValue(out double f);
			m_phase.fremdkapitalanteil = f;
		}
	}
}}
