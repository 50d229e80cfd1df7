namespace norlebex.UWert.Forms
{
    partial class FormUWParameter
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
            this.Growth2 = new System.Windows.Forms.Label();
            this.wachstumsrate2 = new Evdavik.BaseCtrl.DoubleBox();
            this.Label1 = new System.Windows.Forms.Label();
            this.TVVerkaufen = new System.Windows.Forms.CheckBox();
            this.formSEQ1 = new norlebex.UWert.Forms.FormSEQ();
            this.boxWACC1 = new norlebex.UWert.Forms.BoxWACC();
            this.boxSimulation1 = new norlebex.UWert.Forms.BoxSimulation();
            this.BoxRisikoprofil1 = new norlebex.UWert.Forms.BoxRisikoprofil();
            this.SuspendLayout();
            components = new System.ComponentModel.Container();
            errorProvider1 = new System.Windows.Forms.ErrorProvider(components);
            ((System.ComponentModel.ISupportInitialize)(errorProvider1)).BeginInit();
            errorProvider1.ContainerControl = this;
            // 
            // Growth2
            // 
            this.Growth2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.Growth2.AutoSize = true;
            this.Growth2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.Growth2.Location = new System.Drawing.Point(8, 6);
            this.Growth2.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Growth2.Name = "Growth2";
            this.Growth2.Size = new System.Drawing.Size(225, 13);
            this.Growth2.TabIndex = 97;
            this.Growth2.Text = "jährl. Umsatz-/Materialwachstumsrate Phase 2";
            this.Growth2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // wachstumsrate2
            // 
            this.wachstumsrate2.EmptyStringValue = double.NaN;
            this.wachstumsrate2.ErrorProvider = errorProvider1;
            this.wachstumsrate2.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.wachstumsrate2.Format = null;
            this.wachstumsrate2.Location = new System.Drawing.Point(261, 2);
            this.wachstumsrate2.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.wachstumsrate2.MaxExclusive = false;
            this.wachstumsrate2.MaxValue = double.MaxValue;
            this.wachstumsrate2.MinExclusive = false;
            this.wachstumsrate2.MinValue = double.MinValue;
            this.wachstumsrate2.Name = "wachstumsrate2";
            this.wachstumsrate2.Size = new System.Drawing.Size(47, 20);
            this.wachstumsrate2.TabIndex = 98;
            this.wachstumsrate2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Label1
            // 
            this.Label1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.Label1.AutoSize = true;
            this.Label1.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.Label1.Location = new System.Drawing.Point(312, 6);
            this.Label1.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(15, 13);
            this.Label1.TabIndex = 99;
            this.Label1.Text = "%";
            this.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TVVerkaufen
            // 
            this.TVVerkaufen.AutoSize = true;
            this.TVVerkaufen.Location = new System.Drawing.Point(11, 630);
            this.TVVerkaufen.Name = "TVVerkaufen";
            this.TVVerkaufen.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.TVVerkaufen.Size = new System.Drawing.Size(147, 17);
            this.TVVerkaufen.TabIndex = 103;
            this.TVVerkaufen.Text = "Terminal Value verkaufen";
            this.TVVerkaufen.UseVisualStyleBackColor = true;
            // 
            // formSEQ1
            // 
            this.formSEQ1.BackColor = System.Drawing.Color.Transparent;
            this.formSEQ1.Location = new System.Drawing.Point(6, 659);
            this.formSEQ1.Name = "formSEQ1";
            this.formSEQ1.Padding = new System.Windows.Forms.Padding(3);
            this.formSEQ1.Size = new System.Drawing.Size(400, 115);
            this.formSEQ1.TabIndex = 102;
            // 
            // boxWACC1
            // 
            this.boxWACC1.AutoSize = true;
            this.boxWACC1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.boxWACC1.Location = new System.Drawing.Point(6, 166);
            this.boxWACC1.Name = "boxWACC1";
            this.boxWACC1.Size = new System.Drawing.Size(378, 296);
            this.boxWACC1.TabIndex = 101;
            // 
            // boxSimulation1
            // 
            this.boxSimulation1.Location = new System.Drawing.Point(6, 25);
            this.boxSimulation1.Name = "boxSimulation1";
            this.boxSimulation1.Size = new System.Drawing.Size(400, 135);
            this.boxSimulation1.TabIndex = 100;
            // 
            // BoxRisikoprofil1
            // 
            this.BoxRisikoprofil1.Location = new System.Drawing.Point(3, 437);
            this.BoxRisikoprofil1.Name = "BoxRisikoprofil1";
            this.BoxRisikoprofil1.Size = new System.Drawing.Size(403, 187);
            this.BoxRisikoprofil1.TabIndex = 104;
            // 
            // FormUWParameter
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.BoxRisikoprofil1);
            this.Controls.Add(this.TVVerkaufen);
            this.Controls.Add(this.formSEQ1);
            this.Controls.Add(this.boxWACC1);
            this.Controls.Add(this.boxSimulation1);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.wachstumsrate2);
            this.Controls.Add(this.Growth2);
            this.Name = "FormUWParameter";
            this.Size = new System.Drawing.Size(415, 776);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        internal System.Windows.Forms.Label Growth2;
        internal Evdavik.BaseCtrl.DoubleBox wachstumsrate2;
        internal System.Windows.Forms.Label Label1;
        private BoxSimulation boxSimulation1;
        private BoxWACC boxWACC1;
        private FormSEQ formSEQ1;
        internal System.Windows.Forms.CheckBox TVVerkaufen;
        internal BoxRisikoprofil BoxRisikoprofil1;
        internal System.Windows.Forms.ErrorProvider errorProvider1;

    }
}
