/*
 * Edits the dispo settings of a DispoParameter. SetDP stores the object and hands it, with the
 * annual statement and credit frame, to the embedded liquidity form. It then checks the radio
 * button that matches the object's DispoMethod. After that, the shared CheckedChanged handler
 * writes each button change straight back into the same object, so there is no separate save step.
 * SetCurrency also forwards the currency to the embedded form, and OnCultureChanged reloads the
 * visible captions through the translator.
 */
using System;
using System.Windows.Forms;
using teldarel.data;
using teldarel.KRahmen;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.BaseCtrl;
// (unused) using SKT = Evdavik.Translated;
// using Evdavik.FoundationCtrl;
// using Evdavik.NAFoundationCtrl;

using norlebex.Divers;
// (the keys are KS.*) using KS;
namespace norlebex.KreditSpiegel
{
	#region implementation
	public class FormDispoParameter : BaseControl, ICultureChanged
	{
		#region member variables

		/// <summary>
		/// The parameter object is edited in place; it is null until SetDP runs, and the radio
		/// handler writes through it.
		/// </summary>
		DispoParameter m_dp;

		#endregion
		#region Konstruktoren, Destructoren

		public FormDispoParameter()
		{
			InitializeComponent();
			// This runs after InitializeComponent, so every label and button already exists when
			// the control is handed over.
			ResourceCulture.Handle(this);
		}

		#endregion

		#region Windows-code
		internal System.Windows.Forms.ErrorProvider ErrorProvider1;
		internal System.Windows.Forms.RadioButton AbsolutButton;
		internal System.Windows.Forms.RadioButton GewichtButton;
		internal System.Windows.Forms.RadioButton ZinsButton;
		internal System.Windows.Forms.Label Label14;
		private System.Windows.Forms.Label Label8;
		private System.Windows.Forms.Label Label4;
		#endregion

		#region IControllable Member

		public void OnCultureChanged()
		{
			ILocalizeString T = Evdavik.Services._CentralServices.Translator(Central.Instance);
			AbsolutButton.Text = T["VC.AbsolutGleichverteilt"];
			GewichtButton.Text = T["VC.ProportionalAushaftung"];
			ZinsButton.Text = T["VC.NachZinssatz"];
			Label14.Text = T["VC.KontokorrentAusnutzung"];
			Label8.Text = T["VC.AktuellerKontokorrentrahmen"];
			Label4.Text = T["Kreditrahmen.SchwelleHoheLiquideMittelZurKontokorrenttilgungBenutzenNull"];
		}

		#endregion

		#region Datenbindung

