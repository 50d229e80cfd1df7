namespace norlebex.Risiken.Forms
{
	partial class Schwellenwerte
	{
		/// <summary> 
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		/// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Vom Komponenten-Designer generierter Code

		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
            this.Ampel = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.LKeiner = new System.Windows.Forms.Label();
            this.SchwelleRot = new Evdavik.BaseCtrl.DoubleBox();
            this.LSofort = new System.Windows.Forms.Label();
            this.SchwelleGelb = new Evdavik.BaseCtrl.DoubleBox();
            this.LSchwellenwert1 = new System.Windows.Forms.Label();
            this.LSchwellenwert2 = new System.Windows.Forms.Label();
            this.LBald = new System.Windows.Forms.Label();
            this.Ampel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.components = new System.ComponentModel.Container();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // Ampel
            // 
            this.Ampel.AutoSize = true;
            this.Ampel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Ampel.BackColor = System.Drawing.Color.Transparent;
            this.Ampel.Controls.Add(this.tableLayoutPanel1);
            this.Ampel.Location = new System.Drawing.Point(3, 3);
            this.Ampel.Name = "Ampel";
            this.Ampel.Padding = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.Ampel.Size = new System.Drawing.Size(256, 51);
            this.Ampel.TabIndex = 3;
            this.Ampel.TabStop = false;
            this.Ampel.Text = "Handlungsbedarf";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.LKeiner, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.SchwelleRot, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.LSofort, 4, 0);
            this.tableLayoutPanel1.Controls.Add(this.SchwelleGelb, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.LSchwellenwert1, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.LSchwellenwert2, 3, 0);
            this.tableLayoutPanel1.Controls.Add(this.LBald, 2, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 16);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(250, 35);
            this.tableLayoutPanel1.TabIndex = 11;
            // 
            // LKeiner
            // 
            this.LKeiner.AutoSize = true;
            this.LKeiner.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LKeiner.ForeColor = System.Drawing.Color.Green;
            this.LKeiner.Location = new System.Drawing.Point(0, 0);
            this.LKeiner.Margin = new System.Windows.Forms.Padding(0);
            this.LKeiner.Name = "LKeiner";
            this.LKeiner.Size = new System.Drawing.Size(37, 13);
            this.LKeiner.TabIndex = 9;
            this.LKeiner.Text = "Keiner";
            // 
            // SchwelleRot
            // 
            this.SchwelleRot.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.SchwelleRot.ErrorProvider = this.errorProvider1;
            this.SchwelleRot.Location = new System.Drawing.Point(143, 14);
            this.SchwelleRot.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.SchwelleRot.MaxValue = 1.7976931348623157E+308;
            this.SchwelleRot.MinValue = -1.7976931348623157E+308;
            this.SchwelleRot.Name = "SchwelleRot";
            this.SchwelleRot.Size = new System.Drawing.Size(69, 20);
            this.SchwelleRot.TabIndex = 3;
            this.SchwelleRot.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.SchwelleRot.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.SchwelleRot_ValueValidated);
            // 
            // LSofort
            // 
            this.LSofort.AutoSize = true;
            this.LSofort.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LSofort.ForeColor = System.Drawing.Color.Red;
            this.LSofort.Location = new System.Drawing.Point(215, 0);
            this.LSofort.Margin = new System.Windows.Forms.Padding(0);
            this.LSofort.Name = "LSofort";
            this.LSofort.Size = new System.Drawing.Size(35, 13);
            this.LSofort.TabIndex = 10;
            this.LSofort.Text = "Sofort";
            this.LSofort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // SchwelleGelb
            // 
            this.SchwelleGelb.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.SchwelleGelb.ErrorProvider = this.errorProvider1;
            this.SchwelleGelb.Location = new System.Drawing.Point(40, 14);
            this.SchwelleGelb.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.SchwelleGelb.MaxValue = 1.7976931348623157E+308;
            this.SchwelleGelb.MinValue = -1.7976931348623157E+308;
            this.SchwelleGelb.Name = "SchwelleGelb";
            this.SchwelleGelb.Size = new System.Drawing.Size(69, 20);
            this.SchwelleGelb.TabIndex = 2;
            this.SchwelleGelb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.SchwelleGelb.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.SchwelleGelb_ValueValidated);
            // 
            // LSchwellenwert1
            // 
            this.LSchwellenwert1.AutoSize = true;
            this.LSchwellenwert1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LSchwellenwert1.ForeColor = System.Drawing.Color.Black;
            this.LSchwellenwert1.Location = new System.Drawing.Point(37, 0);
            this.LSchwellenwert1.Margin = new System.Windows.Forms.Padding(0);
            this.LSchwellenwert1.Name = "LSchwellenwert1";
            this.LSchwellenwert1.Size = new System.Drawing.Size(75, 13);
            this.LSchwellenwert1.TabIndex = 6;
            this.LSchwellenwert1.Text = "Schwellenwert";
            this.LSchwellenwert1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // LSchwellenwert2
            // 
            this.LSchwellenwert2.AutoSize = true;
            this.LSchwellenwert2.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LSchwellenwert2.ForeColor = System.Drawing.Color.Black;
            this.LSchwellenwert2.Location = new System.Drawing.Point(140, 0);
            this.LSchwellenwert2.Margin = new System.Windows.Forms.Padding(0);
            this.LSchwellenwert2.Name = "LSchwellenwert2";
            this.LSchwellenwert2.Size = new System.Drawing.Size(75, 13);
            this.LSchwellenwert2.TabIndex = 7;
            this.LSchwellenwert2.Text = "Schwellenwert";
            this.LSchwellenwert2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // LBald
            // 
            this.LBald.AutoSize = true;
            this.LBald.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LBald.ForeColor = System.Drawing.Color.Goldenrod;
            this.LBald.Location = new System.Drawing.Point(112, 0);
            this.LBald.Margin = new System.Windows.Forms.Padding(0);
            this.LBald.Name = "LBald";
            this.LBald.Size = new System.Drawing.Size(28, 13);
            this.LBald.TabIndex = 8;
            this.LBald.Text = "Bald";
            // 
            // Schwellenwerte
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.Ampel);
            this.Name = "Schwellenwerte";
            this.Size = new System.Drawing.Size(262, 57);
            this.Ampel.ResumeLayout(false);
            this.Ampel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
		}

		#endregion

        internal System.Windows.Forms.GroupBox Ampel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        internal System.Windows.Forms.Label LKeiner;
        internal Evdavik.BaseCtrl.DoubleBox SchwelleRot;
        internal System.Windows.Forms.Label LSofort;
        internal Evdavik.BaseCtrl.DoubleBox SchwelleGelb;
        internal System.Windows.Forms.Label LSchwellenwert1;
        internal System.Windows.Forms.Label LSchwellenwert2;
        internal System.Windows.Forms.Label LBald;
        internal System.Windows.Forms.ErrorProvider errorProvider1;
	}
}
