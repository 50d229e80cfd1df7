namespace Evdavik.Distribution
{
	partial class CabinetControl
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose (bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose ();
			}
			if (disposing && m_cabinet != null) {
				m_cabinet.PropertyChanged -= m_cabinet_PropertyChanged;
			}
			base.Dispose (disposing);
		}

		private void InitializeComponent ()
		{
			this.boxDistribution = new System.Windows.Forms.ComboBox ();
			this.SuspendLayout ();
			// 
			// boxDistribution
			// 
			this.boxDistribution.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.boxDistribution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.boxDistribution.FormattingEnabled = true;
			this.boxDistribution.Location = new System.Drawing.Point (3, 3);
			this.boxDistribution.Name = "boxDistribution";
			this.boxDistribution.Size = new System.Drawing.Size (266, 21);
			this.boxDistribution.TabIndex = 0;
			this.boxDistribution.SelectionChangeCommitted += new System.EventHandler (this.boxDistribution_SelectionChangeCommitted);
			// 
			// CabinetControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF (6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add (this.boxDistribution);
			this.Name = "CabinetControl";
			this.Size = new System.Drawing.Size (272, 150);
			this.ResumeLayout (false);
		}

		private System.Windows.Forms.ComboBox boxDistribution;
	}
}
