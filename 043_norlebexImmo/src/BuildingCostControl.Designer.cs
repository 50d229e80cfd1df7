namespace norlebex.Immo
{
    partial class BuildingCostControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle priceCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            this.dgv1 = new Evdavik.BaseCtrl.NewRowGrid();
            this.costBindingSource = new System.Windows.Forms.BindingSource(this.components);
            this.btnEdit = new System.Windows.Forms.Button();
            this.cidDataGridViewTextBoxColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.price = new Evdavik.Distribution.CabinetColumn();
            this.from = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tomonth = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgv1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.costBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            // dgv1
            // 
            this.dgv1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv1.AutoGenerateColumns = false;
            this.dgv1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgv1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.cidDataGridViewTextBoxColumn,
            this.price,
            this.from,
            this.tomonth});
            this.dgv1.DataSource = this.costBindingSource;
            this.dgv1.Location = new System.Drawing.Point(3, 3);
            this.dgv1.Name = "dgv1";
            this.dgv1.RowHeadersWidth = 25;
            this.dgv1.Size = new System.Drawing.Size(478, 228);
            this.dgv1.TabIndex = 1;
            this.dgv1.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgv1_DataError);
            // 
            // costBindingSource
            // 
            this.costBindingSource.DataSource = typeof(norlebex.Immo.BuildingCost);
            // 
            // btnEdit
            // 
            this.btnEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnEdit.Image = global::norlebex.Immo.Properties.Resources.toolEdit;
            this.btnEdit.Location = new System.Drawing.Point(487, 4);
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Size = new System.Drawing.Size(27, 27);
            this.btnEdit.TabIndex = 2;
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // cidDataGridViewTextBoxColumn
            // 
            this.cidDataGridViewTextBoxColumn.DataPropertyName = "cid";
            this.cidDataGridViewTextBoxColumn.DisplayStyleForCurrentCellOnly = true;
            this.cidDataGridViewTextBoxColumn.HeaderText = "Klasse";
            this.cidDataGridViewTextBoxColumn.Name = "cidDataGridViewTextBoxColumn";
            this.cidDataGridViewTextBoxColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.cidDataGridViewTextBoxColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.cidDataGridViewTextBoxColumn.Width = 160;
            // 
            // price
            // 
            this.price.DataPropertyName = "price";
            priceCellStyle.NullValue = "0";
            this.price.DefaultCellStyle = priceCellStyle;
            this.price.HeaderText = "Höhe";
            this.price.Name = "price";
            this.price.NFC = null;
            // 
            // from
            // 
            this.from.DataPropertyName = "from";
            this.from.HeaderText = "Von";
            this.from.Name = "from";
            // 
            // tomonth
            // 
            this.tomonth.DataPropertyName = "tomonth";
            this.tomonth.HeaderText = "Bis";
            this.tomonth.Name = "tomonth";
            // 
            // BuildingCostControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnEdit);
            this.Controls.Add(this.dgv1);
            this.Name = "BuildingCostControl";
            this.Size = new System.Drawing.Size(518, 234);
            ((System.ComponentModel.ISupportInitialize)(this.dgv1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.costBindingSource)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dgv1;
        private System.Windows.Forms.BindingSource costBindingSource;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.DataGridViewComboBoxColumn cidDataGridViewTextBoxColumn;
        private Evdavik.Distribution.CabinetColumn price;
        private System.Windows.Forms.DataGridViewTextBoxColumn from;
        private System.Windows.Forms.DataGridViewTextBoxColumn tomonth;
    }
}
