namespace norlebex.Risiken
{
    partial class FormEditJahresabschluss
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.treeGridView1 = new Evdavik.TGV.TreeGridView();
            this.btnInsert = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.treeGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // treeGridView1
            // 
            this.treeGridView1.AllowCollapseGroups = true;
            this.treeGridView1.AllowUserToAddRows = false;
            this.treeGridView1.AllowUserToDeleteRows = false;
            this.treeGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.treeGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.treeGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.treeGridView1.GroupTitleColumn = "Label";
            this.treeGridView1.GroupTitleSpan = false;
            this.treeGridView1.Location = new System.Drawing.Point(3, 29);
            this.treeGridView1.Name = "treeGridView1";
            this.treeGridView1.RowHeadersWidth = 60;
            this.treeGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.ColumnHeaderSelect;
            this.treeGridView1.Size = new System.Drawing.Size(435, 282);
            this.treeGridView1.TabIndex = 2;
            this.treeGridView1.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.treeGridView1_CellBeginEdit);
            this.treeGridView1.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.treeGridView1_CellEnter);
            this.treeGridView1.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.treeGridView1_CellFormatting);
            this.treeGridView1.CellParsing += new System.Windows.Forms.DataGridViewCellParsingEventHandler(this.treeGridView1_CellParsing);
            this.treeGridView1.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.treeGridView1_CellValidated); // after the cell holds the typed value (Mono raises CellValidated before it sets it)
            this.treeGridView1.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.treeGridView1_CellValidating);
            this.treeGridView1.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.treeGridView1_RowsAdded);
            // 
            // btnInsert
            // 
            this.btnInsert.Location = new System.Drawing.Point(3, -1);
            this.btnInsert.Name = "btnInsert";
            this.btnInsert.Size = new System.Drawing.Size(157, 24);
            this.btnInsert.TabIndex = 3;
            this.btnInsert.Text = "Spalte rechts einfügen";
            this.btnInsert.UseVisualStyleBackColor = true;
            this.btnInsert.Click += new System.EventHandler(this.btnInsert_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Location = new System.Drawing.Point(166, 0);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(133, 23);
            this.btnDelete.TabIndex = 4;
            this.btnDelete.Text = "Spalte Löschen";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // FormEditJahresabschluss
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnDelete);
            this.Controls.Add(this.btnInsert);
            this.Controls.Add(this.treeGridView1);
            this.Name = "FormEditJahresabschluss";
            this.Size = new System.Drawing.Size(441, 314);
            ((System.ComponentModel.ISupportInitialize)(this.treeGridView1)).EndInit();
            this.ResumeLayout(false);
        }

        private Evdavik.TGV.TreeGridView treeGridView1;
        private System.Windows.Forms.Button btnInsert;
        private System.Windows.Forms.Button btnDelete;
    }
}
