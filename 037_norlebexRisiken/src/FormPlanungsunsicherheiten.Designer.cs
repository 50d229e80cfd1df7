namespace norlebex.Risiken
{
  partial class FormPlanungsunsicherheiten
  {
    /// <summary> 
    /// Erforderliche Designervariable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    #region Vom Komponenten-Designer generierter Code

    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung. 
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.boxComment = new System.Windows.Forms.GroupBox();
      this.txtComment = new System.Windows.Forms.TextBox();
      this.variableAnteile = new norlebex.Risiken.VariableAnteile();
      this.kreditrahmen = new norlebex.Risiken.KreditrahmenControl();
      this.korrelationsKoeffizienten = new norlebex.Risiken.KorrelationsKoeffizienten();
      this.planungsunsicherheiten = new norlebex.Risiken.Planungsunsicherheiten();
      this.tableLayoutPanel1.SuspendLayout();
      this.boxComment.SuspendLayout();
	    this.SuspendLayout();
	    // 
	    // tableLayoutPanel1
	    // 
	    this.tableLayoutPanel1.AutoSize = true;
	    this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	    this.tableLayoutPanel1.BackColor = System.Drawing.Color.Transparent;
	    this.tableLayoutPanel1.ColumnCount = 1;
	    this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
	    this.tableLayoutPanel1.Controls.Add(this.boxComment, 0, 1);
	    this.tableLayoutPanel1.Controls.Add(this.variableAnteile, 0, 2);
	    this.tableLayoutPanel1.Controls.Add(this.kreditrahmen, 0, 3);
	    this.tableLayoutPanel1.Controls.Add(this.korrelationsKoeffizienten, 0, 4);
	    this.tableLayoutPanel1.Controls.Add(this.planungsunsicherheiten, 0, 0);
      this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 6;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      this.tableLayoutPanel1.Size = new System.Drawing.Size(702, 583);
      this.tableLayoutPanel1.TabIndex = 0;
	    // 
	    // boxComment
	    // 
      this.boxComment.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
	    this.boxComment.AutoSize = true;
	    this.boxComment.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	    this.boxComment.Controls.Add(this.txtComment);
      this.boxComment.Location = new System.Drawing.Point(3, 25);
      this.boxComment.Name = "boxComment";
      this.boxComment.Size = new System.Drawing.Size(696, 76);
      this.boxComment.TabIndex = 1;
      this.boxComment.TabStop = false;
      this.boxComment.Text = "Kommentar";
	    // 
	    // txtComment
	    // 
      this.txtComment.AcceptsReturn = true;
      this.txtComment.Location = new System.Drawing.Point(3, 15);
      this.txtComment.Multiline = true;
      this.txtComment.Name = "txtComment";
      this.txtComment.Size = new System.Drawing.Size(687, 42);
      this.txtComment.TabIndex = 1;
	    // 
	    // variableAnteile
	    // 
      this.variableAnteile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
	    this.variableAnteile.AutoSize = true;
	    this.variableAnteile.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
      this.variableAnteile.BackColor = System.Drawing.Color.Transparent;
      this.variableAnteile.Location = new System.Drawing.Point(3, 107);
      this.variableAnteile.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.variableAnteile.Name = "variableAnteile";
      this.variableAnteile.Size = new System.Drawing.Size(696, 42);
      this.variableAnteile.TabIndex = 0;
	    // 
	    // kreditrahmen
	    // 
      this.kreditrahmen.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
	    this.kreditrahmen.AutoSize = true;
	    this.kreditrahmen.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	    this.kreditrahmen.BaseYear = null;
	    this.kreditrahmen.Currency = null;
      this.kreditrahmen.Location = new System.Drawing.Point(3, 152);
      this.kreditrahmen.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.kreditrahmen.Name = "kreditrahmen";
	    this.kreditrahmen.PU = null;
      this.kreditrahmen.Size = new System.Drawing.Size(696, 135);
      this.kreditrahmen.TabIndex = 1;
	    this.korrelationsKoeffizienten.Location = new System.Drawing.Point(6, 293);
	    this.korrelationsKoeffizienten.Margin = new System.Windows.Forms.Padding(6);
	    this.korrelationsKoeffizienten.Name = "korrelationsKoeffizienten";
	    this.korrelationsKoeffizienten.Size = new System.Drawing.Size(687, 264);
	    this.korrelationsKoeffizienten.TabIndex = 2;
	    // 
	    // planungsunsicherheiten
	    // 
	    this.planungsunsicherheiten.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right)));
	    this.planungsunsicherheiten.AutoSize = true;
	    this.planungsunsicherheiten.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	    this.planungsunsicherheiten.Fremdwährungen = true;
	    this.planungsunsicherheiten.Location = new System.Drawing.Point(3, 3);
	    this.planungsunsicherheiten.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
	    this.planungsunsicherheiten.Name = "planungsunsicherheiten";
	    this.planungsunsicherheiten.Size = new System.Drawing.Size(696, 19);
      this.planungsunsicherheiten.TabIndex = 3;
	    // 
	    // FormPlanungsunsicherheiten
	    // 
	    this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
	    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
	    this.AutoScroll = true;
	    this.AutoSize = true;
	    this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
	    this.Controls.Add(this.tableLayoutPanel1);
	    this.Name = "FormPlanungsunsicherheiten";
	    this.Size = new System.Drawing.Size(705, 586);
      this.tableLayoutPanel1.ResumeLayout(false);
      this.tableLayoutPanel1.PerformLayout();
      this.boxComment.ResumeLayout(false);
      this.boxComment.PerformLayout();
	    this.ResumeLayout(false);
	    this.PerformLayout();
    }

    #endregion

    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    private norlebex.Risiken.VariableAnteile variableAnteile;
    private norlebex.Risiken.KreditrahmenControl kreditrahmen;
    private norlebex.Risiken.KorrelationsKoeffizienten korrelationsKoeffizienten;
    private norlebex.Risiken.Planungsunsicherheiten planungsunsicherheiten;
    private System.Windows.Forms.TextBox txtComment;
    private System.Windows.Forms.GroupBox boxComment;
  }
}
