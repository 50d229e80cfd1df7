/*
 * Lets the user edit a Swaption: the Definition sub-control holds the instrument, and two
 * identical groups of inputs edit its two legs. The Erträge group (KalenderBox, PeriodBox,
 * FlexZins, InAreasFixing) maps to the properties without suffix, and the Zahlungen group (the
 * controls ending in 2) maps to the Out properties. The change handlers write each edit straight
 * into m_Swap, which only the instrument property assigns. So instrument must be set before the
 * user edits anything, and reading instrument copies the rate definitions and periods back in.
 */
using norlebex.Divers;
using norlebex.KreditSpiegel.Properties;
// using apm.boctrl;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Formatting;

namespace norlebex.KreditSpiegel {
	/// <summary>
	/// Swaption-Dialog
	/// </summary>
	public class FormSwaption : UserControl, IInstrumentControl, ICultureChanged {
		/// <summary/>
		protected Swaption m_Swap;

		private DoubleBox Preis;						// Preis
		private ComboBox KalenderBox;					// Kalender
		private ComboBox KalenderBox2;
		private Label Label1;							// Preis
		private Button ButtonDelete;					// Entfernen
		private Label Label8;							// Kalender
		private Label Label11;							// Zahlungsintervall
		private Label currency;							// €
		private GroupBox ErtraegeBox;					// Erträge
		private FlexZinsControl FlexZins;				// Flexible Zinskalkulation
		private Label Label2;							// Zahlungsintervall
		private Label Label3;							// Kalender
		/// <summary>
		/// Payment interval for the Zahlungen leg; PeriodBox is the same for the Erträge leg.
		/// </summary>
		private ZahlungsweiseBox PeriodBox2;
		private FlexZinsControl FlexZins2;
		private GroupBox ZahlungenBox;					// Zahlungen
		private ZahlungsweiseBox PeriodBox;
		private SwapDefControl1 Definition;
		internal ErrorProvider errorProvider1;
		private CheckBox InAreasFixing;
		private CheckBox InAreasFixing2;
		private System.ComponentModel.IContainer components;

		/// <summary/>
		public FormSwaption() {
			InitializeComponent();
			ResourceCulture.Handle(this);
			// All handlers are hooked up after InitializeComponent, so the designer's initial
			// settings do not reach m_Swap.
			ButtonDelete.Click += ButtonDelete_Click;
			InAreasFixing.CheckedChanged += InAreasFixing_CheckedChanged;
			InAreasFixing2.CheckedChanged += InAreasFixing2_CheckedChanged;
			KalenderBox.SelectedIndexChanged += KalenderBox_SelectedIndexChanged;
			KalenderBox2.SelectedIndexChanged += KalenderBox2_SelectedIndexChanged;
			PeriodBox.SelectedIndexChanged += PeriodBox_SelectedIndexChanged;
			PeriodBox2.SelectedIndexChanged += PeriodBox2_SelectedIndexChanged;
			Preis.TextChanged += Preis_TextChanged;
		}

		private void ButtonDelete_Click(object sender, EventArgs e) {
			// The control removes nothing itself; it only passes the delete request on to the
			// instrument held by Definition.
			Definition.Instrument.OnDeleteRequested();
		}

		#region IControl Members

		/// <summary/>
		public Control Control() {
			return this;
		}

		#endregion

		/// <summary>
		/// Aufräumen.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InAreasFixing_CheckedChanged(object sender, EventArgs e) {
			// The Erträge checkbox feeds InAreasFixingAbfluss, not a property named like the
			// Zahlungen one.
			m_Swap.InAreasFixingAbfluss = InAreasFixing.Checked;
		}

		private void InAreasFixing2_CheckedChanged(object sender, EventArgs e) {
			m_Swap.InAreasFixingOut = InAreasFixing2.Checked;
		}

