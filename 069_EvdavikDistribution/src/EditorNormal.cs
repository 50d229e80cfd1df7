/*
 * Edits normal distribution parameters: the expected value is bound through the base binder to
 * "EW" with a currency format, while the standard deviation is kept by hand in two boxes, relative
 * as percent and absolute as currency. Validating either box stores that value on the illustration
 * and selects its radio button. Unless ew is 0, it then refreshes the other box from the
 * illustration's conversion. The radio pair records in Absolute which form is authoritative.
 */
using System;
using System.Windows.Forms;
using teldarel.common;
using Evdavik.BaseCtrl;

namespace Evdavik.Distribution
{
	public class EditorNormal : EditControl
	{
		IllustrateNormal m_param;

		private System.ComponentModel.IContainer components;
		private TableLayoutPanel tableLayoutPanel1;
		internal Label cur2;
		internal Label LHoehe;
		internal Label percent1;
		internal DoubleBox StdAbwAbsolute;
		internal Label cur1;
		internal Label LStreuung;
		internal DoubleBox hoehe;
		internal RadioButton RadioRelative;
		internal DoubleBox StdAbwRelative;
		internal RadioButton RadioAbsolute;
		internal ErrorProvider errorProvider1;

		public EditorNormal()
		{
			InitializeComponent();
			m_binder = new FormattedBinder (typeof(IllustrateNormal));
			m_binder.AddBinding ( hoehe, "EW", cur1, "currency");
			Evdavik.Basics.ResourceCulture.Handle  (this);
			
			StdAbwAbsolute.ValueValidated	+= StdAbwAbsolute_ValueValidated ;
			StdAbwRelative.ValueValidated	+= StdAbwRelative_ValueValidated ;
		}

		void StdAbwRelative_ValueValidated( double newvalue)
		{
			RadioRelative.Checked = true;
			if (m_param != null)
			{
				m_param.DevRelative =  newvalue;
				// When ew is 0 the counterpart box is not refreshed and keeps its old text.
				if (m_param.ew != 0)
					StdAbwAbsolute.SetDoubleValue( m_param.GetDevAbsolute());
			}
		}

		void StdAbwAbsolute_ValueValidated( double newvalue)
		{
			RadioAbsolute.Checked = true;
			if (m_param != null)
			{
				m_param.DevAbsolute = newvalue;
				if (m_param.ew != 0)
					StdAbwRelative.SetDoubleValue( m_param.GetDevRelative());
			}
		}

		public override void OnCultureChanged()
		{
			ILocalizeString S = Evdavik.Services._CentralServices.Translator(Central.Instance);
			LHoehe.Text = S["Szenario.Normal.EW"];
			LStreuung.Text = S["Szenario.Normal.StdAbw"];
		}

		public override void SetParameter(Illustration value, teldarel.common.INumberFormatCluster nfc)
		{
			base.SetParameter (value, nfc);
			// A value that is not IllustrateNormal leaves m_param null, so the validation handlers
			// then only move the radio buttons.
			m_param = value as IllustrateNormal;
			if (m_param != null)
			{
				StdAbwAbsolute.NumberFormat = nfc["currency"];
				StdAbwRelative.NumberFormat = nfc["percent"];
				StdAbwRelative.SetDoubleValue (m_param.GetDevRelative() );
				StdAbwAbsolute.SetDoubleValue (m_param.GetDevAbsolute());
				RadioAbsolute.Checked = m_param.Absolute;
				RadioRelative.Checked = !m_param.Absolute;
			}
		}

