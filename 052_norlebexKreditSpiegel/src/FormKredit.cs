/*
 * A WinForms user control that edits one credit (BaseKredit) and previews its payment schedule. It
 * holds header fields, one IPhaseControl per credit phase stacked in Panel1, two grids for credit
 * periods and balance periods, and optionally an embedded instrument editor. Assigning the kredit
 * property fills the fields and phase controls. Edits flow back into the credit through change
 * handlers, and most of them call UpdateZahlungsreihe, which rebuilds both tables from
 * Kreditphasen and ZinsParam. The counter m_set, raised by LockUpdate and lowered by UnlockUpdate,
 * suppresses rebuilds while fields are filled in bulk and keeps programmatic row writes from being
 * taken as user edits.
 */
using System;
using System.Data;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure;
using Evdavik.Formatting;
using Evdavik.Basics;
using norlebex;
using norlebex.Divers;
using norlebex.Risikofaktor;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Kreditkontrolle. Die Kontrolle ermöglicht das Editieren eines Kredites, sowie dessen Zahlungsreihe.
	/// </summary>
	public class FormKredit : Evdavik.BaseCtrl.BaseControl, ICultureChanged
	{
		protected System.Windows.Forms.TextBox Bezeichnung;
		protected System.Windows.Forms.Button ButtonDelete;
		protected System.Windows.Forms.DataGrid DataGrid1;
		protected System.Windows.Forms.DataGrid DataGrid2;
		protected System.Windows.Forms.DateTimePicker DateTimeBegin;
		protected System.Windows.Forms.ErrorProvider ErrorProvider1;
		protected FormInstrumente FormInstrumente;
		protected System.Windows.Forms.Label Label1;
		protected System.Windows.Forms.Label Label2;
		protected System.Windows.Forms.Label Label3;
		protected System.Windows.Forms.Label Label4;
		protected System.Windows.Forms.Label Message;
		protected DoubleBox Nominal;
		protected System.Windows.Forms.Panel Panel1;
		protected System.Windows.Forms.ToolTip ToolTip1;
		protected norlebex.Divers.WaehrungBox Waehrung;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Restricts instrument types for dispo credits; both the it and kredit setters AND the
		/// allowed type set with this value.
		/// </summary>
		protected const InstrumentTyp DispoInstrumente=InstrumentTyp.Garantie;
		/// <summary>
		/// Read only in the constructor, so changing it affects controls created afterwards, not
		/// ones that already exist.
		/// </summary>
		[ExternalSwitch("Wertansatz und Recoveryrate anzeigen")]
		public static bool ShowWertansatz=true;

		protected System.Windows.Forms.CheckBox HausBank;
		protected System.Windows.Forms.Label Label5;
		protected System.Windows.Forms.Label LabelWertansatz;
		protected System.Windows.Forms.Label PercentWertansatz;
		protected RecoveryControl RecoveryRate;
		protected RecoveryControl RecoveryRateSanierung;
		protected Evdavik.BaseCtrl.PercentBox Wertansatz;
		protected System.Windows.Forms.ComboBox KalenderBox;
		/// <summary>
		/// Backing table of DataGrid1, one row per credit period; each InitTableKredit call
		/// replaces it, together with its RowChanged subscription.
		/// </summary>
		protected System.Data.DataTable dt;
		/// <summary>
		/// Backing table of DataGrid2, one row per balance interval of ZinsParam; the grid shows it
		/// read-only.
		/// </summary>
		protected System.Data.DataTable dt2;
		/// <summary>
		/// Phase editors indexed like kredit.Phasen; UpdatePhasen, OnDurationChanged and the kredit
		/// setter index it by phase, so it needs at least as many entries as the credit has phases.
		/// </summary>
		protected IPhaseControl[] m_Controls;
		protected BaseKredit m_kredit;
		protected bool m_MitInstrumenten;
		/// <summary>
		/// Nesting counter: schedule rebuilds and Row_Changed act only while it is zero or less.
		/// Example: the kredit setter raises it to 1, field writes that fire change handlers reach
		/// UpdateZahlungsreihe and return at once, then UnlockUpdate drops it to 0 and runs one
		/// rebuild.
		/// </summary>
		protected int m_set;
		protected ZinsParam m_zinsparam;

		/// <summary>
		/// Initialisierung der Kontrollinstanz
		/// </summary>
		/// <param name="c">m_Controls</param>
		/// <param name="MitInstrumenten">Kredit+Instrumente</param>
		public FormKredit(IPhaseControl[] c,bool MitInstrumenten, bool IsSanierungskredit)
		{
			this.m_set=0;
			InitializeComponent();

			ResourceCulture.Handle(this);

			// Without instruments the editor is only removed from the control tree; the field
			// stays assigned, so the setters that write to FormInstrumente still work on the
			// detached instance.
			if( MitInstrumenten )
			{
				this.FormInstrumente.InstrumentModified+=new FormInstrumente.InstrumentModifiedEventHandler(OnInstrumentModified);
				this.FormInstrumente.InstrumentInsertDelete+=new FormInstrumente.InstrumentInsertDeleteEventHandler(OnInstrumentInsertDelete);
			}
			else
			{
				this.Controls.Remove(this.FormInstrumente);
			}
			this.m_MitInstrumenten=MitInstrumenten;
			// Recovery and value inputs are shown only when the external switch is on; the
			// restructuring recovery rate is also hidden when this form edits a restructuring
			// credit.
			HausBank.Visible=ShowWertansatz;
			RecoveryRate.Visible=ShowWertansatz;
			RecoveryRateSanierung.Visible=ShowWertansatz && !IsSanierungskredit;
			Wertansatz.Visible=ShowWertansatz;
			LabelWertansatz.Visible=ShowWertansatz;
			PercentWertansatz.Visible=ShowWertansatz;
		
			this.m_Controls=c;
			// Each phase editor reports duration changes here, so that later phases can be
			// shifted, and shares this form's error provider.
			foreach( IPhaseControl ctrl in c )
			{
				ctrl.DurationChanged+=new DurationChangedEventHandler(OnDurationChanged);
				ctrl.SetErrorProvider( ErrorProvider1 );
			}

			// Array.Copy casts each element to Control, so every phase editor must be a Control or
			// an InvalidCastException is thrown.
			Control[] t=new Control[c.Length];
			System.Array.Copy(c,t,c.Length);
			// Top-docked controls are laid out starting from the back of the collection, so adding
			// the array reversed puts c[0] at the top of the panel.
			System.Array.Reverse(t);

            foreach (IPhaseControl cont in c)
            {
                cont.Dock = DockStyle.Top;
            }

			if(c.Length != 0) Panel1.Controls.AddRange(t);
			
			Nominal.TextChanged+=new EventHandler(Nominal_TextChanged);
			Waehrung.SelectedValueChanged+=new EventHandler(Waehrung_SelectedValueChanged);
			Bezeichnung.TextChanged+=new EventHandler(Bezeichnung_TextChanged);
			ButtonDelete.Click+=new EventHandler(ButtonDelete_Click);
			DateTimeBegin.ValueChanged+=new EventHandler(DateTimeBegin_ValueChanged);
			KalenderBox.SelectedIndexChanged+=new EventHandler(KalenderBox_SelectedIndexChanged);
			
			Nominal.NumberFormat = teldarel.common.currency.N2;
		}

		private void Bezeichnung_TextChanged(object sender, EventArgs e)
		{
			m_kredit.bezeichnung=Bezeichnung.Text;
		}
		
		private void ButtonDelete_Click(object sender, EventArgs e)
		{
			m_kredit.RequestDelete();
		}

		private void DateTimeBegin_ValueChanged(object sender, EventArgs e)
		{
			// Only the date part is kept; phase start dates are recomputed before the tables are
			// rebuilt, because each phase begins where the previous one ends.
			m_kredit.anfang=DateTimeBegin.Value.Date;
			UpdatePhasen();
			UpdateZahlungsreihe();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// The container owns the error provider and tooltip that InitializeComponent
				// created with it.
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout; firma, bank, Haftungskreditbox, label6 and label7 are created here but
		/// declared at the end of the class.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormKredit));
			this.Bezeichnung = new System.Windows.Forms.TextBox();
			this.Nominal = new Evdavik.BaseCtrl.DoubleBox();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.Label1 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Label4 = new System.Windows.Forms.Label();
			this.DateTimeBegin = new System.Windows.Forms.DateTimePicker();
			this.Waehrung = new norlebex.Divers.WaehrungBox();
			this.DataGrid1 = new System.Windows.Forms.DataGrid();
			this.DataGrid2 = new System.Windows.Forms.DataGrid();
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.Panel1 = new System.Windows.Forms.Panel();
			this.KalenderBox = new System.Windows.Forms.ComboBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.Message = new System.Windows.Forms.Label();
			this.HausBank = new System.Windows.Forms.CheckBox();
			this.PercentWertansatz = new System.Windows.Forms.Label();
			this.LabelWertansatz = new System.Windows.Forms.Label();
			this.Wertansatz = new Evdavik.BaseCtrl.PercentBox();
			this.RecoveryRateSanierung = new norlebex.KreditSpiegel.RecoveryControl();
			this.RecoveryRate = new norlebex.KreditSpiegel.RecoveryControl();
			this.FormInstrumente = new FormInstrumente();
			this.Haftungskreditbox = new System.Windows.Forms.CheckBox();
			this.label6 = new System.Windows.Forms.Label();
			this.firma = new System.Windows.Forms.TextBox();
			this.bank = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.DataGrid1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.DataGrid2)).BeginInit();
			this.SuspendLayout();
			// 
			// Bezeichnung
			// 
			this.Bezeichnung.Location = new System.Drawing.Point(4, 16);
			this.Bezeichnung.Name = "Bezeichnung";
			this.Bezeichnung.Size = new System.Drawing.Size(100, 20);
			this.Bezeichnung.TabIndex = 1;
			// 
			// Nominal
			// 
			this.Nominal.EmptyStringValue = double.NaN;
			this.Nominal.ErrorProvider = this.ErrorProvider1;
			this.Nominal.Location = new System.Drawing.Point(110, 16);
			this.Nominal.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Nominal.MaxExclusive = false;
			this.Nominal.MaxValue = 1.7976931348623157E+308;
			this.Nominal.MinExclusive = false;
			this.Nominal.MinValue = -1.7976931348623157E+308;
			this.Nominal.Name = "Nominal";
			this.Nominal.Size = new System.Drawing.Size(78, 20);
			this.Nominal.TabIndex = 2;
			this.Nominal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(6, 0);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(98, 16);
			this.Label1.TabIndex = 3;
			this.Label1.Text = "Bezeichnung";
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.Transparent;
			this.Label2.Location = new System.Drawing.Point(110, 0);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(78, 16);
			this.Label2.TabIndex = 4;
			this.Label2.Text = "Nominalbetrag";
			// 
			// Label3
			// 
			this.Label3.BackColor = System.Drawing.Color.Transparent;
			this.Label3.Location = new System.Drawing.Point(194, 0);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(52, 16);
			this.Label3.TabIndex = 5;
			this.Label3.Text = "Währung";
			// 
			// Label4
			// 
			this.Label4.BackColor = System.Drawing.Color.Transparent;
			this.Label4.Location = new System.Drawing.Point(254, 0);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(76, 16);
			this.Label4.TabIndex = 7;
			this.Label4.Text = "Aufnahme";
			// 
			// DateTimeBegin
			// 
			this.DateTimeBegin.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.DateTimeBegin.Location = new System.Drawing.Point(252, 16);
			this.DateTimeBegin.Name = "DateTimeBegin";
			this.DateTimeBegin.Size = new System.Drawing.Size(80, 20);
			this.DateTimeBegin.TabIndex = 4;
			// 
			// Waehrung
			// 
			this.Waehrung.DisplayMember = "label";
			this.Waehrung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.Waehrung.Location = new System.Drawing.Point(192, 16);
			this.Waehrung.Name = "Waehrung";
			this.Waehrung.SelectedRF = null;
			this.Waehrung.Size = new System.Drawing.Size(58, 21);
			this.Waehrung.TabIndex = 3;
			this.Waehrung.ValueMember = "ID";
			// 
			// DataGrid1
			// 
			this.DataGrid1.AllowSorting = false;
			this.DataGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.DataGrid1.CaptionText = "Zahlungsreihe pro Kreditperiode in EUR";
			this.DataGrid1.CausesValidation = false;
			this.DataGrid1.DataMember = "";
			this.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.DataGrid1.Location = new System.Drawing.Point(7, 203);
			this.DataGrid1.Name = "DataGrid1";
			this.DataGrid1.RowHeadersVisible = false;
			this.DataGrid1.Size = new System.Drawing.Size(790, 195);
			this.DataGrid1.TabIndex = 20;
			// 
			// DataGrid2
			// 
			this.DataGrid2.AllowSorting = false;
			this.DataGrid2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.DataGrid2.CaptionText = "Zahlungsreihe pro Bilanzperiode in EUR";
			this.DataGrid2.CausesValidation = false;
			this.DataGrid2.DataMember = "";
			this.DataGrid2.HeaderForeColor = System.Drawing.SystemColors.ControlText;
			this.DataGrid2.Location = new System.Drawing.Point(6, 402);
			this.DataGrid2.Name = "DataGrid2";
			this.DataGrid2.ReadOnly = true;
			this.DataGrid2.RowHeadersVisible = false;
			this.DataGrid2.Size = new System.Drawing.Size(790, 126);
			this.DataGrid2.TabIndex = 26;
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.Image = global::norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
			this.ButtonDelete.Location = new System.Drawing.Point(8, 42);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
			this.ButtonDelete.TabIndex = 29;
			this.ToolTip1.SetToolTip(this.ButtonDelete, "Kredit löschen");
			// 
			// Panel1
			// 
			this.Panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.Panel1.AutoScroll = true;
			this.Panel1.AutoScrollMinSize = new System.Drawing.Size(652, 0);
			this.Panel1.BackColor = System.Drawing.Color.Transparent;
			this.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Panel1.Location = new System.Drawing.Point(338, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(458, 168);
			this.Panel1.TabIndex = 30;
			// 
			// KalenderBox
			// 
			this.KalenderBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KalenderBox.Items.AddRange(new object[] {
            "Act/Act",
            "Act/360",
            "Act/365",
            "30/360"});
			this.KalenderBox.Location = new System.Drawing.Point(254, 54);
			this.KalenderBox.Name = "KalenderBox";
			this.KalenderBox.Size = new System.Drawing.Size(80, 21);
			this.KalenderBox.TabIndex = 37;
			// 
			// Label5
			// 
			this.Label5.BackColor = System.Drawing.Color.Transparent;
			this.Label5.Location = new System.Drawing.Point(254, 38);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(72, 16);
			this.Label5.TabIndex = 38;
			this.Label5.Text = "Kalender";
			// 
			// Message
			// 
			this.Message.BackColor = System.Drawing.Color.Transparent;
			this.Message.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Message.ForeColor = System.Drawing.Color.Brown;
			this.Message.Location = new System.Drawing.Point(3, 80);
			this.Message.Name = "Message";
			this.Message.Size = new System.Drawing.Size(110, 48);
			this.Message.TabIndex = 39;
			// 
			// HausBank
			// 
			this.HausBank.BackColor = System.Drawing.Color.Transparent;
			this.HausBank.Location = new System.Drawing.Point(40, 42);
			this.HausBank.Name = "HausBank";
			this.HausBank.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.HausBank.Size = new System.Drawing.Size(64, 37);
			this.HausBank.TabIndex = 40;
			this.HausBank.Text = "eigener Kredit";
			this.HausBank.UseVisualStyleBackColor = false;
			// 
			// PercentWertansatz
			// 
			this.PercentWertansatz.BackColor = System.Drawing.Color.Transparent;
			this.PercentWertansatz.Location = new System.Drawing.Point(308, 104);
			this.PercentWertansatz.Name = "PercentWertansatz";
			this.PercentWertansatz.Size = new System.Drawing.Size(18, 14);
			this.PercentWertansatz.TabIndex = 46;
			this.PercentWertansatz.Text = "%";
			// 
			// LabelWertansatz
			// 
			this.LabelWertansatz.BackColor = System.Drawing.Color.Transparent;
			this.LabelWertansatz.Location = new System.Drawing.Point(254, 88);
			this.LabelWertansatz.Name = "LabelWertansatz";
			this.LabelWertansatz.Size = new System.Drawing.Size(80, 16);
			this.LabelWertansatz.TabIndex = 45;
			this.LabelWertansatz.Text = "Wertansatz";
			// 
			// Wertansatz
			// 
			this.Wertansatz.EmptyStringValue = double.NaN;
			this.Wertansatz.ErrorProvider = this.ErrorProvider1;
			this.Wertansatz.Location = new System.Drawing.Point(254, 104);
			this.Wertansatz.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Wertansatz.MaxExclusive = false;
			this.Wertansatz.MaxValue = 1.7976931348623157E+308;
			this.Wertansatz.MinExclusive = false;
			this.Wertansatz.MinValue = -1.7976931348623157E+308;
			this.Wertansatz.Name = "Wertansatz";
			this.Wertansatz.Size = new System.Drawing.Size(54, 20);
			this.Wertansatz.TabIndex = 44;
			this.Wertansatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// RecoveryRateSanierung
			// 
			this.RecoveryRateSanierung.BackColor = System.Drawing.Color.Transparent;
			this.RecoveryRateSanierung.Label = "Recovery-Rate Sanierung";
			this.RecoveryRateSanierung.Location = new System.Drawing.Point(110, 85);
			this.RecoveryRateSanierung.Name = "RecoveryRateSanierung";
			this.RecoveryRateSanierung.Size = new System.Drawing.Size(141, 39);
			this.RecoveryRateSanierung.TabIndex = 48;
			// 
			// RecoveryRate
			// 
			this.RecoveryRate.BackColor = System.Drawing.Color.Transparent;
			this.RecoveryRate.Label = "Recovery-Rate";
			this.RecoveryRate.Location = new System.Drawing.Point(110, 40);
			this.RecoveryRate.Name = "RecoveryRate";
			this.RecoveryRate.Size = new System.Drawing.Size(139, 39);
			this.RecoveryRate.TabIndex = 47;
			// 
			// FormInstrumente
			// 
			this.FormInstrumente.BackColor = System.Drawing.Color.Transparent;
			this.FormInstrumente.instrumente = new norlebex.KreditSpiegel.BaseInstrument[0];
			this.FormInstrumente.kredit = null;
			this.FormInstrumente.Location = new System.Drawing.Point(0, 530);
			this.FormInstrumente.Name = "FormInstrumente";
			this.FormInstrumente.Size = new System.Drawing.Size(786, 176);
			this.FormInstrumente.TabIndex = 28;
			// 
			// Haftungskreditbox
			// 
			this.Haftungskreditbox.BackColor = System.Drawing.Color.Transparent;
			this.Haftungskreditbox.Location = new System.Drawing.Point(113, 130);
			this.Haftungskreditbox.Name = "Haftungskreditbox";
			this.Haftungskreditbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.Haftungskreditbox.Size = new System.Drawing.Size(195, 26);
			this.Haftungskreditbox.TabIndex = 49;
			this.Haftungskreditbox.Text = "Haftungskredit";
			this.Haftungskreditbox.UseVisualStyleBackColor = false;
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(13, 119);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(32, 13);
			this.label6.TabIndex = 50;
			this.label6.Text = "Firma";
			// 
			// firma
			// 
			this.firma.Location = new System.Drawing.Point(9, 135);
			this.firma.Name = "firma";
			this.firma.Size = new System.Drawing.Size(179, 20);
			this.firma.TabIndex = 51;
			// 
			// bank
			// 
			this.bank.Location = new System.Drawing.Point(9, 174);
			this.bank.Name = "bank";
			this.bank.Size = new System.Drawing.Size(179, 20);
			this.bank.TabIndex = 53;
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(13, 158);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(32, 13);
			this.label7.TabIndex = 52;
			this.label7.Text = "Bank";
			// 
			// FormKredit
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.bank);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.firma);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.Haftungskreditbox);
			this.Controls.Add(this.RecoveryRateSanierung);
			this.Controls.Add(this.RecoveryRate);
			this.Controls.Add(this.PercentWertansatz);
			this.Controls.Add(this.LabelWertansatz);
			this.Controls.Add(this.Wertansatz);
			this.Controls.Add(this.HausBank);
			this.Controls.Add(this.Message);
			this.Controls.Add(this.KalenderBox);
			this.Controls.Add(this.Label5);
			this.Controls.Add(this.Panel1);
			this.Controls.Add(this.ButtonDelete);
			this.Controls.Add(this.FormInstrumente);
			this.Controls.Add(this.DataGrid2);
			this.Controls.Add(this.DataGrid1);
			this.Controls.Add(this.DateTimeBegin);
			this.Controls.Add(this.Waehrung);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.Nominal);
			this.Controls.Add(this.Bezeichnung);
			this.Name = "FormKredit";
			this.Size = new System.Drawing.Size(804, 708);
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.DataGrid1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.DataGrid2)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		/// <remarks>
		/// Definition der Tabelle 'Datensatz Zahlungsreihe' eines Kredites
		/// </remarks>
		private void InitTableBilanz()
		{
			// Tables are built only while a grid is visible; the kredit setter hides both grids
			// when the first phase is Dispo, ABS or Mezzanine, so such credits get no schedule.
			if(DataGrid1.Visible || DataGrid2.Visible)
			{
				string tf = "#,##0.00";

				// Instrument columns appear only in instrument mode; PreviewColumns(i, count)
				// supplies both the data column names (MappingName) and their grid styles.
				int instrumentCount = m_MitInstrumenten ? m_kredit.Instrumente.Length : 0;

				ILocalizeString S=Evdavik.Services._CentralServices.Translator(Central.Instance);
				dt2=new System.Data.DataTable("bilanz");
				dt2.Columns.Add(new DataColumn("Datum",typeof(System.String)));
				dt2.Columns.Add(new DataColumn("Tilgung",typeof(System.Double)));
				dt2.Columns.Add(new DataColumn("Rate",typeof(System.Double)));
				dt2.Columns.Add(new DataColumn("Zinsaufwand",typeof(System.Double)));
				dt2.Columns.Add(new DataColumn("Restschuld",typeof(System.Double)));

				for(int i=0; i<instrumentCount; i++)
					foreach(DataGridTextBoxColumn item in m_kredit.Instrumente[i].PreviewColumns(i,instrumentCount))
						dt2.Columns.Add(new DataColumn(item.MappingName,typeof(System.Double)));
         
				DataGrid2.DataSource=dt2.DefaultView;
				DataGrid2.TableStyles.Clear(); 
				DataGridTableStyle tableStyle=new DataGridTableStyle();
				// The style applies only because its MappingName equals the table name "bilanz".
				// Its column order (Datum, Tilgung, Zinsaufwand, Rate, Restschuld) sets the
				// display order, which differs from the order in the table.
				tableStyle.MappingName="bilanz";
         
				DataGridTextBoxColumn columnStyle;         
				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Datum";
				columnStyle.HeaderText=S["VC.Datum"];
				columnStyle.Width=140;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Tilgung";
				columnStyle.HeaderText=S["VC.Tilgung"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Zinsaufwand";
				columnStyle.HeaderText=S["VC.Zinsaufwand"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Rate";
				columnStyle.HeaderText=S["VC.ZinsTilgung"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				tableStyle.GridColumnStyles.Add(columnStyle);
         
				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Restschuld";
				columnStyle.HeaderText=S["VC.Restschuld"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				tableStyle.GridColumnStyles.Add(columnStyle);

				for(int i=0; i<instrumentCount; i++)
					foreach(DataGridTextBoxColumn item in m_kredit.Instrumente[i].PreviewColumns(i,instrumentCount))
					{
						item.Format=tf;
						item.Alignment=HorizontalAlignment.Right;
						tableStyle.GridColumnStyles.Add(item);
					}

				DataGrid2.TableStyles.Add(tableStyle);
			}
		}

		/// <remarks>
		/// Definition der Tabelle 'Kredit Zahlungsreihe pro Kreitperiode' eines Kredites
		/// </remarks>
		private void InitTableKredit()
		{
			if(DataGrid1.Visible || DataGrid2.Visible)
			{
				string tf = "#,##0.00";

				int instrumentCount = m_MitInstrumenten ? m_kredit.Instrumente.Length : 0;

                dt=new System.Data.DataTable("kredit");
				dt.Columns.Add(new DataColumn("Datum",typeof(System.String)));
				dt.Columns.Add(new DataColumn("Tilgung",typeof(System.Double)));
				dt.Columns.Add(new DataColumn("Rate",typeof(System.Double)));
				dt.Columns.Add(new DataColumn("Zinsaufwand",typeof(System.Double)));
				dt.Columns.Add(new DataColumn("Zinssatz",typeof(System.Double)));
				dt.Columns.Add(new DataColumn("Restschuld",typeof(System.Double)));

				for(int i=0; i<instrumentCount; i++)
					foreach(DataGridTextBoxColumn item in m_kredit.Instrumente[i].PreviewColumns(i,instrumentCount))
						dt.Columns.Add(new DataColumn(item.MappingName,typeof(System.Double)));

				// Users can edit cells of existing rows only; the row count is fixed by the credit
				// periods.
				dt.DefaultView.AllowDelete=false;
				dt.DefaultView.AllowNew=false;
				dt.DefaultView.AllowEdit=true;
				// RowChanged also fires for rows added by UpdateZahlungsreihe; Row_Changed ignores
				// those because m_set is raised then and the action is Add, not Change.
				dt.RowChanged+=new DataRowChangeEventHandler(Row_Changed);

				DataGrid1.DataSource=dt.DefaultView;

				DataGrid1.TableStyles.Clear(); 
				ILocalizeString S=Evdavik.Services._CentralServices.Translator(Central.Instance);
				DataGridTableStyle tableStyle=new DataGridTableStyle();
				tableStyle.MappingName="kredit";
         
				DataGridTextBoxColumn columnStyle;         
				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Datum";
				columnStyle.HeaderText=S["VC.Datum"];
				columnStyle.Width=140;
				columnStyle.Alignment=HorizontalAlignment.Left;
				columnStyle.ReadOnly=true;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Tilgung";
				columnStyle.HeaderText=S["VC.Tilgung"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				// Repayment is the only column that can become editable, and only for the
				// manual-repayment layout.
				columnStyle.ReadOnly=!IsTilgungManuell;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Zinsaufwand";
				columnStyle.HeaderText=S["VC.Zinsaufwand"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				columnStyle.ReadOnly=true;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Rate";
				columnStyle.HeaderText=S["VC.ZinsTilgung"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				columnStyle.ReadOnly=true;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Zinssatz";
				columnStyle.HeaderText=S["VC.Zinssatz"];
				// Percent format multiplies by 100 with one optional decimal, e.g. 0.05 shows as
				// 5%.
				columnStyle.Format="0.#%";
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.ReadOnly=true;
				tableStyle.GridColumnStyles.Add(columnStyle);

				columnStyle=new DataGridTextBoxColumn();
				columnStyle.MappingName="Restschuld";
				columnStyle.HeaderText=S["VC.Restschuld"];
				columnStyle.Alignment=HorizontalAlignment.Right;
				columnStyle.Format=tf;
				columnStyle.ReadOnly=true;
				tableStyle.GridColumnStyles.Add(columnStyle);

				for(int i=0; i<instrumentCount; i++)
					foreach(DataGridTextBoxColumn item in m_kredit.Instrumente[i].PreviewColumns(i,instrumentCount))
					{
						item.Format=tf;
						item.Alignment=HorizontalAlignment.Right;
						item.ReadOnly=true;
						tableStyle.GridColumnStyles.Add(item);
					}

				DataGrid1.TableStyles.Clear();
				DataGrid1.TableStyles.Add(tableStyle);
			}
		}

		private void KalenderBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Stores the chosen day-count convention text; no rebuild is started here.
			m_kredit.kalender=(string)this.KalenderBox.SelectedItem;
		}

		/// <summary>
		/// Calls nest; each LockUpdate needs exactly one matching UnlockUpdate.
		/// </summary>
		public void LockUpdate()
		{
			m_set++;
		}

		private void Nominal_TextChanged(object sender, EventArgs e)
		{
			double v;
			Nominal.GetDoubleValue(out v);
			m_kredit.nominal=v;
			UpdateZahlungsreihe();
		}

		public void OnCultureChanged()
		{
			// Labels are looked up through the translator under VC keys; the grid captions and the
			// delete tooltip are set to fixed texts.
			ILocalizeString S=Evdavik.Services._CentralServices.Translator(Central.Instance);
			Label1.Text=S["VC.Bezeichnung"];
			Label2.Text=S["VC.Nominalbetrag"];
			Label3.Text=S["VC.Waehrung"];
			Label4.Text=S["VC.Aufnahme"];
			DataGrid1.CaptionText="Zahlungsreihe pro Kreditperiode in EUR";
			DataGrid2.CaptionText="Zahlungsreihe pro Bilanzperiode in EUR";
			ToolTip1.SetToolTip(ButtonDelete,"Kredit löschen");
			this.Label5.Text=S["VC.Kalender"];
			this.HausBank.Text=S["VC.EigenerKredit"];
			this.LabelWertansatz.Text=S["VC.Wertansatz"];
			this.RecoveryRateSanierung.Label=S["VC.RecoveryRateSanierung"];
			this.RecoveryRate.Label=S["VC.RecoveryRate"];
		}

		/// <summary>
		/// Moves only the phases after the one whose duration changed; phases up to and including
		/// it keep their starts. Example: with phases A, B, C and B changed, t becomes anfang +
		/// len(A) + len(B) and C's editor gets that date. A following phase with empty length
		/// starts one day earlier.
		/// </summary>
		private void OnDurationChanged(KreditPhase ph)
		{
			bool changed=false;
			System.DateTime t=m_kredit.anfang;

			for(int i=0; i<kredit.Phasen.Length; i++)
			{
				if(changed)
				{
					if(kredit.Phasen[i].TotalLength.IsEmpty) t=t.Subtract( new TimeSpan(1,0,0,0) );
					m_Controls[i].SetStart(t);
				}
				else changed=(ph==kredit.Phasen[i]);
				t=kredit.Phasen[i].TotalLength.Increase(t);
			}
		}

		public void OnInstrumentInsertDelete()
		{
			// UpdateZahlungsreihe below re-creates both tables, so the instrument columns follow
			// the new instrument list.
			this.InitTableBilanz();
			m_kredit.Instrumente=this.instrumente;
			UpdateZahlungsreihe();
		}

		public void OnInstrumentModified(BaseInstrument k)
		{
			UpdateZahlungsreihe();
		}

		private void OnModified(BaseKredit k)
		{
			UpdateZahlungsreihe();
		}

		private void Row_Changed(object sender, System.Data.DataRowChangeEventArgs e)
		{
			// Reacts only to user edits of an existing row while updates are unlocked and the
			// layout is manual repayment; the casts rely on Phasen[0] being PhaseTilgungsfrei and
			// Phasen[1] PhaseTilgungManuell.
			if(m_set<=0 && IsTilgungManuell && e.Action==DataRowAction.Change)
			{
				PhaseTilgungsfrei pts=(PhaseTilgungsfrei)kredit.Phasen[0];
				// mp counts the grid rows that belong to the repayment-free first phase, zero when
				// that phase has no length.
				int mp=pts.TotalLength.IsEmpty ? 0 : pts.RelativeIntervals().Length;
				int row=0;

				// Maps the edited grid row to an index into the manual repayment array. Example:
				// with mp = 2, editing grid row 4 writes tilgungmanuell[2], and editing row 1
				// gives -1 and the message below.
				for(int i=0; i<dt.Rows.Count; i++)
				{
					if(dt.Rows[i]==e.Row)
					{
						row=i-mp;
						break;
					}
				}

				if(row>=0)
				{
					PhaseTilgungManuell ptm=(PhaseTilgungManuell)kredit.Phasen[1];
					// A missing array or an index beyond its end leaves the credit unchanged.
					if(ptm.tilgungmanuell!=null && row<ptm.tilgungmanuell.Length)
						ptm.tilgungmanuell[row]=(double)e.Row["Tilgung"];
				}
				// Falls die Tilgung innerhalb der tilgungsfreien Zeit geändert wird, erhält der User
				// eine passende Meldung und die Ausgangssituation bleibt unverändert (dh. die Tilgung bleibt nach "Update Zahlungsreihe" erhalten)
				else
				{
					System.Windows.Forms.MessageBox.Show(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.TilgungInTilgungsfreiemJahrNichtMöglich"],NavBase.Program.AppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}

				// Runs in both branches and refreshes derived cells in place instead of
				// rebuilding, so the grid keeps its current rows.
				UpdateManuelleTilgung();
			}
		}

		public void SetupCurrency(Faktoreninventar fi)
		{
			this.FormInstrumente.SetupCurrency(fi);
		}

		public void UnlockUpdate()
		{
			m_set--;
			// Only the outermost unlock triggers a rebuild.
			if(m_set==0) UpdateZahlungsreihe();
		}

		/// <summary>
		/// Passing false lets a caller that has just refreshed the rows itself release its lock
		/// without another full rebuild.
		/// </summary>
		public void UnlockUpdate(bool doupdate)
		{
			m_set--;
			if(m_set==0 && doupdate) UpdateZahlungsreihe();
		}

		/// <summary>
		/// Refreshes the existing rows in place with the same validation messages as
		/// UpdateZahlungsreihe; the Tilgung cells of dt are not rewritten, so the values the user
		/// typed remain.
		/// </summary>
		protected virtual void UpdateManuelleTilgung()
		{
			if(m_set<=0 && DataGrid1.Visible)
			{
				// Raising m_set first keeps Row_Changed from treating the row writes below as user
				// edits. The matching UnlockUpdate at the end only lowers the count again and
				// starts no full UpdateZahlungsreihe.
				LockUpdate();
				
				List<string> l=new List<string>();
				
				m_kredit.IsValid(l);
				
				// A tolerance of 0.001 separates the two messages. Example: nominal 100000 with a
				// repayment sum of 99999.50 gives -0.50, so the unpaid-residual message shows
				// 0.50; a sum of 100000.0005 adds no message.
				double _sum=m_kredit.GesamtTilgung(this.ZinsParam);
				if(_sum-m_kredit.nominal < -0.001)
				{
					l.Add(string.Format(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.FormatUngetilgteRestschuld"],m_kredit.nominal-_sum));
				}
				if(_sum-m_kredit.nominal > 0.001)
				{
					l.Add(string.Format(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.FormatZuVielTilgung"],_sum-m_kredit.nominal));
				}
				
				if(m_MitInstrumenten)
				{
					foreach(BaseInstrument instr in m_kredit.Instrumente)
					{
						if(DateTime.Compare(instr._Anfang, m_kredit.anfang)<0)
						{
							l.Add(string.Format(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.FromatInstrumentBeginntVorKredit"],instr.Bezeichnung));
						}
						
						if(DateTime.Compare(instr._Anfang, this.ZinsParam.Bilanzintervalle[0].anfang)<0)
						{
							l.Add(string.Format(Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.FormatInstrumentBeginntVorSanierungsperiode"],instr.Bezeichnung));
						}
						
					}
				}
				Message.Text=string.Join("\r\n",l.ToArray());
				Kreditphasen k=m_kredit.Kreditphasen;
				// Rows are addressed by index, so dt and dt2 must still hold the rows from the
				// last full rebuild for each credit period and balance interval.
				Interval[] ip=k.KreditPeriods();
				
				if(ip!=null && ip.Length>0)
				{
					DataRow dr;
					Interval p;
					
					for(int i=0; i<ip.Length; i++)
					{
						p=ip[i];
						dr=dt.Rows[i];
						dr["Datum"]=String.Format("{0}-{1}",p.anfang.ToShortDateString(),p.ende.ToShortDateString());
						dr["Rate"]=k.RateEUR(p,this.ZinsParam);
						dr["Zinsaufwand"]=System.Math.Round(k.ZinsaufwandEUR(p,this.ZinsParam),2);
						dr["Restschuld"]=System.Math.Round(k.RestschuldEUR(p.ende,this.ZinsParam),2);
						dr["Zinssatz"]=k.Zinssatz(p.anfang,this.ZinsParam);
						if(m_MitInstrumenten) 
							for(int j=0; j<m_kredit.Instrumente.Length; j++)
								m_kredit.Instrumente[j].FillPreviewColumns(j,dr,p,k,this.ZinsParam);
					}

					for(int i=0; i<this.ZinsParam.Bilanzintervalle.Length; i++)
					{
						p=this.ZinsParam.Bilanzintervalle[i];
						dr=dt2.Rows[i];
						dr["Datum"]=String.Format("{0}-{1}",p.anfang.ToShortDateString(),p.ende.ToShortDateString());
						dr["Rate"]=k.RateEUR(p,this.ZinsParam);
						dr["Tilgung"]=System.Math.Round(k.TilgungEUR(p,this.ZinsParam),2);
						dr["Zinsaufwand"]=System.Math.Round(k.ZinsaufwandEUR(p,this.ZinsParam),2);
						dr["Restschuld"]=System.Math.Round(k.RestschuldEUR(p.ende,this.ZinsParam),2);
						if(m_MitInstrumenten) for(int j=0; j<m_kredit.Instrumente.Length; j++)
												  m_kredit.Instrumente[j].FillPreviewColumns(j,dr,p,k,this.ZinsParam);
					}
				}
				UnlockUpdate(false);
			}
		}

		/// <summary>
		/// Lays phases end to end: starting from the credit's begin date, each editor gets the date
		/// where the previous phase ends.
		/// </summary>
		private void UpdatePhasen()
		{
			System.DateTime t=m_kredit.anfang;
			for(int i=0; i<kredit.Phasen.Length; i++)
			{
				m_Controls[i].SetStart(t);
				t=kredit.Phasen[i].TotalLength.Increase(t);
			}
		}

		protected virtual void UpdateZahlungsreihe()
		{
			bool locked=false;
			try
			{
				// Nothing happens while locked or while both grids are hidden.
				if(m_set<=0 && (DataGrid1.Visible || DataGrid2.Visible))
				{
					// The lock keeps change events from filling rows from re-entering, and the
					// locked flag tells the catch block whether it has to release it.
					LockUpdate();
					locked=true;
					InitTableKredit();
					InitTableBilanz();
					dt2.Clear();
					List<string> l=new List<string>();
					m_kredit.IsValid(l);

					// Same 0.001 tolerance as in UpdateManuelleTilgung.
					double _sum=m_kredit.GesamtTilgung(this.ZinsParam);
					ILocalizeString S=Evdavik.Services._CentralServices.Translator(Central.Instance);
					if(_sum-m_kredit.nominal < -0.001)
					{
						l.Add(string.Format(S["VC.FormatUngetilgteRestschuld"],m_kredit.nominal-_sum));
					}
					if(_sum-m_kredit.nominal > 0.001)
					{
						l.Add(string.Format(S["VC.FormatZuVielTilgung"],_sum-m_kredit.nominal));
					}
					if(m_MitInstrumenten)
					{
						foreach(BaseInstrument instr in m_kredit.Instrumente)
						{
							// An instrument starting before the credit or before the first balance
							// interval of ZinsParam adds a message; both can appear for the same
							// instrument.
							if(DateTime.Compare(instr._Anfang, m_kredit.anfang)<0)
							{
								l.Add(string.Format(S["VC.FromatInstrumentBeginntVorKredit"],instr.Bezeichnung));
							}

							if(DateTime.Compare(instr._Anfang, this.ZinsParam.Bilanzintervalle[0].anfang)<0)
							{
								l.Add(string.Format(S["VC.FormatInstrumentBeginntVorSanierungsperiode"],instr.Bezeichnung));
							}

						}
					}
					// Messages are joined with CRLF into the label; an empty list clears it.
					Message.Text=string.Join("\r\n",l.ToArray());

					Kreditphasen k=m_kredit.Kreditphasen;
					Interval[] ip=k.KreditPeriods();

					if(ip!=null && ip.Length>0)
					{	
						DataRow dr;
						Interval p;

						for(int i=0; i<ip.Length; i++)
						{
							p=ip[i];
							// Amounts are rounded to cents except Rate and Zinssatz, which are
							// stored unrounded; the grid formats then show two decimals or a
							// percentage.
							dr=dt.NewRow();
							dr["Datum"]=String.Format("{0}-{1}",p.anfang.ToShortDateString(),p.ende.ToShortDateString());
							dr["Rate"]=k.RateEUR(p,this.ZinsParam);
							dr["Tilgung"]=System.Math.Round(k.TilgungEUR(p,this.ZinsParam),2);
							dr["Zinsaufwand"]=System.Math.Round(k.ZinsaufwandEUR(p,this.ZinsParam),2);
							dr["Restschuld"]=System.Math.Round(k.RestschuldEUR(p.ende,this.ZinsParam),2);
							dr["Zinssatz"]=k.Zinssatz(p.anfang,this.ZinsParam);
							if(m_MitInstrumenten) 
								for(int j=0; j<m_kredit.Instrumente.Length; j++)
									m_kredit.Instrumente[j].FillPreviewColumns(j,dr,p,k,this.ZinsParam);
							dt.Rows.Add(dr);
						}
				
						for(int i=0; i<this.ZinsParam.Bilanzintervalle.Length; i++)
						{
							p=this.ZinsParam.Bilanzintervalle[i];
							dr=dt2.NewRow();
							dr["Datum"]=String.Format("{0}-{1}",p.anfang.ToShortDateString(),p.ende.ToShortDateString());
							dr["Rate"]=k.RateEUR(p,this.ZinsParam);
							dr["Tilgung"]=System.Math.Round(k.TilgungEUR(p,this.ZinsParam),2);
							dr["Zinsaufwand"]=System.Math.Round(k.ZinsaufwandEUR(p,this.ZinsParam),2);
							dr["Restschuld"]=System.Math.Round(k.RestschuldEUR(p.ende,this.ZinsParam),2);
							if(m_MitInstrumenten) 
								for(int j=0; j<m_kredit.Instrumente.Length; j++)
									m_kredit.Instrumente[j].FillPreviewColumns(j,dr,p,k,this.ZinsParam);
							dt2.Rows.Add(dr);
						}
					}

					DataGrid1.Refresh(); DataGrid2.Refresh();
					UnlockUpdate(false);
					locked=false;
				}
			}
			catch(Exception ex)
			{
				// Releases the lock only if this call took it, so the counter returns to its value
				// before the call; the error is reported and not rethrown.
				if(locked) UnlockUpdate(false);
				Evdavik.Services._CentralServices.ErrorHandler(Central.Instance).ReportError(ex);
			}
		}

		private void Waehrung_SelectedValueChanged(object sender, EventArgs e)
		{
			// Ignores selection changes that arrive before any credit has been assigned.
			if(m_kredit!=null)
			{
				m_kredit.waehrung=(string)Waehrung.SelectedValue;
				UpdateZahlungsreihe();
			}
		}

		public BaseInstrument[] instrumente
		{
			set
			{
				// Locking around the assignment turns any rebuild requests raised by the
				// instrument editor into a single rebuild at the end.
				LockUpdate();
				this.FormInstrumente.instrumente=value;
				UnlockUpdate();
			}
			get
			{
				return this.FormInstrumente.instrumente;
			}
		}

		private bool IsTilgungManuell
		{
			get
			{
				// True only for a credit with exactly two phases whose second is manual repayment.
				return kredit.Phasen.Length==2 && kredit.Phasen[1] is PhaseTilgungManuell;
			}
		}

		public InstrumentTyp it
		{
			set
			{
				if(this.FormInstrumente!=null)
				{
					// For a dispo credit only the bits shared with DispoInstrumente remain, so
					// other instrument types are not offered.
					if(m_kredit!= null && m_kredit.IsDispo) value &= DispoInstrumente;
					this.FormInstrumente.it=value;
				}
			}
		}

		public BaseKredit kredit
		{
			set
			{
				// Locked for the whole assignment; change events from the field writes below reach
				// UpdateZahlungsreihe and return at once, and the final UnlockUpdate runs one
				// rebuild.
				LockUpdate();
				// Detaches from the previous credit so that its Modified events no longer refresh
				// this form.
				if(m_kredit!=null) m_kredit.Modified -= new BaseKredit.ModifiedEventHandler(OnModified);
				m_kredit=value;
				
				if(this.FormInstrumente!= null && value.IsDispo) this.FormInstrumente.it &= DispoInstrumente;
				
				this.FormInstrumente.kredit=value;
				firma.Text=m_kredit.firma;
				bank.Text=m_kredit.bank;
				Bezeichnung.Text=m_kredit.bezeichnung;
				HausBank.Checked=m_kredit.Hausbankkredit;
				Haftungskreditbox.Checked = m_kredit.Haftungskredit;
				RecoveryRate.Recovery=m_kredit.RecoveryRate;
				RecoveryRateSanierung.Recovery=m_kredit.RecoveryRateSanierung;
				Wertansatz.SetDoubleValue(m_kredit.Wertansatz);
				Nominal.SetDoubleValue(m_kredit.nominal);
				Waehrung.SelectedRF=m_kredit.waehrung;
				KalenderBox.SelectedItem=m_kredit.kalender;
				// DateTimePicker throws for values below MinDateTime, so an earlier begin date is
				// replaced by today, which also changes the credit itself.
				if(DateTime.Compare(m_kredit.anfang, DateTimePicker.MinDateTime) < 0)
				{
					m_kredit.anfang=System.DateTime.Now.Date;
				}
				DateTimeBegin.Value=m_kredit.anfang;
				
				if(m_kredit!=null) m_kredit.Modified += new BaseKredit.ModifiedEventHandler(OnModified);

				for(int i=0; i<this.kredit.Phasen.Length; i++)
				{
					m_Controls[i].Phase=kredit.Phasen[i];
				}

				// With both grids hidden, table setup and UpdateZahlungsreihe do nothing for this
				// credit.
				DataGrid1.Visible=!(kredit.Phasen[0] is PhaseDispo ||
									kredit.Phasen[0] is PhaseABS   ||
									kredit.Phasen[0] is PhaseMezzanine);
				DataGrid2.Visible=DataGrid1.Visible;

				UpdatePhasen();
				InitTableBilanz();
				UnlockUpdate();
			}
			get
			{
				// Every read first copies UI values that have no change handler back into the
				// credit, so reading the property updates the object it returns.
				m_kredit.bezeichnung=Bezeichnung.Text;
				m_kredit.waehrung=Waehrung.SelectedRF;
				m_kredit.firma=firma.Text;
				m_kredit.bank=bank.Text;
				m_kredit.Hausbankkredit=HausBank.Checked;
				m_kredit.Haftungskredit = Haftungskreditbox.Checked;
				m_kredit.RecoveryRate=RecoveryRate.Recovery;
				m_kredit.RecoveryRateSanierung=RecoveryRateSanierung.Recovery;
				Wertansatz.GetDoubleValue(out m_kredit.Wertansatz);
				return m_kredit;
			}
		}

		public ZinsParam ZinsParam
		{
			set
			{
				m_zinsparam=value;
				// A null value throws here, because its factor inventory is read at once and
				// passed to the instrument editor for currency setup.
				this.SetupCurrency(value.Faktoreninventar);
			}

			get { return m_zinsparam; }
		}

        /// <summary>
        /// These fields are created and placed in InitializeComponent; firma and bank are copied to
        /// and from the credit only in the kredit property.
        /// </summary>
        protected System.Windows.Forms.CheckBox Haftungskreditbox;
        private System.Windows.Forms.TextBox firma;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox bank;
        private System.Windows.Forms.Label label7;
    }
}
