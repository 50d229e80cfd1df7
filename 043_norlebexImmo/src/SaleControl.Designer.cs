namespace norlebex.Immo
{
    partial class SaleControl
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
            this.dgv1 = new System.Windows.Forms.DataGridView();
            this.dateTimePicker1 = new System.Windows.Forms.DateTimePicker();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            boxNebenkosten = new Evdavik.Distribution.CabinetTextControl();
            label3 = new System.Windows.Forms.Label();
            boxDauer = new Evdavik.Distribution.CabinetTextControl();
            label4 = new System.Windows.Forms.Label();
            boxAbschlag = new Evdavik.BaseCtrl.DoubleBox();
            this.saleBindingSource = new System.Windows.Forms.BindingSource(this.components);
            kindColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            rentedreference = new System.Windows.Forms.DataGridViewComboBoxColumn();
            rentedprice = new System.Windows.Forms.DataGridViewComboBoxColumn();
            rentedfixprice = new System.Windows.Forms.DataGridViewTextBoxColumn();
            unrentedreference = new System.Windows.Forms.DataGridViewComboBoxColumn();
            unrentedprice = new System.Windows.Forms.DataGridViewComboBoxColumn();
            unrentedfixprice = new System.Windows.Forms.DataGridViewTextBoxColumn();
            rlz = new System.Windows.Forms.DataGridViewTextBoxColumn();
            abschlag = new Evdavik.Distribution.CabinetColumn();
            aufschlag = new Evdavik.Distribution.CabinetColumn();
            zuschlag = new Evdavik.Distribution.CabinetColumn();

            ((System.ComponentModel.ISupportInitialize)(this.dgv1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.saleBindingSource)).BeginInit();
            this.SuspendLayout();
            // 
            errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.errorProvider1.ContainerControl = this;

            // dgv1
            // 
            this.dgv1.AllowUserToAddRows = false;
            this.dgv1.AllowUserToDeleteRows = false;
            this.dgv1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.dgv1.AutoGenerateColumns = false;
            this.dgv1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgv1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            kindColumn,
            rentedreference,
            rentedprice,
            rentedfixprice,
            unrentedreference,
            unrentedprice,
            unrentedfixprice,
            rlz,
            abschlag,
            aufschlag,
            zuschlag});
            this.dgv1.DataMember = "Multipliers";
            this.dgv1.DataSource = this.saleBindingSource;
            this.dgv1.Location = new System.Drawing.Point(0, 32);
            this.dgv1.Name = "dgv1";
            this.dgv1.RowHeadersWidth = 25;
            this.dgv1.Size = new System.Drawing.Size(897, 198);
            this.dgv1.TabIndex = 1;
            // 
            // dateTimePicker1
            // 
            this.dateTimePicker1.DataBindings.Add(new System.Windows.Forms.Binding("Value", this.saleBindingSource, "Verkauf", true));
            this.dateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dateTimePicker1.Location = new System.Drawing.Point(69, 5);
            this.dateTimePicker1.Name = "dateTimePicker1";
            this.dateTimePicker1.ShowCheckBox = true;
            this.dateTimePicker1.Size = new System.Drawing.Size(110, 20);
            this.dateTimePicker1.TabIndex = 3;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(64, 13);
            this.label1.TabIndex = 4;
            this.label1.Text = "Verkaufstag";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(183, 8);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(111, 13);
            this.label2.TabIndex = 5;
            this.label2.Text = "Verkaufsnebenkosten";
            //
            // boxNebenkosten
            //
            boxNebenkosten.Anchor = System.Windows.Forms.AnchorStyles.Left;
            boxNebenkosten.Cabinet = null;
            boxNebenkosten.DataBindings.Add(new System.Windows.Forms.Binding("Cabinet", this.saleBindingSource, "Nebenkosten", true));
            boxNebenkosten.Location = new System.Drawing.Point(300, 3);
            boxNebenkosten.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            boxNebenkosten.Name = "boxNebenkosten";
            boxNebenkosten.NumberFormatCluster = null;
            boxNebenkosten.SingleValue = 0D;
            boxNebenkosten.Size = new System.Drawing.Size(100, 22);
            boxNebenkosten.TabIndex = 32;
            //
            // label3
            //
            label3.AutoSize = true;
            label3.Location = new System.Drawing.Point(407, 9);
            label3.Name = "label3";
            label3.Size = new System.Drawing.Size(92, 13);
            label3.TabIndex = 33;
            label3.Text = "Dauer Notverkauf";
            //
            // boxDauer
            //
            boxDauer.Anchor = System.Windows.Forms.AnchorStyles.Left;
            boxDauer.Cabinet = null;
            boxDauer.DataBindings.Add(new System.Windows.Forms.Binding("Cabinet", this.saleBindingSource, "DauerNotverkauf", true));
            boxDauer.Location = new System.Drawing.Point(504, 3);
            boxDauer.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            boxDauer.Name = "boxDauer";
            boxDauer.NumberFormatCluster = null;
            boxDauer.SingleValue = 0D;
            boxDauer.Size = new System.Drawing.Size(100, 22);
            boxDauer.TabIndex = 34;
            //
            // label4
            //
            label4.AutoSize = true;
            label4.Location = new System.Drawing.Point(599, 8);
            label4.Name = "label4";
            label4.Size = new System.Drawing.Size(107, 13);
            label4.TabIndex = 35;
            label4.Text = "Abschlag Notverkauf";
            //
            // boxAbschlag
            //
            boxAbschlag.Anchor = System.Windows.Forms.AnchorStyles.Left;
            boxAbschlag.DataBindings.Add(new System.Windows.Forms.Binding("Text", this.saleBindingSource, "AbschlagNotverkauf", true));
            boxAbschlag.EmptyStringValue = double.NaN;
            boxAbschlag.ErrorProvider = this.errorProvider1;
            boxAbschlag.Format = null;
            boxAbschlag.Location = new System.Drawing.Point(710, 5);
            boxAbschlag.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            boxAbschlag.MaxExclusive = false;
            boxAbschlag.MaxValue = double.MaxValue;
            boxAbschlag.MinExclusive = false;
            boxAbschlag.MinValue = double.MinValue;
            boxAbschlag.Name = "boxAbschlag";
            boxAbschlag.Size = new System.Drawing.Size(100, 20);
            boxAbschlag.TabIndex = 36;
            boxAbschlag.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // saleBindingSource
            // 
            this.saleBindingSource.DataSource = typeof(norlebex.Immo.Sales);
            // 
            // kindColumn
            // 
            kindColumn.DataPropertyName = "kind";
            kindColumn.DisplayStyleForCurrentCellOnly = true;
            kindColumn.HeaderText = "Nutzungsart";
            kindColumn.Name = "kindColumn";
            kindColumn.ReadOnly = true;
            kindColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            kindColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // rentedreference
            // 
            rentedreference.DataPropertyName = "rentedreference";
            rentedreference.DisplayStyleForCurrentCellOnly = true;
            rentedreference.HeaderText = "Miet- Referenz";
            rentedreference.Name = "rentedreference";
            rentedreference.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            rentedreference.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            rentedreference.Width = 80;
            // 
            // rentedprice
            // 
            rentedprice.DataPropertyName = "rentedprice";
            rentedprice.DisplayStyleForCurrentCellOnly = true;
            rentedprice.HeaderText = "Miet- Preis";
            rentedprice.Name = "rentedprice";
            rentedprice.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            rentedprice.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            rentedprice.Width = 80;
            // 
            // rentedfixprice
            // 
            rentedfixprice.DataPropertyName = "rentedfixprice";
            rentedfixprice.HeaderText = "Miet- Festpreis QM/Monat";
            rentedfixprice.Name = "rentedfixprice";
            rentedfixprice.Width = 80;
            // 
            // unrentedreference
            // 
            unrentedreference.DataPropertyName = "unrentedreference";
            unrentedreference.DisplayStyleForCurrentCellOnly = true;
            unrentedreference.HeaderText = "Leerstands- Referenz";
            unrentedreference.Name = "unrentedreference";
            unrentedreference.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            unrentedreference.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            unrentedreference.Width = 80;
            // 
            // unrentedprice
            // 
            unrentedprice.DataPropertyName = "unrentedprice";
            unrentedprice.DisplayStyleForCurrentCellOnly = true;
            unrentedprice.HeaderText = "Leerstands- Preis";
            unrentedprice.Name = "unrentedprice";
            unrentedprice.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            unrentedprice.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            unrentedprice.Width = 80;
            // 
            // unrentedfixprice
            // 
            unrentedfixprice.DataPropertyName = "unrentedfixprice";
            unrentedfixprice.HeaderText = "Leerstands- Festpreis QM/Monat";
            unrentedfixprice.Name = "unrentedfixprice";
            unrentedfixprice.Width = 80;
            // 
            // rlz
            // 
            rlz.DataPropertyName = "rlz";
            rlz.HeaderText = "Risikoloser Zins";
            rlz.Name = "rlz";
            rlz.Width = 80;
            // 
            // abschlag
            // 
            abschlag.DataPropertyName = "abschlag";
            abschlag.HeaderText = "Mietabschlag";
            abschlag.Name = "abschlag";
            abschlag.NFC = null;
            abschlag.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            abschlag.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // aufschlag
            // 
            aufschlag.DataPropertyName = "aufschlag";
            aufschlag.HeaderText = "Mietaufschlag";
            aufschlag.Name = "aufschlag";
            aufschlag.NFC = null;
            aufschlag.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            aufschlag.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // zuschlag
            // 
            zuschlag.DataPropertyName = "risikozuschlag";
            zuschlag.HeaderText = "Risikozuschlag";
            zuschlag.Name = "zuschlag";
            zuschlag.NFC = null;
            zuschlag.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            zuschlag.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // SaleControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(boxAbschlag);
            this.Controls.Add(label4);
            this.Controls.Add(boxDauer);
            this.Controls.Add(label3);
            this.Controls.Add(boxNebenkosten);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.dateTimePicker1);
            this.Controls.Add(this.dgv1);
            this.Name = "SaleControl";
            this.Size = new System.Drawing.Size(903, 234);
            ((System.ComponentModel.ISupportInitialize)(this.dgv1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.saleBindingSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.DataGridView dgv1;
        private System.Windows.Forms.BindingSource saleBindingSource;
        private System.Windows.Forms.DateTimePicker dateTimePicker1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private Evdavik.Distribution.CabinetTextControl boxNebenkosten;
        private System.Windows.Forms.Label label3;
        private Evdavik.Distribution.CabinetTextControl boxDauer;
        private System.Windows.Forms.Label label4;
        private Evdavik.BaseCtrl.DoubleBox boxAbschlag;
        private System.Windows.Forms.DataGridViewComboBoxColumn kindColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn rentedreference;
        private System.Windows.Forms.DataGridViewComboBoxColumn rentedprice;
        private System.Windows.Forms.DataGridViewTextBoxColumn rentedfixprice;
        private System.Windows.Forms.DataGridViewComboBoxColumn unrentedreference;
        private System.Windows.Forms.DataGridViewComboBoxColumn unrentedprice;
        private System.Windows.Forms.DataGridViewTextBoxColumn unrentedfixprice;
        private System.Windows.Forms.DataGridViewTextBoxColumn rlz;
        private Evdavik.Distribution.CabinetColumn abschlag;
        private Evdavik.Distribution.CabinetColumn aufschlag;
        private Evdavik.Distribution.CabinetColumn zuschlag;
        internal System.Windows.Forms.ErrorProvider errorProvider1;
    }
}