		#region Vom Designer generierter Code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.ErtraegeBox = new System.Windows.Forms.GroupBox();
			this.InAreasFixing = new System.Windows.Forms.CheckBox();
			this.FlexZins = new norlebex.Divers.FlexZinsControl();
			this.Label11 = new System.Windows.Forms.Label();
			this.PeriodBox = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.Label8 = new System.Windows.Forms.Label();
			this.KalenderBox = new System.Windows.Forms.ComboBox();
			this.currency = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.Preis = new Evdavik.BaseCtrl.DoubleBox();
			this.Definition = new norlebex.KreditSpiegel.SwapDefControl1();
			this.ZahlungenBox = new System.Windows.Forms.GroupBox();
			this.InAreasFixing2 = new System.Windows.Forms.CheckBox();
			this.FlexZins2 = new norlebex.Divers.FlexZinsControl();
			this.Label2 = new System.Windows.Forms.Label();
			this.PeriodBox2 = new norlebex.KreditSpiegel.ZahlungsweiseBox();
			this.Label3 = new System.Windows.Forms.Label();
			this.KalenderBox2 = new System.Windows.Forms.ComboBox();
			this.ErtraegeBox.SuspendLayout();
			this.ZahlungenBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// errorProvider1
			// 
			this.components = new System.ComponentModel.Container();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
			this.errorProvider1.ContainerControl = this;
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.Image = global::norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
			this.ButtonDelete.Location = new System.Drawing.Point(734, 10);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
			this.ButtonDelete.TabIndex = 30;
			// 
			// ErtraegeBox
			// 
			this.ErtraegeBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.ErtraegeBox.Controls.Add(this.InAreasFixing);
			this.ErtraegeBox.Controls.Add(this.FlexZins);
			this.ErtraegeBox.Controls.Add(this.Label11);
			this.ErtraegeBox.Controls.Add(this.PeriodBox);
			this.ErtraegeBox.Controls.Add(this.Label8);
			this.ErtraegeBox.Controls.Add(this.KalenderBox);
			this.ErtraegeBox.Location = new System.Drawing.Point(178, 48);
			this.ErtraegeBox.Name = "ErtraegeBox";
			this.ErtraegeBox.Size = new System.Drawing.Size(659, 60);
			this.ErtraegeBox.TabIndex = 42;
			this.ErtraegeBox.TabStop = false;
			this.ErtraegeBox.Text = "Erträge";
			// 
			// InAreasFixing
			// 
			this.InAreasFixing.Location = new System.Drawing.Point(504, 14);
			this.InAreasFixing.Name = "InAreasFixing";
			this.InAreasFixing.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.InAreasFixing.Size = new System.Drawing.Size(114, 18);
			this.InAreasFixing.TabIndex = 33;
			this.InAreasFixing.Text = "in-Arrears Fixing";
			this.InAreasFixing.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.InAreasFixing.Visible = false;
			// 
			// FlexZins
			// 
			this.FlexZins.AutoSize = true;
			this.FlexZins.BackColor = System.Drawing.Color.Transparent;
			this.FlexZins.Location = new System.Drawing.Point(186, 14);
			this.FlexZins.Name = "FlexZins";
			this.FlexZins.Size = new System.Drawing.Size(337, 40);
			this.FlexZins.TabIndex = 38;
			this.FlexZins.TextString = "VC.Referenzzins";
			// 
			// Label11
			// 
			this.Label11.Location = new System.Drawing.Point(88, 14);
			this.Label11.Name = "Label11";
			this.Label11.Size = new System.Drawing.Size(92, 14);
			this.Label11.TabIndex = 36;
			this.Label11.Text = "Zahlungsintervall";
			// 
			// PeriodBox
			// 
			this.PeriodBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.PeriodBox.Items.AddRange(new object[] {
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich",
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich"});
			this.PeriodBox.Location = new System.Drawing.Point(88, 30);
			this.PeriodBox.Name = "PeriodBox";
			this.PeriodBox.Size = new System.Drawing.Size(96, 21);
			this.PeriodBox.TabIndex = 35;
			// 
			// Label8
			// 
			this.Label8.Location = new System.Drawing.Point(8, 14);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(72, 14);
			this.Label8.TabIndex = 34;
			this.Label8.Text = "Kalender";
			// 
			// KalenderBox
			// 
			this.KalenderBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KalenderBox.Items.AddRange(new object[] {
            "Act/Act",
            "Act/360",
            "Act/365",
            "30/360"});
			this.KalenderBox.Location = new System.Drawing.Point(8, 30);
			this.KalenderBox.Name = "KalenderBox";
			this.KalenderBox.Size = new System.Drawing.Size(78, 21);
			this.KalenderBox.TabIndex = 33;
			// 
			// currency
			// 
			this.currency.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.currency.Location = new System.Drawing.Point(82, 78);
			this.currency.Name = "currency";
			this.currency.Size = new System.Drawing.Size(28, 16);
			this.currency.TabIndex = 59;
			this.currency.Text = "EUR";
			// 
			// Label1
			// 
			this.Label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Label1.Location = new System.Drawing.Point(8, 58);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(70, 12);
			this.Label1.TabIndex = 58;
			this.Label1.Text = "Preis";
			// 
			// Preis
			// 
			this.Preis.EmptyStringValue = double.NaN;
			this.Preis.ErrorProvider = this.errorProvider1;
			this.Preis.Location = new System.Drawing.Point(8, 76);
			this.Preis.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Preis.MaxExclusive = false;
			this.Preis.MaxValue = 1.7976931348623157E+308;
			this.Preis.MinExclusive = false;
			this.Preis.MinValue = -1.7976931348623157E+308;
			this.Preis.Name = "Preis";
			this.Preis.Size = new System.Drawing.Size(70, 20);
			this.Preis.TabIndex = 57;
			this.Preis.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Definition
			// 
			this.Definition.kredit = null;
			this.Definition.Location = new System.Drawing.Point(0, 0);
			this.Definition.Name = "Definition";
			this.Definition.Size = new System.Drawing.Size(650, 42);
			this.Definition.TabIndex = 60;
			// 
			// ZahlungenBox
			// 
			this.ZahlungenBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.ZahlungenBox.Controls.Add(this.InAreasFixing2);
			this.ZahlungenBox.Controls.Add(this.FlexZins2);
			this.ZahlungenBox.Controls.Add(this.Label2);
			this.ZahlungenBox.Controls.Add(this.PeriodBox2);
			this.ZahlungenBox.Controls.Add(this.Label3);
			this.ZahlungenBox.Controls.Add(this.KalenderBox2);
			this.ZahlungenBox.Location = new System.Drawing.Point(178, 114);
			this.ZahlungenBox.Name = "ZahlungenBox";
			this.ZahlungenBox.Size = new System.Drawing.Size(659, 57);
			this.ZahlungenBox.TabIndex = 61;
			this.ZahlungenBox.TabStop = false;
			this.ZahlungenBox.Text = "Zahlungen";
			// 
			// InAreasFixing2
			// 
			this.InAreasFixing2.Location = new System.Drawing.Point(504, 14);
			this.InAreasFixing2.Name = "InAreasFixing2";
			this.InAreasFixing2.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.InAreasFixing2.Size = new System.Drawing.Size(114, 18);
			this.InAreasFixing2.TabIndex = 33;
			this.InAreasFixing2.Text = "in-Arrears Fixing";
			this.InAreasFixing2.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			this.InAreasFixing2.Visible = false;
			// 
			// FlexZins2
			// 
			this.FlexZins2.AutoSize = true;
			this.FlexZins2.BackColor = System.Drawing.Color.Transparent;
			this.FlexZins2.Location = new System.Drawing.Point(186, 14);
			this.FlexZins2.Name = "FlexZins2";
			this.FlexZins2.Size = new System.Drawing.Size(337, 40);
			this.FlexZins2.TabIndex = 38;
			this.FlexZins2.TextString = "VC.Referenzzins";
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(88, 14);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(92, 14);
			this.Label2.TabIndex = 36;
			this.Label2.Text = "Zahlungsintervall";
			// 
			// PeriodBox2
			// 
			this.PeriodBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.PeriodBox2.Items.AddRange(new object[] {
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich",
            "VC.Monatlich",
            "VC.Vierteljährlich",
            "VC.Halbjährlich",
            "VC.Jährlich"});
			this.PeriodBox2.Location = new System.Drawing.Point(88, 30);
			this.PeriodBox2.Name = "PeriodBox2";
			this.PeriodBox2.Size = new System.Drawing.Size(96, 21);
			this.PeriodBox2.TabIndex = 35;
			// 
			// Label3
			// 
			this.Label3.Location = new System.Drawing.Point(8, 14);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(72, 14);
			this.Label3.TabIndex = 34;
			this.Label3.Text = "Kalender";
			// 
			// KalenderBox2
			// 
			this.KalenderBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KalenderBox2.Items.AddRange(new object[] {
            "Act/Act",
            "Act/360",
            "Act/365",
            "30/360"});
			this.KalenderBox2.Location = new System.Drawing.Point(8, 30);
			this.KalenderBox2.Name = "KalenderBox2";
			this.KalenderBox2.Size = new System.Drawing.Size(78, 21);
			this.KalenderBox2.TabIndex = 33;
			// 
			// FormSwaption
			// 
			this.BackColor = System.Drawing.Color.LightBlue;
			this.Controls.Add(this.ZahlungenBox);
			this.Controls.Add(this.Definition);
			this.Controls.Add(this.currency);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.Preis);
			this.Controls.Add(this.ErtraegeBox);
			this.Controls.Add(this.ButtonDelete);
			this.Name = "FormSwaption";
			this.Size = new System.Drawing.Size(883, 177);
			this.ErtraegeBox.ResumeLayout(false);
			this.ErtraegeBox.PerformLayout();
			this.ZahlungenBox.ResumeLayout(false);
			this.ZahlungenBox.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void KalenderBox_SelectedIndexChanged(object sender, EventArgs e) {
			m_Swap.Kalender = (string)KalenderBox.SelectedItem;
		}

		private void KalenderBox2_SelectedIndexChanged(object sender, EventArgs e) {
			m_Swap.KalenderOut = (string)KalenderBox2.SelectedItem;
		}

		/// <summary>
		/// Texte auf Landessprache setzen
		/// </summary>
		public void OnCultureChanged() {
			// Each label is reset from the translator by key; the FlexZins controls are not
			// relabelled here.
			Evdavik.ILocalizeString texter = Evdavik.Services._CentralServices.Translator(Central.Instance);
			ErtraegeBox.Text				= texter["VC.Ertraege"];
			InAreasFixing.Text				= texter["VC.InArrearsFixing"];
			Label11.Text					= texter["VC.Zahlungsintervall"];
			Label8.Text						= texter["VC.Kalender"];
			Label1.Text						= texter["VC.Preis"];
			ZahlungenBox.Text				= texter["VC.Zahlungen"];
			InAreasFixing2.Text				= texter["VC.InArrearsFixing"];
			Label2.Text						= texter["VC.Zahlungsintervall"];
			Label3.Text						= texter["VC.Kalender"];
		}

		private void PeriodBox_SelectedIndexChanged(object sender, EventArgs e) {
			m_Swap.PeriodInMonths = PeriodBox.PeriodInMonths;
		}

		private void PeriodBox2_SelectedIndexChanged(object sender, EventArgs e) {
			m_Swap.PeriodInMonthsOut = PeriodBox2.PeriodInMonths;
		}

		private void Preis_TextChanged(object sender, EventArgs e) {
			double value;
			Preis.GetDoubleValue(out value);
			// Runs on every keystroke, so m_Swap.Preis follows the text as typed; the box treats
			// empty text as NaN.
			m_Swap.Preis = value;
		}

		#region IInstrumentControl Members

		/// <summary/>
		public BaseInstrument instrument {
			get {
				// Re-reads the instrument from Definition, so the result is the object Definition
				// currently holds.
				m_Swap = (Swaption)(object)Definition.Instrument;

				// The rate definitions have no change handler here, so they are copied back only
				// when the instrument is read.
				m_Swap.SwapZins = FlexZins.Definition;
				m_Swap.SwapZinsOut = FlexZins2.Definition;
				m_Swap.PeriodInMonths = PeriodBox.PeriodInMonths;
				m_Swap.PeriodInMonthsOut = PeriodBox2.PeriodInMonths;
				return m_Swap;
			}
			set {
				Definition.Instrument = (Swap)(object)value;
				// m_Swap is assigned before the controls are filled, so the change events fired
				// below write into the new instance rather than the old one.
				m_Swap = (Swaption)(object)value;

				FlexZins.Definition = m_Swap.SwapZins;
				FlexZins2.Definition = m_Swap.SwapZinsOut;
				// Setting SelectedItem fires KalenderBox_SelectedIndexChanged, which writes the
				// same string back into m_Swap.Kalender.
				KalenderBox.SelectedItem = m_Swap.Kalender;
				PeriodBox.PeriodInMonths = m_Swap.PeriodInMonths;
				InAreasFixing.Checked = m_Swap.InAreasFixingAbfluss;
				Preis.SetDoubleValue(m_Swap.Preis);
				KalenderBox2.SelectedItem = m_Swap.KalenderOut;
				PeriodBox2.PeriodInMonths = m_Swap.PeriodInMonthsOut;
				InAreasFixing2.Checked = m_Swap.InAreasFixingOut;
			}
		}

		/// <summary/>
		public BaseKredit Kredit {
			get { return Definition.kredit; }
			set { Definition.kredit = value; }
		}

		#endregion

		#region ISetErrorProvider Members

		/// <summary/>
		public void SetErrorProvider(System.Windows.Forms.ErrorProvider ep) {
			// Only Definition gets the external provider; Preis keeps reporting through
			// errorProvider1.
			Definition.SetErrorProvider(ep);
		}

		#endregion
	}
}