		public void SetCurrency(INumberConvertible<double> currency) {
			formLiquiditaetsParameter1.SetCurrency(currency);
			// Only cur8 is updated here; cur6 keeps the symbol set in InitializeComponent.
			cur8.Text = currency.text();
		}
		public void SetDP(DispoParameter dp, Jahresabschluss j, Kreditrahmen kr) {
			m_dp = dp;
			formLiquiditaetsParameter1.SetDP(dp,j,kr);
			// m_dp is assigned before these lines because setting Checked raises CheckedChanged,
			// and that handler writes back into m_dp. For example, with DispoMethod Zins the Zins
			// button turns on and the handler stores Zins again.
			ZinsButton.Checked = (m_dp.DispoMethod==DispoMethod.Zins);
			GewichtButton.Checked = (m_dp.DispoMethod==DispoMethod.Proportional);
			AbsolutButton.Checked = (m_dp.DispoMethod==DispoMethod.Absolute);
		}
		#endregion
		#region Clean-up

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		private System.ComponentModel.IContainer components;
		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Controls
		internal System.Windows.Forms.TextBox MaxLimi;
		private System.Windows.Forms.Panel Panel4;
		private System.Windows.Forms.Label cur8;
		internal System.Windows.Forms.Label KontokorrentAktuell;
		private System.Windows.Forms.Label cur6;
		#endregion
		private FormLiquiditaetsParameter formLiquiditaetsParameter1;
		#region eigener Code
		/// <summary>
		/// Wired to all three buttons, so this one handler sees every choice; while one button is
		/// turning off and another on, the last check wins.
		/// </summary>
		private void ZinsButton_CheckedChanged(object sender, EventArgs e)
		{
			if (ZinsButton.Checked)
			{
				m_dp.DispoMethod=DispoMethod.Zins;
			}
			if (GewichtButton.Checked)
			{
				m_dp.DispoMethod=DispoMethod.Proportional;
			}
			if (AbsolutButton.Checked)
			{
				m_dp.DispoMethod=DispoMethod.Absolute;
			}
		}
		#endregion
		#region initialization
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
			this.AbsolutButton = new System.Windows.Forms.RadioButton();
			this.GewichtButton = new System.Windows.Forms.RadioButton();
			this.ZinsButton = new System.Windows.Forms.RadioButton();
			this.Label14 = new System.Windows.Forms.Label();
			this.Panel4 = new System.Windows.Forms.Panel();
			this.cur8 = new System.Windows.Forms.Label();
			this.KontokorrentAktuell = new System.Windows.Forms.Label();
			this.Label8 = new System.Windows.Forms.Label();
			this.cur6 = new System.Windows.Forms.Label();
			this.MaxLimi = new System.Windows.Forms.TextBox();
			this.Label4 = new System.Windows.Forms.Label();
			this.formLiquiditaetsParameter1 = new norlebex.KreditSpiegel.FormLiquiditaetsParameter();
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
			this.SuspendLayout();
			// 
			// ErrorProvider1
			// 
			this.ErrorProvider1.ContainerControl = this;
			// 
			// AbsolutButton
			// 
			this.AbsolutButton.AutoSize = true;
			this.AbsolutButton.Location = new System.Drawing.Point(163, 683);
			this.AbsolutButton.Name = "AbsolutButton";
			this.AbsolutButton.Size = new System.Drawing.Size(121, 17);
			this.AbsolutButton.TabIndex = 62;
			this.AbsolutButton.TabStop = true;
			this.AbsolutButton.Text = "absolut gleichverteilt";
			this.AbsolutButton.UseVisualStyleBackColor = true;
			this.AbsolutButton.CheckedChanged += new System.EventHandler(this.ZinsButton_CheckedChanged);
			// 
			// GewichtButton
			// 
			this.GewichtButton.AutoSize = true;
			this.GewichtButton.Location = new System.Drawing.Point(163, 660);
			this.GewichtButton.Name = "GewichtButton";
			this.GewichtButton.Size = new System.Drawing.Size(138, 17);
			this.GewichtButton.TabIndex = 61;
			this.GewichtButton.TabStop = true;
			this.GewichtButton.Text = "Proportional Aushaftung";
			this.GewichtButton.UseVisualStyleBackColor = true;
			this.GewichtButton.CheckedChanged += new System.EventHandler(this.ZinsButton_CheckedChanged);
			// 
			// ZinsButton
			// 
			this.ZinsButton.AutoSize = true;
			this.ZinsButton.Location = new System.Drawing.Point(163, 637);
			this.ZinsButton.Name = "ZinsButton";
			this.ZinsButton.Size = new System.Drawing.Size(91, 17);
			this.ZinsButton.TabIndex = 60;
			this.ZinsButton.TabStop = true;
			this.ZinsButton.Text = "nach Zinssatz";
			this.ZinsButton.UseVisualStyleBackColor = true;
			this.ZinsButton.CheckedChanged += new System.EventHandler(this.ZinsButton_CheckedChanged);
			// 
			// Label14
			// 
			this.Label14.AutoSize = true;
			this.Label14.Location = new System.Drawing.Point(18, 662);
			this.Label14.Name = "Label14";
			this.Label14.Size = new System.Drawing.Size(127, 13);
			this.Label14.TabIndex = 58;
			this.Label14.Text = "Kontokorrent-Ausnutzung";
			// 
			// Panel4
			// 
			this.Panel4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Panel4.Location = new System.Drawing.Point(9, 585);
			this.Panel4.Name = "Panel4";
			this.Panel4.Size = new System.Drawing.Size(429, 4);
			this.Panel4.TabIndex = 57;
			// 
			// cur8
			// 
			this.cur8.AutoSize = true;
			this.cur8.Location = new System.Drawing.Point(295, 563);
			this.cur8.Name = "cur8";
			this.cur8.Size = new System.Drawing.Size(13, 13);
			this.cur8.TabIndex = 36;
			this.cur8.Text = "€";
			// 
			// KontokorrentAktuell
			// 
			this.KontokorrentAktuell.Location = new System.Drawing.Point(211, 563);
			this.KontokorrentAktuell.Name = "KontokorrentAktuell";
			this.KontokorrentAktuell.Size = new System.Drawing.Size(78, 18);
			this.KontokorrentAktuell.TabIndex = 35;
			this.KontokorrentAktuell.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// Label8
			// 
			this.Label8.Location = new System.Drawing.Point(15, 563);
			this.Label8.Name = "Label8";
			this.Label8.Size = new System.Drawing.Size(182, 16);
			this.Label8.TabIndex = 34;
			this.Label8.Text = "aktueller Kontokorrentrahmen";
			// 
			// cur6
			// 
			this.cur6.AutoSize = true;
			this.cur6.Location = new System.Drawing.Point(293, 607);
			this.cur6.Name = "cur6";
			this.cur6.Size = new System.Drawing.Size(13, 13);
			this.cur6.TabIndex = 30;
			this.cur6.Text = "€";
			// 
			// MaxLimi
			// 
			this.MaxLimi.Location = new System.Drawing.Point(201, 603);
			this.MaxLimi.Name = "MaxLimi";
			this.MaxLimi.Size = new System.Drawing.Size(86, 20);
			this.MaxLimi.TabIndex = 29;
			this.MaxLimi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// Label4
			// 
			this.Label4.Location = new System.Drawing.Point(15, 595);
			this.Label4.Name = "Label4";
			this.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.Label4.Size = new System.Drawing.Size(178, 38);
			this.Label4.TabIndex = 28;
			this.Label4.Text = "Schwelle ab der hohe liquide Mittel zur Kontokorrenttilgung benutzt werden (0=ni" +
    "e)";
			// 
			// formLiquiditaetsParameter1
			// 
			this.formLiquiditaetsParameter1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.formLiquiditaetsParameter1.AutoScroll = true;
			this.formLiquiditaetsParameter1.Location = new System.Drawing.Point(0, 0);
			this.formLiquiditaetsParameter1.Name = "formLiquiditaetsParameter1";
			this.formLiquiditaetsParameter1.Size = new System.Drawing.Size(448, 557);
			this.formLiquiditaetsParameter1.TabIndex = 63;
			// 
			// FormDispoParameter
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.formLiquiditaetsParameter1);
			this.Controls.Add(this.ZinsButton);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.MaxLimi);
			this.Controls.Add(this.cur6);
			this.Controls.Add(this.AbsolutButton);
			this.Controls.Add(this.Label8);
			this.Controls.Add(this.GewichtButton);
			this.Controls.Add(this.KontokorrentAktuell);
			this.Controls.Add(this.cur8);
			this.Controls.Add(this.Label14);
			this.Controls.Add(this.Panel4);
			this.Name = "FormDispoParameter";
			this.Size = new System.Drawing.Size(448, 708);
			((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
	#endregion
}
