namespace norlebex.Risiken
{
    partial class SimLoops
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.FlowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.FlowLayoutPanel4 = new System.Windows.Forms.FlowLayoutPanel();
            this.LMinLoops = new System.Windows.Forms.Label();
            this.Label11 = new System.Windows.Forms.Label();
            this.FlowLayoutPanel5 = new System.Windows.Forms.FlowLayoutPanel();
            this.LRarestRisk = new System.Windows.Forms.Label();
            this.LDistributionPossibility = new System.Windows.Forms.Label();
            this.LRResult = new System.Windows.Forms.Label();
            this.FlowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this.LQuantil = new System.Windows.Forms.Label();
            this.LQRand = new System.Windows.Forms.Label();
            this.LRandentfernt = new System.Windows.Forms.Label();
            this.LRandMessage = new System.Windows.Forms.Label();
            this.LQResult = new System.Windows.Forms.Label();
            this.FlowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.LStatistic = new System.Windows.Forms.Label();
            this.LTotal = new System.Windows.Forms.Label();
            this.LRecommendation = new System.Windows.Forms.Label();
            this.LComment = new System.Windows.Forms.Label();
            this.FlowLayoutPanel1.SuspendLayout();
            this.FlowLayoutPanel4.SuspendLayout();
            this.FlowLayoutPanel5.SuspendLayout();
            this.FlowLayoutPanel3.SuspendLayout();
            this.FlowLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // FlowLayoutPanel1
            // 
            this.FlowLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FlowLayoutPanel1.Controls.Add(this.FlowLayoutPanel4);
            this.FlowLayoutPanel1.Controls.Add(this.FlowLayoutPanel5);
            this.FlowLayoutPanel1.Controls.Add(this.FlowLayoutPanel3);
            this.FlowLayoutPanel1.Controls.Add(this.FlowLayoutPanel2);
            this.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown;
            this.FlowLayoutPanel1.Location = new System.Drawing.Point(1, 1);
            this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
            this.FlowLayoutPanel1.Size = new System.Drawing.Size(382, 202);
            this.FlowLayoutPanel1.TabIndex = 15;
            this.FlowLayoutPanel1.WrapContents = false;
            // 
            // FlowLayoutPanel4
            // 
            this.FlowLayoutPanel4.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FlowLayoutPanel4.AutoSize = true;
            this.FlowLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.FlowLayoutPanel4.Controls.Add(this.LMinLoops);
            this.FlowLayoutPanel4.Controls.Add(this.Label11);
            this.FlowLayoutPanel4.Location = new System.Drawing.Point(3, 3);
            this.FlowLayoutPanel4.Name = "FlowLayoutPanel4";
            this.FlowLayoutPanel4.Size = new System.Drawing.Size(348, 13);
            this.FlowLayoutPanel4.TabIndex = 13;
            // 
            // LMinLoops
            // 
            this.LMinLoops.AutoSize = true;
            this.LMinLoops.Location = new System.Drawing.Point(3, 0);
            this.LMinLoops.Name = "LMinLoops";
            this.LMinLoops.Size = new System.Drawing.Size(243, 13);
            this.LMinLoops.TabIndex = 1;
            this.LMinLoops.Text = "Die minimale Anzahl an Simulationsläufen beträgt: ";
            // 
            // Label11
            // 
            this.Label11.AutoSize = true;
            this.Label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label11.Location = new System.Drawing.Point(252, 0);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(46, 13);
            this.Label11.TabIndex = 1;
            this.Label11.Text = "10.000";
            // 
            // FlowLayoutPanel5
            // 
            this.FlowLayoutPanel5.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FlowLayoutPanel5.AutoSize = true;
            this.FlowLayoutPanel5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.FlowLayoutPanel5.Controls.Add(this.LRarestRisk);
            this.FlowLayoutPanel5.Controls.Add(this.LDistributionPossibility);
            this.FlowLayoutPanel5.Controls.Add(this.LRResult);
            this.FlowLayoutPanel5.Location = new System.Drawing.Point(3, 22);
            this.FlowLayoutPanel5.Name = "FlowLayoutPanel5";
            this.FlowLayoutPanel5.Size = new System.Drawing.Size(348, 13);
            this.FlowLayoutPanel5.TabIndex = 14;
            // 
            // LRarestRisk
            // 
            this.LRarestRisk.AutoSize = true;
            this.LRarestRisk.Location = new System.Drawing.Point(3, 0);
            this.LRarestRisk.Name = "LRarestRisk";
            this.LRarestRisk.Size = new System.Drawing.Size(154, 13);
            this.LRarestRisk.TabIndex = 0;
            this.LRarestRisk.Text = "Ihr seltenstes Risiko tritt ein mit:";
            // 
            // LDistributionPossibility
            // 
            this.LDistributionPossibility.AutoSize = true;
            this.LDistributionPossibility.Location = new System.Drawing.Point(163, 0);
            this.LDistributionPossibility.Name = "LDistributionPossibility";
            this.LDistributionPossibility.Size = new System.Drawing.Size(39, 13);
            this.LDistributionPossibility.TabIndex = 4;
            this.LDistributionPossibility.Text = "Label5";
            // 
            // LRResult
            // 
            this.LRResult.AutoSize = true;
            this.LRResult.Location = new System.Drawing.Point(208, 0);
            this.LRResult.Name = "LRResult";
            this.LRResult.Size = new System.Drawing.Size(32, 13);
            this.LRResult.TabIndex = 10;
            this.LRResult.Text = "result";
            // 
            // FlowLayoutPanel3
            // 
            this.FlowLayoutPanel3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FlowLayoutPanel3.AutoSize = true;
            this.FlowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.FlowLayoutPanel3.Controls.Add(this.LQuantil);
            this.FlowLayoutPanel3.Controls.Add(this.LQRand);
            this.FlowLayoutPanel3.Controls.Add(this.LRandentfernt);
            this.FlowLayoutPanel3.Controls.Add(this.LRandMessage);
            this.FlowLayoutPanel3.Controls.Add(this.LQResult);
            this.FlowLayoutPanel3.Location = new System.Drawing.Point(3, 41);
            this.FlowLayoutPanel3.Name = "FlowLayoutPanel3";
            this.FlowLayoutPanel3.Size = new System.Drawing.Size(348, 39);
            this.FlowLayoutPanel3.TabIndex = 12;
            // 
            // LQuantil
            // 
            this.LQuantil.AutoSize = true;
            this.LQuantil.Location = new System.Drawing.Point(3, 0);
            this.LQuantil.Name = "LQuantil";
            this.LQuantil.Size = new System.Drawing.Size(111, 13);
            this.LQuantil.TabIndex = 1;
            this.LQuantil.Text = "Das größte Quantil ist ";
            // 
            // LQRand
            // 
            this.LQRand.AutoSize = true;
            this.LQRand.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LQRand.Location = new System.Drawing.Point(120, 0);
            this.LQRand.Name = "LQRand";
            this.LQRand.Size = new System.Drawing.Size(25, 13);
            this.LQRand.TabIndex = 1;
            this.LQRand.Text = "xxx";
            // 
            // LRandentfernt
            // 
            this.LRandentfernt.AutoSize = true;
            this.LRandentfernt.Location = new System.Drawing.Point(151, 0);
            this.LRandentfernt.Name = "LRandentfernt";
            this.LRandentfernt.Size = new System.Drawing.Size(95, 13);
            this.LRandentfernt.TabIndex = 3;
            this.LRandentfernt.Text = "vom Rand entfernt";
            // 
            // LRandMessage
            // 
            this.LRandMessage.AutoSize = true;
            this.LRandMessage.Location = new System.Drawing.Point(3, 13);
            this.LRandMessage.Name = "LRandMessage";
            this.LRandMessage.Size = new System.Drawing.Size(279, 13);
            this.LRandMessage.TabIndex = 2;
            this.LRandMessage.Text = "\"Hinter\" dem Rand, sollten mindestens 1000 Werte liegen";
            // 
            // LQResult
            // 
            this.LQResult.AutoSize = true;
            this.LQResult.Location = new System.Drawing.Point(3, 26);
            this.LQResult.Name = "LQResult";
            this.LQResult.Size = new System.Drawing.Size(250, 13);
            this.LQResult.TabIndex = 3;
            this.LQResult.Text = "Dafür müssen Sie mindestens xxx Loops berechnen";
            // 
            // FlowLayoutPanel2
            // 
            this.FlowLayoutPanel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FlowLayoutPanel2.AutoSize = true;
            this.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.FlowLayoutPanel2.Controls.Add(this.LStatistic);
            this.FlowLayoutPanel2.Controls.Add(this.LTotal);
            this.FlowLayoutPanel2.Controls.Add(this.LRecommendation);
            this.FlowLayoutPanel2.Controls.Add(this.LComment);
            this.FlowLayoutPanel2.Location = new System.Drawing.Point(3, 86);
            this.FlowLayoutPanel2.Name = "FlowLayoutPanel2";
            this.FlowLayoutPanel2.Size = new System.Drawing.Size(348, 39);
            this.FlowLayoutPanel2.TabIndex = 11;
            // 
            // LStatistic
            // 
            this.LStatistic.AutoSize = true;
            this.LStatistic.Location = new System.Drawing.Point(3, 0);
            this.LStatistic.Name = "LStatistic";
            this.LStatistic.Size = new System.Drawing.Size(177, 13);
            this.LStatistic.TabIndex = 0;
            this.LStatistic.Text = "Damit werden aus statistischer Sicht";
            // 
            // LTotal
            // 
            this.LTotal.AutoSize = true;
            this.LTotal.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LTotal.Location = new System.Drawing.Point(186, 0);
            this.LTotal.Name = "LTotal";
            this.LTotal.Size = new System.Drawing.Size(25, 13);
            this.LTotal.TabIndex = 1;
            this.LTotal.Text = "xxx";
            // 
            // LRecommendation
            // 
            this.LRecommendation.AutoSize = true;
            this.LRecommendation.Location = new System.Drawing.Point(217, 0);
            this.LRecommendation.Name = "LRecommendation";
            this.LRecommendation.Size = new System.Drawing.Size(122, 13);
            this.LRecommendation.TabIndex = 3;
            this.LRecommendation.Text = "Simulationen empfohlen.";
            // 
            // LComment
            // 
            this.LComment.AutoSize = true;
            this.LComment.Location = new System.Drawing.Point(3, 13);
            this.LComment.Name = "LComment";
            this.LComment.Size = new System.Drawing.Size(342, 26);
            this.LComment.TabIndex = 2;
            this.LComment.Text = "Beachten Sie jedoch auch den notwendigen Aufwand für Laufzeit und Hauptspeicherbedarf";
            // 
            // SimLoops
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.FlowLayoutPanel1);
            this.Name = "SimLoops";
            this.Size = new System.Drawing.Size(385, 205);
            this.FlowLayoutPanel1.ResumeLayout(false);
            this.FlowLayoutPanel1.PerformLayout();
            this.FlowLayoutPanel4.ResumeLayout(false);
            this.FlowLayoutPanel4.PerformLayout();
            this.FlowLayoutPanel5.ResumeLayout(false);
            this.FlowLayoutPanel5.PerformLayout();
            this.FlowLayoutPanel3.ResumeLayout(false);
            this.FlowLayoutPanel3.PerformLayout();
            this.FlowLayoutPanel2.ResumeLayout(false);
            this.FlowLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel1;
        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel4;
        internal System.Windows.Forms.Label LMinLoops;
        internal System.Windows.Forms.Label Label11;
        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel5;
        internal System.Windows.Forms.Label LRarestRisk;
        internal System.Windows.Forms.Label LDistributionPossibility;
        internal System.Windows.Forms.Label LRResult;
        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel3;
        internal System.Windows.Forms.Label LQuantil;
        internal System.Windows.Forms.Label LQRand;
        internal System.Windows.Forms.Label LRandentfernt;
        internal System.Windows.Forms.Label LRandMessage;
        internal System.Windows.Forms.Label LQResult;
        internal System.Windows.Forms.FlowLayoutPanel FlowLayoutPanel2;
        internal System.Windows.Forms.Label LStatistic;
        internal System.Windows.Forms.Label LTotal;
        internal System.Windows.Forms.Label LRecommendation;
        internal System.Windows.Forms.Label LComment;
    }
}
