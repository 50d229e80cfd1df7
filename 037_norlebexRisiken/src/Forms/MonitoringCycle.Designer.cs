namespace norlebex.Risiken.Forms
{
	partial class MonitoringCycle
	{
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.GroupBox LZyklus;
		private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
		internal System.Windows.Forms.RadioButton Zyklus1;
		internal System.Windows.Forms.DateTimePicker LetzteUeberwachung;
		internal System.Windows.Forms.Label LDatum;
		internal System.Windows.Forms.RadioButton Zyklus8;
		internal System.Windows.Forms.RadioButton Zyklus7;
		internal System.Windows.Forms.RadioButton Zyklus6;
		internal System.Windows.Forms.RadioButton Zyklus5;
		internal System.Windows.Forms.RadioButton Zyklus4;
		internal System.Windows.Forms.RadioButton Zyklus3;
		internal System.Windows.Forms.RadioButton Zyklus2;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;

		protected override void Dispose(bool disposing)
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.LZyklus = new System.Windows.Forms.GroupBox();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
			this.LDatum = new System.Windows.Forms.Label();
			this.LetzteUeberwachung = new System.Windows.Forms.DateTimePicker();
			this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
			this.Zyklus1 = new System.Windows.Forms.RadioButton();
			this.Zyklus2 = new System.Windows.Forms.RadioButton();
			this.Zyklus3 = new System.Windows.Forms.RadioButton();
			this.Zyklus4 = new System.Windows.Forms.RadioButton();
			this.Zyklus5 = new System.Windows.Forms.RadioButton();
			this.Zyklus6 = new System.Windows.Forms.RadioButton();
			this.Zyklus7 = new System.Windows.Forms.RadioButton();
			this.Zyklus8 = new System.Windows.Forms.RadioButton();
			this.LZyklus.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.flowLayoutPanel2.SuspendLayout();
			this.flowLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// LZyklus
			// 
			this.LZyklus.AutoSize = true;
			this.LZyklus.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.LZyklus.BackColor = System.Drawing.Color.Transparent;
			this.LZyklus.Controls.Add(this.tableLayoutPanel1);
			this.LZyklus.Location = new System.Drawing.Point(0, 0);
			this.LZyklus.Name = "LZyklus";
			this.LZyklus.Size = new System.Drawing.Size(552, 88);
			this.LZyklus.TabIndex = 6;
			this.LZyklus.TabStop = false;
			this.LZyklus.Text = "Überwachungszyklus";
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.AutoSize = true;
			this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tableLayoutPanel1.ColumnCount = 1;
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel2, 0, 1);
			this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel1, 0, 0);
			this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 16);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 2;
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanel1.Size = new System.Drawing.Size(543, 53);
			this.tableLayoutPanel1.TabIndex = 12;
			// 
			// flowLayoutPanel2
			// 
			this.flowLayoutPanel2.AutoSize = true;
			this.flowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.flowLayoutPanel2.Controls.Add(this.LDatum);
			this.flowLayoutPanel2.Controls.Add(this.LetzteUeberwachung);
			this.flowLayoutPanel2.Location = new System.Drawing.Point(3, 28);
			this.flowLayoutPanel2.Name = "flowLayoutPanel2";
			this.flowLayoutPanel2.Size = new System.Drawing.Size(302, 22);
			this.flowLayoutPanel2.TabIndex = 11;
			this.flowLayoutPanel2.WrapContents = false;
			// 
			// LDatum
			// 
			this.LDatum.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.LDatum.AutoSize = true;
			this.LDatum.Location = new System.Drawing.Point(3, 1);
			this.LDatum.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.LDatum.Name = "LDatum";
			this.LDatum.Size = new System.Drawing.Size(190, 20);
			this.LDatum.TabIndex = 8;
			this.LDatum.Text = "Überwachung zuletzt durchgeführt am:";
			this.LDatum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// LetzteUeberwachung
			// 
			this.LetzteUeberwachung.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.LetzteUeberwachung.Location = new System.Drawing.Point(199, 1);
			this.LetzteUeberwachung.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.LetzteUeberwachung.Name = "LetzteUeberwachung";
			this.LetzteUeberwachung.ShowCheckBox = true;
			this.LetzteUeberwachung.Size = new System.Drawing.Size(100, 20);
			this.LetzteUeberwachung.TabIndex = 9;
			this.LetzteUeberwachung.Validated += new System.EventHandler(this.LetzteUeberwachung_Validated);
			// 
			// flowLayoutPanel1
			// 
			this.flowLayoutPanel1.AutoSize = true;
			this.flowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.flowLayoutPanel1.Controls.Add(this.Zyklus1);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus2);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus3);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus4);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus5);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus6);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus7);
			this.flowLayoutPanel1.Controls.Add(this.Zyklus8);
			this.flowLayoutPanel1.Location = new System.Drawing.Point(3, 3);
			this.flowLayoutPanel1.Name = "flowLayoutPanel1";
			this.flowLayoutPanel1.Size = new System.Drawing.Size(537, 19);
			this.flowLayoutPanel1.TabIndex = 10;
			this.flowLayoutPanel1.WrapContents = false;
			// 
			// Zyklus1
			// 
			this.Zyklus1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus1.AutoSize = true;
			this.Zyklus1.Location = new System.Drawing.Point(3, 1);
			this.Zyklus1.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus1.Name = "Zyklus1";
			this.Zyklus1.Size = new System.Drawing.Size(77, 17);
			this.Zyklus1.TabIndex = 0;
			this.Zyklus1.TabStop = true;
			this.Zyklus1.Text = "Zwei Jahre";
			// 
			// Zyklus2
			// 
			this.Zyklus2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus2.AutoSize = true;
			this.Zyklus2.Location = new System.Drawing.Point(86, 1);
			this.Zyklus2.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus2.Name = "Zyklus2";
			this.Zyklus2.Size = new System.Drawing.Size(45, 17);
			this.Zyklus2.TabIndex = 1;
			this.Zyklus2.Text = "Jahr";
			// 
			// Zyklus3
			// 
			this.Zyklus3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus3.AutoSize = true;
			this.Zyklus3.Location = new System.Drawing.Point(137, 1);
			this.Zyklus3.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus3.Name = "Zyklus3";
			this.Zyklus3.Size = new System.Drawing.Size(64, 17);
			this.Zyklus3.TabIndex = 2;
			this.Zyklus3.Text = "Halbjahr";
			// 
			// Zyklus4
			// 
			this.Zyklus4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus4.AutoSize = true;
			this.Zyklus4.Location = new System.Drawing.Point(207, 1);
			this.Zyklus4.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus4.Name = "Zyklus4";
			this.Zyklus4.Size = new System.Drawing.Size(59, 17);
			this.Zyklus4.TabIndex = 3;
			this.Zyklus4.Text = "Quartal";
			// 
			// Zyklus5
			// 
			this.Zyklus5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus5.AutoSize = true;
			this.Zyklus5.Location = new System.Drawing.Point(272, 1);
			this.Zyklus5.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus5.Name = "Zyklus5";
			this.Zyklus5.Size = new System.Drawing.Size(55, 17);
			this.Zyklus5.TabIndex = 4;
			this.Zyklus5.Text = "Monat";
			// 
			// Zyklus6
			// 
			this.Zyklus6.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus6.AutoSize = true;
			this.Zyklus6.Location = new System.Drawing.Point(333, 1);
			this.Zyklus6.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus6.Name = "Zyklus6";
			this.Zyklus6.Size = new System.Drawing.Size(60, 17);
			this.Zyklus6.TabIndex = 5;
			this.Zyklus6.Text = "Woche";
			// 
			// Zyklus7
			// 
			this.Zyklus7.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus7.AutoSize = true;
			this.Zyklus7.Location = new System.Drawing.Point(399, 1);
			this.Zyklus7.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus7.Name = "Zyklus7";
			this.Zyklus7.Size = new System.Drawing.Size(44, 17);
			this.Zyklus7.TabIndex = 6;
			this.Zyklus7.Text = "Tag";
			// 
			// Zyklus8
			// 
			this.Zyklus8.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
			this.Zyklus8.AutoSize = true;
			this.Zyklus8.Location = new System.Drawing.Point(449, 1);
			this.Zyklus8.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
			this.Zyklus8.Name = "Zyklus8";
			this.Zyklus8.Size = new System.Drawing.Size(85, 17);
			this.Zyklus8.TabIndex = 7;
			this.Zyklus8.Text = "Nach Bedarf";
			// 
			// MonitoringCycle
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoSize = true;
			this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.Controls.Add(this.LZyklus);
			this.Name = "MonitoringCycle";
			this.Size = new System.Drawing.Size(555, 91);
			this.LZyklus.ResumeLayout(false);
			this.LZyklus.PerformLayout();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.flowLayoutPanel2.ResumeLayout(false);
			this.flowLayoutPanel2.PerformLayout();
			this.flowLayoutPanel1.ResumeLayout(false);
			this.flowLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
