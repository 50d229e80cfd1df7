namespace norlebex.Holding
{
	partial class RFMixControl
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
			this.Box = new Evdavik.BaseCtrl.GenericJABox();
			this.SuspendLayout();
			// 
			// Box
			// 
			this.Box.BackColor = System.Drawing.Color.Transparent;
			this.Box.Location = new System.Drawing.Point(3, 20);
			this.Box.Name = "Box";
			this.Box.Size = new System.Drawing.Size(667, 398);
			this.Box.TabIndex = 3;
			this.Box.TabStop = false;
			// 
			// RFMixControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScroll = true;
			this.Controls.Add(this.Box);
			this.Name = "RFMixControl";
			this.Size = new System.Drawing.Size(696, 438);
			this.ResumeLayout(false);

		}
		internal Evdavik.BaseCtrl.GenericJABox Box;
	}
}
