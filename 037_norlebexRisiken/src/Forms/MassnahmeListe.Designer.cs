namespace norlebex.Risiken.Forms
{
	partial class MassnahmeListe
	{
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.GroupBox KatalogBox;
		internal System.Windows.Forms.ComboBox KatalogList;
		internal System.Windows.Forms.Button KatalogButton;
		internal System.Windows.Forms.Button ButtonDelete;
		internal System.Windows.Forms.Button ButtonNew;
		internal System.Windows.Forms.ListBox ListBoxMassnahmen;

		protected override void Dispose(bool disposing)
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MassnahmeListe));
			this.KatalogBox = new System.Windows.Forms.GroupBox();
			this.KatalogList = new System.Windows.Forms.ComboBox();
			this.KatalogButton = new System.Windows.Forms.Button();
			this.ButtonDelete = new System.Windows.Forms.Button();
			this.ButtonNew = new System.Windows.Forms.Button();
			this.ListBoxMassnahmen = new System.Windows.Forms.ListBox();
			this.KatalogBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// KatalogBox
			// 
			this.KatalogBox.BackColor = System.Drawing.Color.Transparent;
			this.KatalogBox.Controls.Add(this.KatalogList);
			this.KatalogBox.Controls.Add(this.KatalogButton);
			this.KatalogBox.Location = new System.Drawing.Point(-3, 242);
			this.KatalogBox.Name = "KatalogBox";
			this.KatalogBox.Size = new System.Drawing.Size(174, 85);
			this.KatalogBox.TabIndex = 48;
			this.KatalogBox.TabStop = false;
			this.KatalogBox.Text = "Vorschläge";
			// 
			// KatalogList
			// 
			this.KatalogList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.KatalogList.Location = new System.Drawing.Point(9, 21);
			this.KatalogList.Name = "KatalogList";
			this.KatalogList.Size = new System.Drawing.Size(154, 21);
			this.KatalogList.TabIndex = 23;
			// 
			// KatalogButton
			// 
			this.KatalogButton.BackColor = System.Drawing.Color.Lavender;
			this.KatalogButton.ForeColor = System.Drawing.Color.Black;
			this.KatalogButton.Location = new System.Drawing.Point(66, 53);
			this.KatalogButton.Name = "KatalogButton";
			this.KatalogButton.Size = new System.Drawing.Size(95, 23);
			this.KatalogButton.TabIndex = 25;
			this.KatalogButton.Text = "Übernehmen";
			this.KatalogButton.UseVisualStyleBackColor = false;
			this.KatalogButton.Click += new System.EventHandler(this.KatalogButton_Click);
			// 
			// ButtonDelete
			// 
			this.ButtonDelete.BackColor = System.Drawing.Color.Lavender;
			this.ButtonDelete.Image = ((System.Drawing.Image)(resources.GetObject("ButtonDelete.Image")));
			this.ButtonDelete.Location = new System.Drawing.Point(130, 173);
			this.ButtonDelete.Name = "ButtonDelete";
			this.ButtonDelete.Size = new System.Drawing.Size(33, 28);
			this.ButtonDelete.TabIndex = 47;
			this.ButtonDelete.UseVisualStyleBackColor = false;
			this.ButtonDelete.Click += new System.EventHandler(this.ButtonDelete_Click);
			// 
			// ButtonNew
			// 
			this.ButtonNew.BackColor = System.Drawing.Color.Lavender;
			this.ButtonNew.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ButtonNew.Location = new System.Drawing.Point(5, 173);
			this.ButtonNew.Name = "ButtonNew";
			this.ButtonNew.Size = new System.Drawing.Size(107, 28);
			this.ButtonNew.TabIndex = 46;
			this.ButtonNew.Text = "Neue Maßnahme";
			this.ButtonNew.UseVisualStyleBackColor = false;
			this.ButtonNew.Click += new System.EventHandler(this.ButtonNew_Click);
			// 
			// ListBoxMassnahmen
			// 
			this.ListBoxMassnahmen.Location = new System.Drawing.Point(3, 0);
			this.ListBoxMassnahmen.Name = "ListBoxMassnahmen";
			this.ListBoxMassnahmen.Size = new System.Drawing.Size(164, 160);
			this.ListBoxMassnahmen.TabIndex = 45;
			this.ListBoxMassnahmen.SelectedIndexChanged += new System.EventHandler(this.ListBoxMassnahmen_SelectedIndexChanged);
			// 
			// MassnahmeListe
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.KatalogBox);
			this.Controls.Add(this.ButtonDelete);
			this.Controls.Add(this.ButtonNew);
			this.Controls.Add(this.ListBoxMassnahmen);
			this.Name = "MassnahmeListe";
			this.Size = new System.Drawing.Size(173, 329);
			this.KatalogBox.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
