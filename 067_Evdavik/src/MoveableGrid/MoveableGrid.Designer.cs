namespace MoveableGrid
{
    partial class MoveableGrid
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
            this.components = new System.ComponentModel.Container();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.PositionLable = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // timer1
            // 
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // PositionLable
            // 
            this.PositionLable.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.PositionLable.AutoSize = true;
            this.PositionLable.Location = new System.Drawing.Point(154, 145);
            this.PositionLable.Name = "PositionLable";
            this.PositionLable.Size = new System.Drawing.Size(24, 13);
            this.PositionLable.TabIndex = 0;
            this.PositionLable.Text = "0/0";
            // 
            // MoveableGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.PositionLable);
            this.Name = "MoveableGrid";
            this.Size = new System.Drawing.Size(181, 158);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.MoveableGrid_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.MoveableGrid_MouseMove);
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.MoveableGrid_MouseUp);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Timer timer1;
        private System.Windows.Forms.Label PositionLable;
        private System.Windows.Forms.ToolTip toolTip1;
    }
}
