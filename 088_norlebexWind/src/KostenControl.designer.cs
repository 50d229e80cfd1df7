namespace norlebex.Wind
{
    partial class KostenControl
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
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.kostenBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.NameColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fixmin = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fix = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.fixmax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.varmin = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.variable = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.varmax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.wkt = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.validfrom = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.validto = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kostenBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.AutoGenerateColumns = false;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.NameColumn,
            this.fixmin,
            this.fix,
            this.fixmax,
            this.varmin,
            this.variable,
            this.varmax,
            this.wkt,
            this.validfrom,
            this.validto});
            this.dataGridView1.DataSource = this.kostenBindingSource;
            this.dataGridView1.Location = new System.Drawing.Point(3, 3);
            this.dataGridView1.Margin = new System.Windows.Forms.Padding(0);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.Size = new System.Drawing.Size(394, 223);
            this.dataGridView1.TabIndex = 0;
            this.dataGridView1.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridView1_CellFormatting);
            // 
            // kostenBindingSource
            // 
            this.kostenBindingSource.DataSource = typeof(Kosten);
            // 
            // NameColumn
            // 
            this.NameColumn.HeaderText = "Position";
            this.NameColumn.Name = "NameColumn";
            this.NameColumn.ReadOnly = true;
            // 
            // fixmin
            // 
            this.fixmin.DataPropertyName = "fixmin";
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle1.Format = "N2";
            dataGridViewCellStyle1.NullValue = null;
            this.fixmin.DefaultCellStyle = dataGridViewCellStyle1;
            this.fixmin.HeaderText = "Minimale Fixkosten";
            this.fixmin.Name = "fixmin";
            // 
            // fix
            // 
            this.fix.DataPropertyName = "fix";
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle2.Format = "N2";
            this.fix.DefaultCellStyle = dataGridViewCellStyle2;
            this.fix.HeaderText = "Fixkosten";
            this.fix.Name = "fix";
            // 
            // fixmax
            // 
            this.fixmax.DataPropertyName = "fixmax";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle3.Format = "N2";
            this.fixmax.DefaultCellStyle = dataGridViewCellStyle3;
            this.fixmax.HeaderText = "Maximale Fixkosten";
            this.fixmax.Name = "fixmax";
            // 
            // varmin
            // 
            this.varmin.DataPropertyName = "varmin";
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle4.Format = "N2";
            this.varmin.DefaultCellStyle = dataGridViewCellStyle4;
            this.varmin.HeaderText = "Minimale Stückkosten";
            this.varmin.Name = "varmin";
            // 
            // variable
            // 
            this.variable.DataPropertyName = "variable";
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle5.Format = "N2";
            this.variable.DefaultCellStyle = dataGridViewCellStyle5;
            this.variable.HeaderText = "Stückkosten";
            this.variable.Name = "variable";
            // 
            // varmax
            // 
            this.varmax.DataPropertyName = "varmax";
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle6.Format = "N2";
            this.varmax.DefaultCellStyle = dataGridViewCellStyle6;
            this.varmax.HeaderText = "Maximale Stückkosten";
            this.varmax.Name = "varmax";
            // 
            // wkt
            // 
            this.wkt.DataPropertyName = "wkt";
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle7.Format = "0.#%";
            this.wkt.DefaultCellStyle = dataGridViewCellStyle7;
            this.wkt.HeaderText = "Eintritts- wahrscheinlichkeit";
            this.wkt.Name = "wkt";
            // 
            // validfrom
            // 
            this.validfrom.DataPropertyName = "validfrom1";
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.validfrom.DefaultCellStyle = dataGridViewCellStyle8;
            this.validfrom.HeaderText = "Ab Betriebsjahr";
            this.validfrom.Name = "validfrom";
            this.validfrom.Width = 50;
            // 
            // validto
            // 
            this.validto.DataPropertyName = "validto1";
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.validto.DefaultCellStyle = dataGridViewCellStyle9;
            this.validto.HeaderText = "Bis Betriebsjahr";
            this.validto.Name = "validto";
            this.validto.Width = 50;
            // 
            // KostenControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dataGridView1);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "KostenControl";
            this.Size = new System.Drawing.Size(400, 229);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kostenBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.BindingSource kostenBindingSource;
        private System.Windows.Forms.DataGridViewTextBoxColumn NameColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn fixmin;
        private System.Windows.Forms.DataGridViewTextBoxColumn fix;
        private System.Windows.Forms.DataGridViewTextBoxColumn fixmax;
        private System.Windows.Forms.DataGridViewTextBoxColumn varmin;
        private System.Windows.Forms.DataGridViewTextBoxColumn variable;
        private System.Windows.Forms.DataGridViewTextBoxColumn varmax;
        private System.Windows.Forms.DataGridViewTextBoxColumn wkt;
        private System.Windows.Forms.DataGridViewTextBoxColumn validfrom;
        private System.Windows.Forms.DataGridViewTextBoxColumn validto;
    }
}