		/// <summary>
		/// Both radios sit in one panel and toggle each other, so this single handler sees every
		/// switch; it always reads RadioAbsolute.
		/// </summary>
		private void RadioRelative_CheckedChanged(object sender, EventArgs e)
		{
			if (m_param != null)
				m_param.Absolute = RadioAbsolute.Checked;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.errorProvider1 = new ErrorProvider(this.components);
			this.tableLayoutPanel1 = new TableLayoutPanel();
			this.cur2 = new Label();
			this.LHoehe = new Label();
			this.percent1 = new Label();
			this.StdAbwAbsolute = new DoubleBox();
			this.cur1 = new Label();
			this.LStreuung = new Label();
			this.hoehe = new DoubleBox();
			this.RadioRelative = new RadioButton();
			this.StdAbwRelative = new PercentBox();
			this.RadioAbsolute = new RadioButton();
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// errorProvider1
			// 
			this.errorProvider1.ContainerControl = this;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.AutoSize = true;
			this.tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.tableLayoutPanel1.ColumnCount = 4;
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.Controls.Add(this.cur2, 3, 2);
			this.tableLayoutPanel1.Controls.Add(this.LHoehe, 0, 0);
			this.tableLayoutPanel1.Controls.Add(this.percent1, 3, 1);
			this.tableLayoutPanel1.Controls.Add(this.StdAbwAbsolute, 2, 2);
			this.tableLayoutPanel1.Controls.Add(this.cur1, 3, 0);
			this.tableLayoutPanel1.Controls.Add(this.LStreuung, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.hoehe, 2, 0);
			this.tableLayoutPanel1.Controls.Add(this.RadioRelative, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.StdAbwRelative, 2, 1);
			this.tableLayoutPanel1.Controls.Add(this.RadioAbsolute, 1, 2);
			this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 3;
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(261, 66);
			this.tableLayoutPanel1.TabIndex = 0;
			// 
			// cur2
			// 
			this.cur2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.cur2.AutoSize = true;
			this.cur2.Location = new System.Drawing.Point(243, 44);
			this.cur2.Name = "cur2";
			this.cur2.Size = new System.Drawing.Size(13, 22);
			this.cur2.TabIndex = 44;
			this.cur2.Text = "€";
			this.cur2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LHoehe
			// 
			this.LHoehe.AutoSize = true;
			this.LHoehe.BackColor = System.Drawing.Color.Transparent;
			this.LHoehe.Location = new System.Drawing.Point(3, 4);
			this.LHoehe.Margin = new Padding(3, 4, 3, 0);
			this.LHoehe.Name = "LHoehe";
			this.LHoehe.Size = new System.Drawing.Size(80, 13);
			this.LHoehe.TabIndex = 37;
			this.LHoehe.Text = "Erwartungswert";
			// 
			// percent1
			// 
			this.percent1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.percent1.AutoSize = true;
			this.percent1.Location = new System.Drawing.Point(243, 22);
			this.percent1.Name = "percent1";
			this.percent1.Size = new System.Drawing.Size(15, 22);
			this.percent1.TabIndex = 41;
			this.percent1.Text = "%";
			this.percent1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// StdAbwAbsolute
			// 
			this.StdAbwAbsolute.AllowNull = false;
			this.StdAbwAbsolute.AutoErrorProvider = false;
			this.StdAbwAbsolute.ErrorProvider = this.errorProvider1;
			this.StdAbwAbsolute.Location = new System.Drawing.Point(137, 45);
			this.StdAbwAbsolute.Margin = new Padding(3, 1, 3, 1);
			this.StdAbwAbsolute.MaxExclusive = false;
			this.StdAbwAbsolute.MinExclusive = false;
			this.StdAbwAbsolute.MinValue = 0D;
			this.StdAbwAbsolute.Name = "StdAbwAbsolute";
			this.StdAbwAbsolute.Size = new System.Drawing.Size(100, 20);
			this.StdAbwAbsolute.TabIndex = 43;
			this.StdAbwAbsolute.TextAlign = HorizontalAlignment.Right;
			// 
			// cur1
			// 
			this.cur1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.cur1.AutoSize = true;
			this.cur1.Location = new System.Drawing.Point(243, 0);
			this.cur1.Name = "cur1";
			this.cur1.Size = new System.Drawing.Size(13, 22);
			this.cur1.TabIndex = 39;
			this.cur1.Text = "€";
			this.cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LStreuung
			// 
			this.LStreuung.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.LStreuung.AutoSize = true;
			this.LStreuung.Location = new System.Drawing.Point(3, 22);
			this.LStreuung.Name = "LStreuung";
			this.tableLayoutPanel1.SetRowSpan(this.LStreuung, 2);
			this.LStreuung.Size = new System.Drawing.Size(108, 44);
			this.LStreuung.TabIndex = 42;
			this.LStreuung.Text = "Standardabweichung";
			this.LStreuung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// hoehe
			// 
			this.hoehe.AllowNull = false;
			this.hoehe.AutoErrorProvider = false;
			this.hoehe.ErrorProvider = this.errorProvider1;
			this.hoehe.Location = new System.Drawing.Point(137, 1);
			this.hoehe.Margin = new Padding(3, 1, 3, 1);
			this.hoehe.MaxExclusive = false;
			this.hoehe.MinExclusive = false;
			this.hoehe.Name = "hoehe";
			this.hoehe.Size = new System.Drawing.Size(100, 20);
			this.hoehe.TabIndex = 38;
			this.hoehe.TextAlign = HorizontalAlignment.Right;
			// 
			// RadioRelative
			// 
			this.RadioRelative.AutoSize = true;
			this.RadioRelative.Location = new System.Drawing.Point(117, 26);
			this.RadioRelative.Margin = new Padding(3, 4, 3, 3);
			this.RadioRelative.Name = "RadioRelative";
			this.RadioRelative.Size = new System.Drawing.Size(14, 13);
			this.RadioRelative.TabIndex = 45;
			this.RadioRelative.CheckedChanged += new EventHandler(this.RadioRelative_CheckedChanged);
			// 
			// StdAbwRelative
			// 
			this.StdAbwRelative.AllowNull = false;
			this.StdAbwRelative.AutoErrorProvider = false;
			this.StdAbwRelative.ErrorProvider = this.errorProvider1;
			this.StdAbwRelative.Location = new System.Drawing.Point(137, 23);
			this.StdAbwRelative.Margin = new Padding(3, 1, 3, 1);
			this.StdAbwRelative.MaxExclusive = false;
			this.StdAbwRelative.MinExclusive = false;
			this.StdAbwRelative.Name = "StdAbwRelative";
			this.StdAbwRelative.Size = new System.Drawing.Size(62, 20);
			this.StdAbwRelative.TabIndex = 40;
			this.StdAbwRelative.TextAlign = HorizontalAlignment.Right;
			// 
			// RadioAbsolute
			// 
			this.RadioAbsolute.AutoSize = true;
			this.RadioAbsolute.Location = new System.Drawing.Point(117, 48);
			this.RadioAbsolute.Margin = new Padding(3, 4, 3, 3);
			this.RadioAbsolute.Name = "RadioAbsolute";
			this.RadioAbsolute.Size = new System.Drawing.Size(14, 13);
			this.RadioAbsolute.TabIndex = 46;
			// 
			// EditorNormal
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.AutoSize = true;
			this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.Controls.Add(this.tableLayoutPanel1);
			this.Name = "EditorNormal";
			this.Size = new System.Drawing.Size(264, 69);
			((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
