/*
 * Edits a log-normal illustration's expected value and standard deviation, where the deviation is
 * given either as a percentage or as an absolute currency amount. The binder connects the three
 * input boxes to the parameter object, and the two radio buttons record which deviation form is
 * active. Editing either deviation box selects its radio button, which writes the mode back to the
 * parameter.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Evdavik.BaseCtrl;

namespace Evdavik.Distribution
{
	public class EditorLogNormal: EditControl
	{
		/// <summary>
		/// Null when SetParameter receives some other Illustration type; radio changes are then not
		/// stored anywhere.
		/// </summary>
		IllustrateLogNormal m_param = null;

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		internal System.Windows.Forms.Label cur2;
		internal System.Windows.Forms.Label LHoehe;
		internal System.Windows.Forms.Label percent1;
		internal Evdavik.BaseCtrl.DoubleBox StdAbwAbsolute;
		internal System.Windows.Forms.Label cur1;
		internal System.Windows.Forms.Label LStreuung;
		internal Evdavik.BaseCtrl.DoubleBox hoehe;
		internal System.Windows.Forms.RadioButton RadioRelative;
		internal Evdavik.BaseCtrl.PercentBox StdAbwRelative;
		internal System.Windows.Forms.RadioButton RadioAbsolute;
		internal System.Windows.Forms.ErrorProvider errorProvider1;

			
		#region Konstruktoren und Destruktoren
		public EditorLogNormal()
		{
			InitializeComponent();

            // Each binding pairs an input box and a property name of IllustrateLogNormal with a
            // unit label and a format kind.
            m_binder = new teldarel.common.FormattedBinder(typeof(IllustrateLogNormal));
            m_binder.AddBinding(this.hoehe, "ew", this.cur1, "currency");
            m_binder.AddBinding(this.StdAbwAbsolute, "DevAbsolute", this.cur2, "currency");
            m_binder.AddBinding(this.StdAbwRelative, "DevRelative", this.percent1, "percent");
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}
		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.cur2 = new System.Windows.Forms.Label();
            this.LHoehe = new System.Windows.Forms.Label();
            this.percent1 = new System.Windows.Forms.Label();
            this.StdAbwAbsolute = new Evdavik.BaseCtrl.DoubleBox();
            this.cur1 = new System.Windows.Forms.Label();
            this.LStreuung = new System.Windows.Forms.Label();
            this.hoehe = new Evdavik.BaseCtrl.DoubleBox();
            this.RadioRelative = new System.Windows.Forms.RadioButton();
            this.StdAbwRelative = new Evdavik.BaseCtrl.PercentBox();
            this.RadioAbsolute = new System.Windows.Forms.RadioButton();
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
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize));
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
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(261, 66);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // cur2
            // 
            this.cur2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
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
            this.LHoehe.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LHoehe.Name = "LHoehe";
            this.LHoehe.Size = new System.Drawing.Size(80, 13);
            this.LHoehe.TabIndex = 37;
            this.LHoehe.Text = "Erwartungswert";
            // 
            // percent1
            // 
            this.percent1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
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
            this.StdAbwAbsolute.Format = null;
            this.StdAbwAbsolute.Location = new System.Drawing.Point(137, 45);
            this.StdAbwAbsolute.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.StdAbwAbsolute.MaxExclusive = false;
            this.StdAbwAbsolute.MinExclusive = false;
            this.StdAbwAbsolute.MinValue = 0;
            this.StdAbwAbsolute.Name = "StdAbwAbsolute";
            this.StdAbwAbsolute.Size = new System.Drawing.Size(100, 20);
            this.StdAbwAbsolute.TabIndex = 43;
            this.StdAbwAbsolute.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.StdAbwAbsolute.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.StdAbwAbsolute_ValueValidated);
            // 
            // cur1
            // 
            this.cur1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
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
            this.LStreuung.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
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
            this.hoehe.Format = null;
            this.hoehe.Location = new System.Drawing.Point(137, 1);
            this.hoehe.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.hoehe.MaxExclusive = false;
            this.hoehe.MinExclusive = false;
            this.hoehe.Name = "hoehe";
            this.hoehe.Size = new System.Drawing.Size(100, 20);
            this.hoehe.TabIndex = 38;
            this.hoehe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // RadioRelative
            // 
            this.RadioRelative.AutoSize = true;
            this.RadioRelative.Location = new System.Drawing.Point(117, 26);
            this.RadioRelative.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            this.RadioRelative.Name = "RadioRelative";
            this.RadioRelative.Size = new System.Drawing.Size(14, 13);
            this.RadioRelative.TabIndex = 45;
            this.RadioRelative.CheckedChanged += new System.EventHandler(this.RadioRelative_CheckedChanged);
            // 
            // StdAbwRelative
            // 
            this.StdAbwRelative.AllowNull = false;
            this.StdAbwRelative.AutoErrorProvider = false;
            this.StdAbwRelative.ErrorProvider = this.errorProvider1;
            this.StdAbwRelative.Format = null;
            this.StdAbwRelative.Location = new System.Drawing.Point(137, 23);
            this.StdAbwRelative.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.StdAbwRelative.MaxExclusive = false;
            this.StdAbwRelative.MinExclusive = false;
            this.StdAbwRelative.MinValue = 0;
            this.StdAbwRelative.Name = "StdAbwRelative";
            this.StdAbwRelative.Size = new System.Drawing.Size(62, 20);
            this.StdAbwRelative.TabIndex = 40;
            this.StdAbwRelative.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.StdAbwRelative.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.StdAbwRelative_ValueValidated);
            // 
            // RadioAbsolute
            // 
            this.RadioAbsolute.AutoSize = true;
            this.RadioAbsolute.Location = new System.Drawing.Point(117, 48);
            this.RadioAbsolute.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            this.RadioAbsolute.Name = "RadioAbsolute";
            this.RadioAbsolute.Size = new System.Drawing.Size(14, 13);
            this.RadioAbsolute.TabIndex = 46;
            // 
            // EditorLogNormal
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EditorLogNormal";
            this.Size = new System.Drawing.Size(264, 69);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		/// <summary>
		/// Only the two row captions are translated here.
		/// </summary>
		public override void OnCultureChanged()
		{
			ILocalizeString l = Central.Instance.Get<ILocalizeString>(Sole.Translator);
			LHoehe.Text = l["Szenario.Normal.EW"];
			LStreuung.Text = l["Szenario.Normal.StdAbw"];
		}

		/// <summary>
		/// Both radios share one parent, so checking one clears the other. That raises
		/// RadioRelative_CheckedChanged, which writes back the value that was just read.
		/// </summary>
		public override void SetParameter(Illustration value, teldarel.common.INumberFormatCluster nfc)
		{
			base.SetParameter (value, nfc);

			m_param = value as IllustrateLogNormal;
			if (m_param != null)
			{
                RadioAbsolute.Checked = m_param.Absolute;
                RadioRelative.Checked = ! m_param.Absolute;
			}
		}

        /// <summary>
        /// The deviation box edited last decides the mode.
        /// </summary>
        private void StdAbwRelative_ValueValidated(double newvalue)
        {
            RadioRelative.Checked = true;
        }

        private void StdAbwAbsolute_ValueValidated(double newvalue)
        {
            RadioAbsolute.Checked = true;
        }

        /// <summary>
        /// Only this radio has a handler. Any switch between the two radios toggles RadioRelative,
        /// so this single handler covers both directions.
        /// </summary>
        private void RadioRelative_CheckedChanged(object sender, EventArgs e)
        {
            if (m_param != null)
            {
                m_param.Absolute = RadioAbsolute.Checked;
            }
        }
    }
}
