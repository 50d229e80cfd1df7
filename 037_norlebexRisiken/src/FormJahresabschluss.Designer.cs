namespace norlebex.Risiken
{
    partial class FormJahresabschluss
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

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.treeGridView1 = new Evdavik.TGV.TreeGridView();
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
            this.treeGridView1.Location = new System.Drawing.Point(3, 3);
            this.treeGridView1.Name = "treeGridView1";
            this.treeGridView1.ReadOnly = true;
            this.treeGridView1.RowHeadersWidth = 60;
            this.treeGridView1.Size = new System.Drawing.Size(435, 308);
            this.treeGridView1.TabIndex = 2;
            this.treeGridView1.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.treeGridView1_CellFormatting);
            this.treeGridView1.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.treeGridView1_RowsAdded);
            this.treeGridView1.ColumnAdded += new System.Windows.Forms.DataGridViewColumnEventHandler(this.treeGridView1_ColumnAdded);
            // 
            // FormJahresabschluss
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.treeGridView1);
            this.Name = "FormJahresabschluss";
            this.Size = new System.Drawing.Size(441, 314);
            this.Load += new System.EventHandler(this.FormJahresabschluss_Load);
            ((System.ComponentModel.ISupportInitialize)(this.treeGridView1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private Evdavik.TGV.TreeGridView treeGridView1;
    }
}
