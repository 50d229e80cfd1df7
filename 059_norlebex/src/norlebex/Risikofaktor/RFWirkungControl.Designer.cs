namespace norlebex.Risikofaktor
{
	partial class RFWirkungControl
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
			this.radDiagram1 = new Telerik.WinControls.UI.RadDiagram();
			this.listSchwankungen = new Telerik.WinControls.UI.RadListControl();
			this.listRF = new Telerik.WinControls.UI.RadListControl();
			this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
			this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
			this.radSplitContainer1 = new Telerik.WinControls.UI.RadSplitContainer();
			this.splitPanel1 = new Telerik.WinControls.UI.SplitPanel();
			this.splitPanel2 = new Telerik.WinControls.UI.SplitPanel();
			this.splitPanel3 = new Telerik.WinControls.UI.SplitPanel();
			((System.ComponentModel.ISupportInitialize)(this.radDiagram1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.listSchwankungen)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.listRF)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radSplitContainer1)).BeginInit();
			this.radSplitContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitPanel1)).BeginInit();
			this.splitPanel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitPanel2)).BeginInit();
			this.splitPanel2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitPanel3)).BeginInit();
			this.splitPanel3.SuspendLayout();
			this.SuspendLayout();
			// 
			// radDiagram1
			// 
			this.radDiagram1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.radDiagram1.Location = new System.Drawing.Point(0, 0);
			this.radDiagram1.Name = "radDiagram1";
			this.radDiagram1.Size = new System.Drawing.Size(306, 534);
			this.radDiagram1.TabIndex = 0;
			this.radDiagram1.Text = "radDiagram1";
			// 
			// listSchwankungen
			// 
			this.listSchwankungen.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listSchwankungen.Location = new System.Drawing.Point(0, 18);
			this.listSchwankungen.Name = "listSchwankungen";
			this.listSchwankungen.Size = new System.Drawing.Size(168, 516);
			this.listSchwankungen.TabIndex = 1;
			// 
			// listRF
			// 
			this.listRF.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listRF.Location = new System.Drawing.Point(0, 18);
			this.listRF.Name = "listRF";
			this.listRF.Size = new System.Drawing.Size(236, 516);
			this.listRF.TabIndex = 2;
			// 
			// radLabel1
			// 
			this.radLabel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.radLabel1.Location = new System.Drawing.Point(0, 0);
			this.radLabel1.Name = "radLabel1";
			this.radLabel1.Size = new System.Drawing.Size(86, 18);
			this.radLabel1.TabIndex = 3;
			this.radLabel1.Text = "Zielschwankung";
			// 
			// radLabel2
			// 
			this.radLabel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.radLabel2.Location = new System.Drawing.Point(0, 0);
			this.radLabel2.Name = "radLabel2";
			this.radLabel2.Size = new System.Drawing.Size(77, 18);
			this.radLabel2.TabIndex = 4;
			this.radLabel2.Text = "Risikofaktoren";
			// 
			// radSplitContainer1
			// 
			this.radSplitContainer1.Controls.Add(this.splitPanel1);
			this.radSplitContainer1.Controls.Add(this.splitPanel2);
			this.radSplitContainer1.Controls.Add(this.splitPanel3);
			this.radSplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.radSplitContainer1.Location = new System.Drawing.Point(0, 0);
			this.radSplitContainer1.Name = "radSplitContainer1";
			this.radSplitContainer1.RootElement.MinSize = new System.Drawing.Size(25, 25);
			this.radSplitContainer1.Size = new System.Drawing.Size(718, 534);
			this.radSplitContainer1.TabIndex = 5;
			this.radSplitContainer1.TabStop = false;
			// 
			// splitPanel1
			// 
			this.splitPanel1.Controls.Add(this.listSchwankungen);
			this.splitPanel1.Controls.Add(this.radLabel1);
			this.splitPanel1.Location = new System.Drawing.Point(0, 0);
			this.splitPanel1.Name = "splitPanel1";
			this.splitPanel1.RootElement.MinSize = new System.Drawing.Size(25, 25);
			this.splitPanel1.Size = new System.Drawing.Size(168, 534);
			this.splitPanel1.SizeInfo.AutoSizeScale = new System.Drawing.SizeF(-0.09671363F, 0F);
			this.splitPanel1.SizeInfo.SplitterCorrection = new System.Drawing.Size(-69, 0);
			this.splitPanel1.TabIndex = 0;
			this.splitPanel1.TabStop = false;
			this.splitPanel1.Text = "splitPanel1";
			// 
			// splitPanel2
			// 
			this.splitPanel2.Controls.Add(this.radDiagram1);
			this.splitPanel2.Location = new System.Drawing.Point(172, 0);
			this.splitPanel2.Name = "splitPanel2";
			this.splitPanel2.RootElement.MinSize = new System.Drawing.Size(25, 25);
			this.splitPanel2.Size = new System.Drawing.Size(306, 534);
			this.splitPanel2.SizeInfo.AutoSizeScale = new System.Drawing.SizeF(0.09765258F, 0F);
			this.splitPanel2.SizeInfo.SplitterCorrection = new System.Drawing.Size(69, 0);
			this.splitPanel2.TabIndex = 1;
			this.splitPanel2.TabStop = false;
			this.splitPanel2.Text = "splitPanel2";
			// 
			// splitPanel3
			// 
			this.splitPanel3.Controls.Add(this.listRF);
			this.splitPanel3.Controls.Add(this.radLabel2);
			this.splitPanel3.Location = new System.Drawing.Point(482, 0);
			this.splitPanel3.Name = "splitPanel3";
			this.splitPanel3.RootElement.MinSize = new System.Drawing.Size(25, 25);
			this.splitPanel3.Size = new System.Drawing.Size(236, 534);
			this.splitPanel3.SizeInfo.AutoSizeScale = new System.Drawing.SizeF(-0.0009389771F, 0F);
			this.splitPanel3.TabIndex = 2;
			this.splitPanel3.TabStop = false;
			this.splitPanel3.Text = "splitPanel3";
			// 
			// RFWirkungControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.radSplitContainer1);
			this.Name = "RFWirkungControl";
			this.Size = new System.Drawing.Size(718, 534);
			((System.ComponentModel.ISupportInitialize)(this.radDiagram1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.listSchwankungen)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.listRF)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radSplitContainer1)).EndInit();
			this.radSplitContainer1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitPanel1)).EndInit();
			this.splitPanel1.ResumeLayout(false);
			this.splitPanel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitPanel2)).EndInit();
			this.splitPanel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitPanel3)).EndInit();
			this.splitPanel3.ResumeLayout(false);
			this.splitPanel3.PerformLayout();
			this.ResumeLayout(false);
		}

		private Telerik.WinControls.UI.RadDiagram radDiagram1;
		private Telerik.WinControls.UI.RadListControl listSchwankungen;
		private Telerik.WinControls.UI.RadListControl listRF;
		private Telerik.WinControls.UI.RadLabel radLabel1;
		private Telerik.WinControls.UI.RadLabel radLabel2;
		private Telerik.WinControls.UI.RadSplitContainer radSplitContainer1;
		private Telerik.WinControls.UI.SplitPanel splitPanel1;
		private Telerik.WinControls.UI.SplitPanel splitPanel2;
		private Telerik.WinControls.UI.SplitPanel splitPanel3;
	}
}
