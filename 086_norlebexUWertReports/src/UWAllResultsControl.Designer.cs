namespace norlebex.UWert.Reports
{
    partial class UWAllResultsControl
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
            this.button1 = new System.Windows.Forms.Button();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.unternehmenswertDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.wACCTypDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.risikomassDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Ergebnisbezug = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Risikobezug = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.blockwise = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.usepensionskosten = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pDAnpassenDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
            this.SuspendLayout();
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(3, 3);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 0;
            this.button1.Text = "Berechnen";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToOrderColumns = true;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.AutoGenerateColumns = false;
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.unternehmenswertDataGridViewTextBoxColumn,
            this.wACCTypDataGridViewTextBoxColumn,
            this.risikomassDataGridViewTextBoxColumn,
            this.Ergebnisbezug,
            this.Risikobezug,
            this.blockwise,
            this.usepensionskosten,
            this.pDAnpassenDataGridViewTextBoxColumn});
            this.dataGridView1.DataSource = this.bindingSource1;
            this.dataGridView1.Location = new System.Drawing.Point(3, 32);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.ReadOnly = true;
            this.dataGridView1.Size = new System.Drawing.Size(815, 454);
            this.dataGridView1.TabIndex = 1;
            this.dataGridView1.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView1_ColumnHeaderMouseClick);
            this.dataGridView1.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.dataGridView1_SortCompare);
            // 
            // unternehmenswertDataGridViewTextBoxColumn
            // 
            this.unternehmenswertDataGridViewTextBoxColumn.DataPropertyName = "Unternehmenswert";
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            dataGridViewCellStyle1.Format = "N2";
            dataGridViewCellStyle1.NullValue = null;
            this.unternehmenswertDataGridViewTextBoxColumn.DefaultCellStyle = dataGridViewCellStyle1;
            this.unternehmenswertDataGridViewTextBoxColumn.HeaderText = "Unternehmenswert";
            this.unternehmenswertDataGridViewTextBoxColumn.Name = "unternehmenswertDataGridViewTextBoxColumn";
            this.unternehmenswertDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // wACCTypDataGridViewTextBoxColumn
            // 
            this.wACCTypDataGridViewTextBoxColumn.DataPropertyName = "WACCTyp";
            this.wACCTypDataGridViewTextBoxColumn.HeaderText = "WACC-Art";
            this.wACCTypDataGridViewTextBoxColumn.Name = "wACCTypDataGridViewTextBoxColumn";
            this.wACCTypDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // risikomassDataGridViewTextBoxColumn
            // 
            this.risikomassDataGridViewTextBoxColumn.DataPropertyName = "Risikomass";
            this.risikomassDataGridViewTextBoxColumn.HeaderText = "Risikomaß";
            this.risikomassDataGridViewTextBoxColumn.Name = "risikomassDataGridViewTextBoxColumn";
            this.risikomassDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // Ergebnisbezug
            // 
            this.Ergebnisbezug.DataPropertyName = "Ergebnisbezug";
            this.Ergebnisbezug.HeaderText = "Ergebnisbezug";
            this.Ergebnisbezug.Name = "Ergebnisbezug";
            this.Ergebnisbezug.ReadOnly = true;
            // 
            // Risikobezug
            // 
            this.Risikobezug.DataPropertyName = "Risikobezug";
            this.Risikobezug.HeaderText = "Risikobezug";
            this.Risikobezug.Name = "Risikobezug";
            this.Risikobezug.ReadOnly = true;
            // 
            // blockwise
            // 
            this.blockwise.DataPropertyName = "blockwise";
            this.blockwise.HeaderText = "blockweise";
            this.blockwise.Name = "blockwise";
            this.blockwise.ReadOnly = true;
            // 
            // usepensionskosten
            // 
            this.usepensionskosten.DataPropertyName = "usepensionskosten";
            this.usepensionskosten.HeaderText = "Pensionskosten";
            this.usepensionskosten.Name = "usepensionskosten";
            this.usepensionskosten.ReadOnly = true;
            // 
            // pDAnpassenDataGridViewTextBoxColumn
            // 
            this.pDAnpassenDataGridViewTextBoxColumn.DataPropertyName = "PDAnpassen";
            this.pDAnpassenDataGridViewTextBoxColumn.HeaderText = "PD-Anpassung";
            this.pDAnpassenDataGridViewTextBoxColumn.Name = "pDAnpassenDataGridViewTextBoxColumn";
            this.pDAnpassenDataGridViewTextBoxColumn.ReadOnly = true;
            // 
            // bindingSource1
            // 
            this.bindingSource1.AllowNew = false;
            this.bindingSource1.DataSource = typeof(norlebex.UWert.Reports.ResultLine);
            this.bindingSource1.CurrentChanged += new System.EventHandler(this.bindingSource1_CurrentChanged);
            // 
            // UWAllResultsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dataGridView1);
            this.Controls.Add(this.button1);
            this.Name = "UWAllResultsControl";
            this.Size = new System.Drawing.Size(821, 489);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.DataGridView dataGridView1;
        private System.Windows.Forms.BindingSource bindingSource1;
        private System.Windows.Forms.DataGridViewTextBoxColumn unternehmenswertDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn wACCTypDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn risikomassDataGridViewTextBoxColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn Ergebnisbezug;
        private System.Windows.Forms.DataGridViewTextBoxColumn Risikobezug;
        private System.Windows.Forms.DataGridViewTextBoxColumn blockwise;
        private System.Windows.Forms.DataGridViewTextBoxColumn usepensionskosten;
        private System.Windows.Forms.DataGridViewTextBoxColumn pDAnpassenDataGridViewTextBoxColumn;
    }
}
