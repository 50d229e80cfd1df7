/*
 * A WinForms row control for viewing and editing one KreditLoeschung instrument: its name,
 * effective date, the amounts Tilgung, Erlass and Abloese, and the Final flag. Assigning the
 * instrument property fills the controls while m_set is true, so the change handlers do not write
 * those values back. After that, each edit goes straight from its handler into the held
 * instrument. The handlers dereference m_instrument, so the instrument must be assigned before the
 * user edits anything.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Framework;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Zusammenfassung für FormKreditLoeschung.
	/// </summary>
	public class FormKreditLoeschung : UserControl, IInstrumentControl, Evdavik.ICultureChanged
	{
		private Evdavik.BaseCtrl.DoubleBox Abloese;
		private System.Windows.Forms.TextBox Bezeichnung;
		private System.Windows.Forms.Button ButtonDelete;
		private System.Windows.Forms.DateTimePicker DateTimeEffektiv;
		private Evdavik.BaseCtrl.DoubleBox Erlass;
		private System.Windows.Forms.CheckBox Final;
		private System.Windows.Forms.Label Label1;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label Label3;
		private System.Windows.Forms.Label Label6;
		private System.Windows.Forms.Label LabelTyp;
		private System.Windows.Forms.Panel Panel1;
		private Evdavik.BaseCtrl.DoubleBox Schlusszahlung;
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		protected KreditLoeschung m_instrument;
		/// <summary>
		/// True only while the instrument setter fills the controls; the handlers check it to tell
		/// programmatic updates from user edits.
		/// </summary>
		protected bool              m_set;

		/// <summary>
		/// Read only in the constructor, so it must be set before an instance is created and
		/// affects only controls created afterwards.
		/// </summary>
		public	static bool		SimpleVersion = false;
		internal System.Windows.Forms.ErrorProvider errorProvider1;
	
		public FormKreditLoeschung()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			Evdavik.Basics.ResourceCulture.Handle(this);

			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			this.BackColor = Color.Transparent;

			// Panel1 holds the three amount boxes, the Final checkbox and their labels, so the
			// simple version shows only the name, the date and the delete button.
			if (SimpleVersion)
			{
				this.Panel1.Visible = false;
				this.Panel1.Enabled = false;
			}

			// Handlers are attached after InitializeComponent, so the designer's initial Text
			// assignments do not fire them.
			this.Abloese.TextChanged += new System.EventHandler(this.Abloese_TextChanged);
			this.Bezeichnung.TextChanged += new System.EventHandler(this.Bezeichnung_TextChanged);
			this.ButtonDelete.Click += new System.EventHandler(this.ButtonDelete_Click);
			this.DateTimeEffektiv.ValueChanged += new System.EventHandler(this.DateTimeEffektiv_ValueChanged);
			this.Erlass.TextChanged += new System.EventHandler(this.Erlass_TextChanged);
			this.Final.CheckedChanged += new System.EventHandler(this.Final_CheckedChanged);
			this.Schlusszahlung.TextChanged += new System.EventHandler(this.Schlusszahlung_TextChanged);
			Schlusszahlung.NumberFormat = teldarel.common.currency.N2;
			Abloese.NumberFormat = teldarel.common.currency.N2;
			Erlass.NumberFormat = teldarel.common.currency.N2;
		}

		private void Abloese_TextChanged(object sender, System.EventArgs e)
		{
			if (!m_set)
			{
				double val;
				this.Abloese.GetDoubleValue(out val);
				// Unlike the name and date handlers, the amount handlers do not call OnModified.
				m_instrument.Abloese = val;
			}
		}	// Abloese_TextChanged()

	
		private void Bezeichnung_TextChanged(object sender, System.EventArgs e)
		{
			m_instrument.Bezeichnung = Bezeichnung.Text;
			if (!m_set)
			{
				m_instrument.OnModified();
			}
		}	// Bezeichnung_TextChanged()


		private void ButtonDelete_Click(object sender, System.EventArgs e)
		{
			m_instrument.OnDeleteRequested();
		}	// ButtonDelete_Click()


		public Control Control()
		{
			return this;
		}	// Control()


		private void DateTimeEffektiv_ValueChanged(object sender, System.EventArgs e)
		{
			if (!m_set)
			{
				m_instrument.AnfangWirkung = DateTimeEffektiv.Value;
				m_instrument.OnModified();
			}
		}	// DateTimeEffektiv_ValueChanged()
	

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		private void Erlass_TextChanged(object sender, System.EventArgs e)
		{
			if (!m_set)
			{
				double val;
				Erlass.GetDoubleValue(out val);
				m_instrument.Erlass = val;
			}
		}	// Erlass_TextChanged()


		private void Final_CheckedChanged(object sender, System.EventArgs e)
		{
			if (!m_set)
			{
				m_instrument.Final = Final.Checked;
				// A final waiver covers the whole remaining debt, so the Erlass amount box is
				// disabled while Final is checked.
				Erlass.Enabled = !Final.Checked;
			}
		}	// Final_CheckedChanged()


		#region Vom Komponenten-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.Bezeichnung = new System.Windows.Forms.TextBox();
			this.LabelTyp = new System.Windows.Forms.Label();
			this.DateTimeEffektiv = new System.Windows.Forms.DateTimePicker();
			this.Label6 = new System.Windows.Forms.Label();
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.Label1 = new System.Windows.Forms.Label();
			this.Schlusszahlung = new Evdavik.BaseCtrl.DoubleBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.Erlass = new Evdavik.BaseCtrl.DoubleBox();
			this.Final = new System.Windows.Forms.CheckBox();
			this.Label3 = new System.Windows.Forms.Label();
			this.Abloese = new Evdavik.BaseCtrl.DoubleBox();
			this.Panel1 = new System.Windows.Forms.Panel();
			this.Panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// Bezeichnung
			// 
			this.Bezeichnung.Location = new System.Drawing.Point(34, 18);
			this.Bezeichnung.Name = "Bezeichnung";
			this.Bezeichnung.TabIndex = 1;
			this.Bezeichnung.Text = "";
			// 
			// LabelTyp
			// 
			this.LabelTyp.Location = new System.Drawing.Point(34, 2);
			this.LabelTyp.Name = "LabelTyp";
			this.LabelTyp.Size = new System.Drawing.Size(100, 16);
			this.LabelTyp.TabIndex = 3;
			this.LabelTyp.Text = "Sonderzahlung";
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
			this.ButtonDelete.BackgroundImage = global::norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
			this.ButtonDelete.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
			this.ButtonDelete.Location = new System.Drawing.Point(2, 2);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(28, 26);
			this.ButtonDelete.TabIndex = 30;
			// 
			// Label1
			// 
			this.Label1.BackColor = System.Drawing.Color.Transparent;
			this.Label1.Location = new System.Drawing.Point(0, 2);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(100, 16);
			this.Label1.TabIndex = 32;
			this.Label1.Text = "Sondertilgung";
			// 
			// Schlusszahlung
			// 
			this.Schlusszahlung.ErrorProvider = this.errorProvider1;
			this.Schlusszahlung.Location = new System.Drawing.Point(0, 18);
			this.Schlusszahlung.MaxValue = 1.7976931348623157E+308;
			this.Schlusszahlung.MinValue = -1.7976931348623157E+308;
			this.Schlusszahlung.Name = "Schlusszahlung";
			this.Schlusszahlung.TabIndex = 31;
			this.Schlusszahlung.Text = "";
			this.Schlusszahlung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label2
			// 
			this.Label2.BackColor = System.Drawing.Color.Transparent;
			this.Label2.Location = new System.Drawing.Point(104, 2);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(100, 16);
			this.Label2.TabIndex = 34;
			this.Label2.Text = "Schuldverzicht";
			// 
			// Erlass
			// 
			this.Erlass.ErrorProvider = this.errorProvider1;
			this.Erlass.Location = new System.Drawing.Point(104, 18);
			this.Erlass.MaxValue = 1.7976931348623157E+308;
			this.Erlass.MinValue = -1.7976931348623157E+308;
			this.Erlass.Name = "Erlass";
			this.Erlass.TabIndex = 33;
			this.Erlass.Text = "";
			this.Erlass.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Final
			// 
			this.Final.Location = new System.Drawing.Point(208, 16);
			this.Final.Name = "Final";
			this.Final.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
			this.Final.Size = new System.Drawing.Size(134, 24);
			this.Final.TabIndex = 35;
			this.Final.Text = "auf gesamte Restschuld verzichten";
			// 
			// Label3
			// 
			this.Label3.BackColor = System.Drawing.Color.Transparent;
			this.Label3.Location = new System.Drawing.Point(344, 2);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(100, 16);
			this.Label3.TabIndex = 37;
			this.Label3.Text = "Ablöse Investor";
			// 
			// Abloese
			// 
			this.Abloese.ErrorProvider = this.errorProvider1;
			this.Abloese.Location = new System.Drawing.Point(344, 16);
			this.Abloese.MaxValue = 1.7976931348623157E+308;
			this.Abloese.MinValue = -1.7976931348623157E+308;
			this.Abloese.Name = "Abloese";
			this.Abloese.TabIndex = 36;
			this.Abloese.Text = "";
			this.Abloese.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Panel1
			// 
			this.Panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.Abloese,
																				 this.Label1,
																				 this.Erlass,
																				 this.Final,
																				 this.Label3,
																				 this.Label2,
																				 this.Schlusszahlung});
			this.Panel1.Location = new System.Drawing.Point(216, 0);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(448, 40);
			this.Panel1.TabIndex = 38;
			// 
			// FormKreditLoeschung
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.Panel1,
																		  this.ButtonDelete,
																		  this.DateTimeEffektiv,
																		  this.Label6,
																		  this.LabelTyp,
																		  this.Bezeichnung});
			this.Name = "FormKreditLoeschung";
			this.Size = new System.Drawing.Size(662, 40);
			this.Panel1.ResumeLayout(false);
			this.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
			this.errorProvider1.ContainerControl = this;
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();

		}
		#endregion

		/// <summary>
		/// Re-reads all visible captions from the translator by key, replacing the German defaults
		/// set in the designer.
		/// </summary>
		public void OnCultureChanged()
		{
			Evdavik.ILocalizeString res = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			LabelTyp.Text = res["VC.Sonderzahlung"];
			Label6.Text = res["VC.Effektivdatum"];
			Label1.Text = res["VC.Sondertilgung"];
			Label2.Text = res["VC.Schuldverzicht"];
			Final.Text = res["VC.VerzichtAufGesamteRestschuld"];
			Label3.Text = res["VC.AbloeseInvestor"];
		}


		private void Schlusszahlung_TextChanged(object sender, System.EventArgs e)
		{
			if (!m_set)
			{
				double val;
				Schlusszahlung.GetDoubleValue(out val);
				// The box named Schlusszahlung feeds the instrument's Tilgung property.
				m_instrument.Tilgung = val;
			}
		}	// Schlusszahlung_TextChanged()


		/// <summary>
		/// Replaces the local errorProvider1 on all three amount boxes with a provider supplied by
		/// the host.
		/// </summary>
		public void SetErrorProvider(ErrorProvider ep)
		{
			Erlass.ErrorProvider = ep;
			Schlusszahlung.ErrorProvider = ep;
			Abloese.ErrorProvider = ep;
		}	// SetErrorProvider()


		#region IInstrumentControl Members

		public BaseInstrument instrument
		{
			get
			{
				// The getter copies the current name and date into the instrument, so callers see
				// them even if no change event has stored them yet.
				m_instrument.Bezeichnung = this.Bezeichnung.Text;
				m_instrument.AnfangWirkung = this.DateTimeEffektiv.Value;
				return m_instrument;
			}
			set
			{
				m_set = true;
				m_instrument = (KreditLoeschung)value;
				this.Bezeichnung.Text = m_instrument.Bezeichnung;

				// A DateTimePicker throws when given a date before MinDateTime. An unset date such
				// as DateTime.MinValue (year 1) is therefore replaced with the current time, and
				// that new value is also written into the instrument.
				if (DateTime.Compare(m_instrument.AnfangWirkung, DateTimePicker.MinDateTime) < 0)
				{
					m_instrument.AnfangWirkung = System.DateTime.Now;
				}
				this.DateTimeEffektiv.Value = m_instrument.AnfangWirkung;

				Schlusszahlung.SetDoubleValue(m_instrument.Tilgung);
				Abloese.SetDoubleValue(m_instrument.Abloese);
				Erlass.SetDoubleValue(m_instrument.Erlass);
				Final.Checked = m_instrument.Final;
				Erlass.Enabled = !m_instrument.Final;
				
				m_set = false;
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

		#endregion															

	}	// class FormKreditLoeschung()
} // namespace
