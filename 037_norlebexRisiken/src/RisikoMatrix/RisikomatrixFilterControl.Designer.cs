namespace norlebex.Risiken.RisikoMatrix
{
    partial class RisikomatrixFilterControl
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripDropDownButton kategorieDropDown;
        private System.Windows.Forms.ToolStripDropDownButton feldDropDown;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripDropDownButton relevanzDropDown;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripDropDownButton beauftragterDropDown;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripDropDownButton ueberwachungDropDown;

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
        
        private void InitializeComponent()
        {
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.kategorieDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.feldDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.relevanzDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.beauftragterDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.ueberwachungDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.kategorieDropDown,
            this.feldDropDown,
            this.toolStripSeparator1,
            this.relevanzDropDown,
            this.toolStripSeparator2,
            this.beauftragterDropDown,
            this.toolStripSeparator3,
            this.ueberwachungDropDown});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            this.toolStrip1.Size = new System.Drawing.Size(405, 25);
            this.toolStrip1.TabIndex = 8;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // kategorieDropDown
            // 
            this.kategorieDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.kategorieDropDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.kategorieDropDown.Name = "kategorieDropDown";
            this.kategorieDropDown.Size = new System.Drawing.Size(70, 22);
            this.kategorieDropDown.Text = "Kategorie";
            // 
            // feldDropDown
            // 
            this.feldDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.feldDropDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.feldDropDown.Name = "feldDropDown";
            this.feldDropDown.Size = new System.Drawing.Size(42, 22);
            this.feldDropDown.Text = "Feld";
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // relevanzDropDown
            // 
            this.relevanzDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.relevanzDropDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.relevanzDropDown.Name = "relevanzDropDown";
            this.relevanzDropDown.Size = new System.Drawing.Size(66, 22);
            this.relevanzDropDown.Text = "Relevanz";
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // beauftragterDropDown
            // 
            this.beauftragterDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.beauftragterDropDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.beauftragterDropDown.Name = "beauftragterDropDown";
            this.beauftragterDropDown.Size = new System.Drawing.Size(85, 22);
            this.beauftragterDropDown.Text = "Beauftragter";
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // ueberwachungDropDown
            // 
            this.ueberwachungDropDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.ueberwachungDropDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ueberwachungDropDown.Name = "ueberwachungDropDown";
            this.ueberwachungDropDown.Size = new System.Drawing.Size(94, 22);
            this.ueberwachungDropDown.Text = "Überwachung";
            // 
            // RisikomatrixFilterControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.toolStrip1);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "RisikomatrixFilterControl";
            this.Size = new System.Drawing.Size(405, 23);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
