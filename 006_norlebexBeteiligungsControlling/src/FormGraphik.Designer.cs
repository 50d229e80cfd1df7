namespace norlebex.BeteiligungsControlling
{
    partial class FormGraphik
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
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.Box1 = new GraphikControl();
            this.Box2 = new GraphikControl();
            this.Box3 = new GraphikControl();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // Box1
            // 
            this.Box1.AutoScroll = true;
            this.Box1.Location = new System.Drawing.Point(3, 3);
            this.Box1.Name = "Box1";
			this.Box1.SelectedIndexX = -1;
			this.Box1.SelectedIndexY = -1;
            this.Box1.Size = new System.Drawing.Size(644, 190);
            this.Box1.TabIndex = 12;
            // 
            // Box2
            // 
            this.Box2.AutoScroll = true;
            this.Box2.Location = new System.Drawing.Point(3, 199);
            this.Box2.Name = "Box2";
			this.Box2.SelectedIndexX = -1;
			this.Box2.SelectedIndexY = -1;
            this.Box2.Size = new System.Drawing.Size(644, 190);
            this.Box2.TabIndex = 13;
            // 
            // Box3
            // 
            this.Box3.AutoScroll = true;
            this.Box3.Location = new System.Drawing.Point(3, 395);
            this.Box3.Name = "Box3";
			this.Box3.SelectedIndexX = -1;
			this.Box3.SelectedIndexY = -1;
            this.Box3.Size = new System.Drawing.Size(644, 190);
            this.Box3.TabIndex = 14;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.AutoSize = true;
            this.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutPanel1.ColumnCount = 1;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.Controls.Add(this.Box1, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.Box3, 0, 2);
            this.TableLayoutPanel1.Controls.Add(this.Box2, 0, 1);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 3;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.Size = new System.Drawing.Size(650, 588);
            this.TableLayoutPanel1.TabIndex = 15;
            // 
            // FormGraphik
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.TableLayoutPanel1);
            this.Name = "FormGraphik";
            this.Size = new System.Drawing.Size(654, 594);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal GraphikControl Box1;
        internal GraphikControl Box2;
        internal GraphikControl Box3;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;

        #endregion
    }
}
