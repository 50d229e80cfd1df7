namespace norlebex.Risiken
{
  partial class KreditrahmenControl
  {
    #region Vom Komponenten-Designer generierter Code

    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung. 
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      this.KRBox = new System.Windows.Forms.GroupBox();
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.maxLimiLabel = new System.Windows.Forms.Label();
      this.maxKR = new System.Windows.Forms.Label();
      this.LKreditrahmenKommentar = new System.Windows.Forms.Label();
      this.LKreditrahmen = new System.Windows.Forms.Label();
      this.cur3 = new System.Windows.Forms.Label();
      this.aktuelleVB = new System.Windows.Forms.Label();
      this.VKreditrahmen = new System.Windows.Forms.Label();
      this.VFremdkapital1 = new System.Windows.Forms.Label();
      this.MaxKreditrahmen = new Evdavik.BaseCtrl.DoubleBox();
      this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
      this.MaxLimi = new Evdavik.BaseCtrl.DoubleBox();
      this.cur1 = new System.Windows.Forms.Label();
      this.KRBox.SuspendLayout();
      this.tableLayoutPanel1.SuspendLayout();

      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
      this.SuspendLayout();
	  // 
	  // KRBox
	  // 
	  this.KRBox.AutoSize = true;
	  this.KRBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	  this.KRBox.BackColor = System.Drawing.Color.Transparent;
      this.KRBox.Controls.Add(this.tableLayoutPanel1);
	  this.KRBox.Dock = System.Windows.Forms.DockStyle.Fill;
      this.KRBox.Location = new System.Drawing.Point(0, 0);
      this.KRBox.Name = "KRBox";
      this.KRBox.Size = new System.Drawing.Size(517, 135);
      this.KRBox.TabIndex = 7;
      this.KRBox.TabStop = false;
      this.KRBox.Text = "Kreditrahmen";
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.AutoSize = true;
      this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.tableLayoutPanel1.ColumnCount = 3;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel1.Controls.Add(this.maxLimiLabel, 0, 3);
      this.tableLayoutPanel1.Controls.Add(this.maxKR, 0, 0);
      this.tableLayoutPanel1.Controls.Add(this.LKreditrahmenKommentar, 2, 2);
      this.tableLayoutPanel1.Controls.Add(this.LKreditrahmen, 0, 2);
      this.tableLayoutPanel1.Controls.Add(this.cur3, 2, 0);
      this.tableLayoutPanel1.Controls.Add(this.aktuelleVB, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.VKreditrahmen, 1, 2);
      this.tableLayoutPanel1.Controls.Add(this.VFremdkapital1, 1, 1);
      this.tableLayoutPanel1.Controls.Add(this.MaxKreditrahmen, 1, 0);
      this.tableLayoutPanel1.Controls.Add(this.MaxLimi, 1, 3);
      this.tableLayoutPanel1.Controls.Add(this.cur1, 2, 3);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 16);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 4;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.Size = new System.Drawing.Size(511, 116);
      this.tableLayoutPanel1.TabIndex = 40;
      // 
      // maxLimiLabel
      // 
      this.maxLimiLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
      this.maxLimiLabel.BackColor = System.Drawing.Color.Transparent;
      this.maxLimiLabel.Location = new System.Drawing.Point(3, 63);
      this.maxLimiLabel.Margin = new System.Windows.Forms.Padding(3);
      this.maxLimiLabel.Name = "maxLimiLabel";
      this.maxLimiLabel.Size = new System.Drawing.Size(150, 50);
      this.maxLimiLabel.TabIndex = 40;
      this.maxLimiLabel.Text = "Schwelle ab der hohe liquide Mittel zur Kontokorrenttilgung benutzt werden (0=nie" +
    ")";
		// 
		// maxKR
		// 
		this.maxKR.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
		this.maxKR.AutoSize = true;
		this.maxKR.BackColor = System.Drawing.Color.Transparent;
      this.maxKR.Location = new System.Drawing.Point(3, 3);
      this.maxKR.Margin = new System.Windows.Forms.Padding(3);
      this.maxKR.Name = "maxKR";
      this.maxKR.Size = new System.Drawing.Size(118, 16);
      this.maxKR.TabIndex = 6;
      this.maxKR.Text = "maximaler Kreditrahmen";
      this.maxKR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// LKreditrahmenKommentar
		// 
      this.LKreditrahmenKommentar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
      this.LKreditrahmenKommentar.AutoSize = true;
      this.LKreditrahmenKommentar.Location = new System.Drawing.Point(282, 44);
      this.LKreditrahmenKommentar.Margin = new System.Windows.Forms.Padding(3);
      this.LKreditrahmenKommentar.Name = "LKreditrahmenKommentar";
      this.LKreditrahmenKommentar.Size = new System.Drawing.Size(226, 13);
      this.LKreditrahmenKommentar.TabIndex = 22;
      this.LKreditrahmenKommentar.Text = "(realistisch noch einzurichtender Kreditrahmen)";
      this.LKreditrahmenKommentar.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
      this.LKreditrahmenKommentar.Visible = false;
		// 
		// LKreditrahmen
		// 
      this.LKreditrahmen.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
      this.LKreditrahmen.AutoSize = true;
      this.LKreditrahmen.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.LKreditrahmen.Location = new System.Drawing.Point(3, 44);
      this.LKreditrahmen.Margin = new System.Windows.Forms.Padding(3);
      this.LKreditrahmen.Name = "LKreditrahmen";
      this.LKreditrahmen.Size = new System.Drawing.Size(150, 13);
      this.LKreditrahmen.TabIndex = 36;
      this.LKreditrahmen.Text = "verfügbarer Kreditrahmen";
      this.LKreditrahmen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// cur3
		// 
		this.cur3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
		this.cur3.AutoSize = true;
		this.cur3.Location = new System.Drawing.Point(282, 3);
      this.cur3.Margin = new System.Windows.Forms.Padding(3);
      this.cur3.Name = "cur3";
      this.cur3.Size = new System.Drawing.Size(13, 16);
      this.cur3.TabIndex = 20;
      this.cur3.Text = "€";
      this.cur3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// aktuelleVB
		// 
      this.aktuelleVB.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
      this.aktuelleVB.AutoSize = true;
      this.aktuelleVB.Location = new System.Drawing.Point(3, 25);
      this.aktuelleVB.Margin = new System.Windows.Forms.Padding(3);
      this.aktuelleVB.Name = "aktuelleVB";
      this.aktuelleVB.Size = new System.Drawing.Size(128, 13);
      this.aktuelleVB.TabIndex = 38;
      this.aktuelleVB.Text = "aktuelle Verbindlichkeiten";
      this.aktuelleVB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
		// 
		// VKreditrahmen
		// 
      this.VKreditrahmen.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Right)));
      this.VKreditrahmen.AutoSize = true;
      this.VKreditrahmen.Location = new System.Drawing.Point(276, 44);
      this.VKreditrahmen.Margin = new System.Windows.Forms.Padding(3);
      this.VKreditrahmen.Name = "VKreditrahmen";
      this.VKreditrahmen.Size = new System.Drawing.Size(0, 13);
      this.VKreditrahmen.TabIndex = 37;
      this.VKreditrahmen.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		// 
		// VFremdkapital1
		// 
      this.VFremdkapital1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Right)));
      this.VFremdkapital1.AutoSize = true;
      this.VFremdkapital1.Location = new System.Drawing.Point(276, 25);
      this.VFremdkapital1.Margin = new System.Windows.Forms.Padding(3);
      this.VFremdkapital1.Name = "VFremdkapital1";
      this.VFremdkapital1.Size = new System.Drawing.Size(0, 13);
      this.VFremdkapital1.TabIndex = 39;
      this.VFremdkapital1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
		// 
		// MaxKreditrahmen
		// 
      this.MaxKreditrahmen.AllowNull = false;
      this.MaxKreditrahmen.AutoErrorProvider = false;
      this.MaxKreditrahmen.ErrorProvider = this.errorProvider1;
      this.MaxKreditrahmen.Location = new System.Drawing.Point(159, 1);
      this.MaxKreditrahmen.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.MaxKreditrahmen.MaxExclusive = false;
      this.MaxKreditrahmen.MaxValue = 1.7976931348623157E+308;
      this.MaxKreditrahmen.MinExclusive = false;
      this.MaxKreditrahmen.MinValue = -1.7976931348623157E+308;
      this.MaxKreditrahmen.Name = "MaxKreditrahmen";
      this.MaxKreditrahmen.Size = new System.Drawing.Size(117, 20);
      this.MaxKreditrahmen.TabIndex = 2;
      this.MaxKreditrahmen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.MaxKreditrahmen.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.Maxkreditrahmen_ValueValidated);
      // 
      // errorProvider1
      // 
      this.errorProvider1.ContainerControl = this;
      // 
      // MaxLimi
      // 
      this.MaxLimi.AllowNull = false;
      this.MaxLimi.AutoErrorProvider = false;
      this.MaxLimi.ErrorProvider = this.errorProvider1;
      this.MaxLimi.Location = new System.Drawing.Point(159, 61);
      this.MaxLimi.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.MaxLimi.MaxExclusive = false;
      this.MaxLimi.MaxValue = 1.7976931348623157E+308;
      this.MaxLimi.MinExclusive = false;
      this.MaxLimi.MinValue = -1.7976931348623157E+308;
      this.MaxLimi.Name = "MaxLimi";
      this.MaxLimi.Size = new System.Drawing.Size(117, 20);
      this.MaxLimi.TabIndex = 41;
      this.MaxLimi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.MaxLimi.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.MaxLimi_ValueValidated);
      // 
      // cur1
      // 
      this.cur1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
					| System.Windows.Forms.AnchorStyles.Left)));
      this.cur1.AutoSize = true;
      this.cur1.Location = new System.Drawing.Point(282, 63);
      this.cur1.Margin = new System.Windows.Forms.Padding(3);
      this.cur1.Name = "cur1";
      this.cur1.Size = new System.Drawing.Size(13, 50);
      this.cur1.TabIndex = 42;
      this.cur1.Text = "€";
	    // 
	    // KreditrahmenControl
	    // 
	  this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
	  this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
	  this.AutoSize = true;
	  this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.Controls.Add(this.KRBox);
      this.Name = "KreditrahmenControl";
      this.Size = new System.Drawing.Size(517, 135);
      this.KRBox.ResumeLayout(false);
      this.KRBox.PerformLayout();
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();

      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();
    }

    #endregion
  }
}
