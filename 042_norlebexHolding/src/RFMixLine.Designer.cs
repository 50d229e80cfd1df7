namespace norlebex.Holding
{
	partial class RFMixLine
	{
		/// <summary>
		/// Designer variable used to keep track of non-visual components.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		
		/// <summary>
		/// Disposes resources used by the control.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// This method is required for Windows Forms designer support.
		/// Do not change the method contents inside the source code editor. The Forms designer might
		/// not be able to load this method if it was changed manually.
		/// </summary>
		private void InitializeComponent()
		{
			this.LabelControl = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// LabelControl
			// 
			this.LabelControl.BackColor = System.Drawing.Color.Transparent;
			this.LabelControl.Location = new System.Drawing.Point(-3, 0);
			this.LabelControl.Name = "LabelControl";
			this.LabelControl.Size = new System.Drawing.Size(276, 20);
			this.LabelControl.TabIndex = 38;
			this.LabelControl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// RFMixLine
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.LabelControl);
			this.Name = "RFMixLine";
			this.Size = new System.Drawing.Size(938, 20);
			this.ResumeLayout(false);

		}
		public System.Windows.Forms.Label LabelControl;
	}
}
