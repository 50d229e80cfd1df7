namespace norlebex.Risikofaktor
{
	partial class RFPlanannahmen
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
            this.Korrelationsbox = new System.Windows.Forms.GroupBox();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.Help1 = new System.Windows.Forms.Label();
            this.Korrelationsbox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).BeginInit();
            this.SuspendLayout();
            // 
            // Korrelationsbox
            // 
            this.Korrelationsbox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Korrelationsbox.BackColor = System.Drawing.Color.Transparent;
            this.Korrelationsbox.Controls.Add(this.dataGridView1);
            this.Korrelationsbox.Controls.Add(this.Help1);
            this.Korrelationsbox.Location = new System.Drawing.Point(0, 3);
            this.Korrelationsbox.Name = "Korrelationsbox";
            this.Korrelationsbox.Size = new System.Drawing.Size(679, 261);
            this.Korrelationsbox.TabIndex = 6;
            this.Korrelationsbox.TabStop = false;
            this.Korrelationsbox.Text = "Planannahmen";
            // 
            // dataGridView1
            // 
            this.dataGridView1.AllowUserToAddRows = false;
            this.dataGridView1.AllowUserToDeleteRows = false;
            this.dataGridView1.AllowUserToResizeRows = false;
            this.dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGridView1.Location = new System.Drawing.Point(18, 36);
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.RowHeadersVisible = false;
            this.dataGridView1.Size = new System.Drawing.Size(639, 215);
            this.dataGridView1.TabIndex = 51;
            this.dataGridView1.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGridView1_CellValidated); // after the cell holds the typed value (Mono raises CellValidated before it sets it)
            // 
            // Help1
            // 
            this.Help1.AutoSize = true;
            this.Help1.Location = new System.Drawing.Point(14, 20);
            this.Help1.Name = "Help1";
            this.Help1.Size = new System.Drawing.Size(277, 13);
            this.Help1.TabIndex = 30;
            this.Help1.Text = "Unter welchen Annahmen haben Sie Ihre Planung erstellt";
            // 
            // RFPlanannahmen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.Korrelationsbox);
            this.Name = "RFPlanannahmen";
            this.Size = new System.Drawing.Size(683, 267);
            this.Korrelationsbox.ResumeLayout(false);
            this.Korrelationsbox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView1)).EndInit();
            this.ResumeLayout(false);

		}
		#endregion	 
	}
}
